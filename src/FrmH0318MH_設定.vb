' Shows a settings screen that only opens with the super password. When first shown, it titles the
' header, enables F1, F3 and F12 on the function-key panel, and then asks for the password. Keys
' F1 to F12 pressed on the form are passed to the panel, which raises cntFkey_Down back into this
' form, so key handling ends in one Select Case.
Imports System.Runtime.InteropServices.Marshal ' メモリ開放で使用

Public Class FrmH0318MH_設定

    ''' <summary>
    ''' Holds which panel keys are enabled, indexed 1 to 24 like the panel; the copy loop below
    ''' never fills element 0.
    ''' </summary>
    Private Fkey(24) As Boolean                     ' Function キーテーブル

    '---------------------------------------------------------------------------------------
    '   定数宣言
    '---------------------------------------------------------------------------------------
    Private Const F終了 = 1
    ''' <summary>
    ''' These values are panel key numbers, the same numbers KeyDown computes; for example, F3 gives
    ''' 3.
    ''' </summary>
    Private Const F中止 = 3
    Private Const F実行 = 12

    Private Sub FrmH0318MH_設定_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        CntHP.mcntHP_Init()                                                 'ヘッダー
        CntFP.mcntFP_Init()                                                 'ファンクションキー

        '==================================
        ' タイトル設定
        '==================================
        CntHP.mcntHP_NAME(0) = ModH0318MH_Main.gHeaderTitle + " 設定"
        CntHP.mcntHP_Disp()                                                 'ヘッダー

        '---------------------------------------------------------------------------------------
        '   ファンクションキーの設定
        '---------------------------------------------------------------------------------------
        CntFP.mcntFPintF_FUNC(0) = True
        '  F1 終了
        CntFP.mcntFPintF_FUNC(F終了) = True
        CntFP.mcntFPstrL_NAME(F終了) = "F1"
        CntFP.mcntFPstrB_NAME(F終了) = "終了"
        CntFP.mcntFPcolBColor(F終了) = Color.LightCoral
        CntFP.mcntFPcolFColor(F終了) = Color.Black
        '  F3 中止
        CntFP.mcntFPintF_FUNC(F中止) = True
        CntFP.mcntFPstrL_NAME(F中止) = "F3"
        CntFP.mcntFPstrB_NAME(F中止) = "中止"
        CntFP.mcntFPcolBColor(F中止) = Color.LightPink
        CntFP.mcntFPcolFColor(F中止) = Color.Red
        '  F12 実行
        CntFP.mcntFPintF_FUNC(F実行) = True
        CntFP.mcntFPstrL_NAME(F実行) = "F12"
        CntFP.mcntFPstrB_NAME(F実行) = "実行"
        CntFP.mcntFPcolBColor(F実行) = Color.WhiteSmoke
        CntFP.mcntFPcolFColor(F実行) = Color.DarkGreen

        ' 表示されているFキーを調査
        Dim i As Integer
        ' Runs after all three keys are configured, so the table also keeps any other flags the
        ' panel init left set.
        For i = 1 To 24
            Fkey(i) = CntFP.mcntFPintF_FUNC(i)
        Next i

        ' The panel is drawn before the modal password dialog below, so the screen is complete
        ' while the user types.
        CntFP.cntsubFP_Disp(1)                                              'ファンクションキー


        ' パスワード入力
        Call sub処理開始()


    End Sub

    Private Sub FrmH0318MH_設定_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown

        ' Keys.F1 becomes panel key 1, so F12 becomes 12, which equals F実行.
        If (Keys.F1 <= e.KeyCode) And (e.KeyCode <= Keys.F12) Then                       ' F1-F12の判定
            CntFP.cntFkey_Down_Chk(e.KeyCode - Keys.F1 + 1)                       ' ｾﾝﾄﾗﾙﾌｧﾝｸｼｮﾝｷｰﾊﾟﾈﾙkey down ｲﾍﾞﾝﾄ
        End If

    End Sub

    ''' <summary>
    ''' The panel raises this with the number that KeyDown passed to cntFkey_Down_Chk; only F1 has
    ''' an action here.
    ''' </summary>
    Private Sub CntFP_cntFkey_Down(e As Integer) Handles CntFP.cntFkey_Down

        '   画面遷移（上段）
        Select Case e
            Case F終了                                  ' 終了指示
                Me.Close()
            Case F中止                                  ' 中止指示
            Case F実行                                   ' 実行指示

        End Select
    End Sub

    '**************************************************************
    '*                 処理開始
    '**************************************************************
    Private Sub sub処理開始()

        ' パスワード入力(TPC)
        gobjPassWord.ShowDialog()
        ' A mismatch closes the form from inside the Shown handler; a match returns and leaves the
        ' screen open for its function keys.
        If gobjPassWord.mintPassWord <> gintIniSuperPassWord Then
            ' 入力パスワードがINIスーパーログインパスワードと１致ならＯＫ
            MsgBox("パスワードが違います。処理を終了します。")
            Me.Close()
            Exit Sub
        End If

    End Sub

End Class
