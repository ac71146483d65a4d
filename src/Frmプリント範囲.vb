''' <summary>条件入力画面のキー番号・項目番号</summary>
Public Module ModFrmプリント範囲
    'ファンクションキー
    Public Const FGK_END As Integer = C_F終了
    Public Const FGK_CANCEL As Integer = C_F中止
    Public Const FGK_PRINT As Integer = C_F実行
    Public Const FGK_SHT_F1 As Integer = C_F担当
    Public Const FGK_SHT_F5 As Integer = C_F設定
    '項目（gudt項目Data の添字）
    Public Const WGK_TITLE As Integer = 0
    ''' <summary>
    ''' Each WGK_ item number is used as an index into gudt項目Data, mtxtFrom and mtxtTo, so the
    ''' form's 1 to 23 loops reach only numbers in that range.
    ''' </summary>
    Public Const WGK_TENPO As Integer = C_店舗
    Public Const WGK_NENGETU As Integer = C_年月
    Public Const WGK_NITIJI As Integer = C_日付
    Public Const WGK_DAIBUN As Integer = C_大分
    Public Const WGK_BUNRUI As Integer = C_分類
    Public Const WGK_BUMON As Integer = C_部門
    Public Const WGK_SIIRE As Integer = C_仕入先
    Public Const WGK_MEKER As Integer = C_メーカー
    Public Const WGK_SYOHIN As Integer = C_商品
    Public Const WGK_KOKYAKU As Integer = C_得意先
    Public Const WGK_TANTOU As Integer = C_担当者
    Public Const WGK_CLASS As Integer = C_クラス
    Public Const WGK_ITAKU As Integer = C_委託
    Public Const WGK_REPORT As Integer = C_レポート
    Public Const WGK_REJI As Integer = C_レジ
    Public Const WGK_HINBAN As Integer = C_品番
    Public Const WGK_COLOR As Integer = C_カラー
    Public Const WGK_SSIZE As Integer = C_サイズ
    Public Const WGK_KISETU As Integer = C_季節
    Public Const WGK_NENGETU_D As Integer = C_年月日
    Public Const WGK_NENGETU_D2 As Integer = C_年月日２
    Public Const WGK_NENGETU_D3 As Integer = C_年月日３
    Public Const WGK_NENGETU_D4 As Integer = C_年月日４
    'チェックボックス・ラジオ・帳票ヘッダー
    Public Const WGK_CHK_SORT As Integer = C_チェック1
    Public Const WGK_CHK_SORT2 As Integer = C_チェック2
    Public Const WGK_RBN1 As Integer = C_ラジオ1
    Public Const WGK_RBN2 As Integer = C_ラジオ2
    Public Const WGK_RBN3 As Integer = C_ラジオ3
    Public Const RPT_HEADER1 As Integer = C_ヘッダー1
    Public Const RPT_HEADER2 As Integer = C_ヘッダー2
    Public Const RPT_HEADER3 As Integer = C_ヘッダー3
    Public Const RPT_HEADER4 As Integer = C_ヘッダー4
    'フリー入力（画面項目外）
    Public Const WGK_BUMONFREE As Integer = 101
    Public Const WGK_MAKERFREE As Integer = 102
    Public Const WGK_KISETUFREE As Integer = 103
End Module

Namespace Frmプリント範囲

    ''' <summary>条件入力画面：gudt項目Data の定義で入力欄を並べる</summary>
    Public Class mFrmプリント範囲
        Inherits Form

        Public Structure Command項目
            Dim mstrCommand As String
        End Structure

        'チェックボックス・ラジオのグループ
        Public Structure チェックボックス項目
            Dim mintFlag As Integer
            Dim mstrGbxNm As String
            Dim mintLocationX, mintLocationY, mintSizeWidth, mintSizeHeight As Integer
            Dim mblnchkNm1Flag, mblnchkNm2Flag, mblnchkNm3Flag, mblnchkNm4Flag, mblnchkNm5Flag, mblnchkNm6Flag, mblnchkNm7Flag, mblnchkNm8Flag As Boolean
            Dim mintchkNm1_X, mintchkNm1_Y, mintchkNm2_X, mintchkNm2_Y, mintchkNm3_X, mintchkNm3_Y, mintchkNm4_X, mintchkNm4_Y As Integer
            Dim mintchkNm5_X, mintchkNm5_Y, mintchkNm6_X, mintchkNm6_Y, mintchkNm7_X, mintchkNm7_Y, mintchkNm8_X, mintchkNm8_Y As Integer
            Dim mstrchkNm1, mstrchkNm2, mstrchkNm3, mstrchkNm4, mstrchkNm5, mstrchkNm6, mstrchkNm7, mstrchkNm8 As String
            Dim mblnchkNm1_Chk As Boolean           '1つ目の初期チェック
        End Structure

        '入力項目
        Public Structure 項目
            Dim mstrName As String
            Dim mintFlag, mintKey, mintPosX, mintPosY, mintIndex, mintTabStop, mintHome, mintOrder, mintNoteFlag As Integer
            Dim mstrNoteContents As String
            Dim mintToTxtFlag As Integer
            Dim mstrInitFrom, mstrInitTo As String
            Dim mlngInitFrom, mlngInitTo As Long
            Dim mintNnsMaxByte, mintCopyFlag As Integer
            Dim mstrMemo1, mstrMemo2 As String
        End Structure

        Public gudtCommandData() As Command項目
        ''' <summary>
        ''' Load reads elements 1 and 2, so the host must size and fill this array before the form
        ''' loads.
        ''' </summary>
        Public gudtチェックボックス項目Data() As チェックボックス項目
        ''' <summary>
        ''' Load reads elements 1 to 3, one per radio group, so they must be set before the form
        ''' loads.
        ''' </summary>
        Public gudtラジオボックス項目Data() As チェックボックス項目
        ''' <summary>
        ''' The host must fill elements 1 to 23 before Load. Load uses them for layout and sub初期値
        ''' uses them for initial values, and element 0 is never read.
        ''' </summary>
        Public gudt項目Data() As 項目
        Public mstr画面定義_File As String
        Public Fkey(24) As Boolean                  'Fキー表示・有効
        Public mblnChk_Cancel As Boolean            '中止押下
        Public mblnERR_On As Boolean                '入力エラー有り
        Public gblnSNAME_Home_get As Boolean
        Public glngIni担当者 As Long
        ''' <summary>
        ''' fncMaster runs its queries on this connection during Load, so the host must assign it,
        ''' already usable, before showing the form.
        ''' </summary>
        Public mcnnMate As Oracle.DataAccess.Client.OracleConnection
        Public gobjCommDB As clsCommDB.mclsCommDB
        Public gdtbTenpo, gdtbBumon, gdtbMaker As DataTable

        Friend WithEvents CntHP As New cntHaedPanel86.cntHeadPanel86
        Friend WithEvents CntFP As New cntFkeyPanel86.cntFkeyPanel86
        Public txt店舗From, txt日付From, txt部門From, txt部門To, txt季節From, txt季節To, txtレジFrom, txt年月日From As NnsTextBox.NnsTextBox
        Public cboレジFrom As New ComboBox, cboレジTo As New ComboBox

        ''' <summary>
        ''' Only indexes 1 to 23 get boxes, so element 0 of each array stays Nothing.
        ''' </summary>
        Private mtxtFrom(23), mtxtTo(23) As NnsTextBox.NnsTextBox

        Public Event Frmプリント範囲_ShownGo()
        Public Event Frmプリント範囲_Disp_New_Go()
        Public Event Frmプリント範囲_Out(ByVal e As Integer)
        Public Event Frmプリント範囲_TxtIn(ByVal e As Integer)
        Public Event Frmプリント範囲_Lost(ByVal e As Integer)
        Public Event Frmプリント範囲_Got(ByVal e As Integer)
        Public Event Frmプリント範囲_Txtchg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn2Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Rbn3Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk1Chg(ByVal e As Integer)
        Public Event Frmプリント範囲_Chk2chg(ByVal e As Integer)

        Public Sub New()
            ClientSize = New Size(800, 579)
            CntFP.Location = New Point(0, 480)
            CntHP.TabStop = False
            CntFP.TabStop = False
            Controls.AddRange({CntHP, CntFP})
            KeyPreview = True
            FormBorderStyle = FormBorderStyle.FixedSingle
            MaximizeBox = False
            StartPosition = FormStartPosition.CenterScreen
            '全項目の入力欄（非表示の項目も参照されるため作成しておく）
            For i = 1 To 23
                mtxtFrom(i) = fncTxt(i)
                mtxtTo(i) = fncTxt(i)
            Next
            txt店舗From = mtxtFrom(WGK_TENPO)
            txt日付From = mtxtFrom(WGK_NITIJI)
            txt部門From = mtxtFrom(WGK_BUMON)
            txt部門To = mtxtTo(WGK_BUMON)
            txt季節From = mtxtFrom(WGK_KISETU)
            txt季節To = mtxtTo(WGK_KISETU)
            txtレジFrom = mtxtFrom(WGK_REJI)
            txt年月日From = mtxtFrom(WGK_NENGETU_D)
        End Sub

        Private Function fncTxt(i As Integer) As NnsTextBox.NnsTextBox
            ' Tag holds the item index, which the handlers use to map a box back to its gudt項目Data
            ' row. The From box and the To box share the same Tag.
            fncTxt = New NnsTextBox.NnsTextBox With {.Tag = i, .NnsDate = fncDate(i)}
            AddHandler fncTxt.Enter, AddressOf txt_Enter
            AddHandler fncTxt.Leave, AddressOf txt_Leave
            ' The lambda captures i, so each box raises Txtchg with its own index. A handler
            ' cannot tell From and To apart from this event alone.
            AddHandler fncTxt.TextChanged, Sub(s, e) RaiseEvent Frmプリント範囲_Txtchg(i)
            AddHandler fncTxt.NnsErrorChanged, AddressOf txt_NnsErrorChanged
        End Function

        '日付項目か
        Private Function fncDate(i As Integer) As Boolean
            ' Indexes WGK_NENGETU and WGK_NITIJI, and every index from WGK_NENGETU_D upward, are
            ' treated as yyyyMMdd dates. This decides both the box's check and the way sub初期値 and
            ' txt_Leave format it.
            Return i = WGK_NENGETU OrElse i = WGK_NITIJI OrElse i >= WGK_NENGETU_D
        End Function

        Private Sub mFrmプリント範囲_Load(sender As Object, e As EventArgs) Handles MyBase.Load
            ' Xml会社 must hold a number, because CInt throws on blank or non-numeric text.
            Dim int会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
            gdtbTenpo = fncMaster("TENPO", int会社)
            gdtbBumon = fncMaster("BUMON", int会社)
            gdtbMaker = fncMaster("MAKER", int会社)
            glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
            '入力項目の配置
            For i = 1 To 23
                Dim u = gudt項目Data(i)
                ' Items whose mintFlag is not 1 get no label and no box on screen. Their boxes
                ' still exist, but they have no Parent, so NnsTextBox never checks them.
                If u.mintFlag <> 1 Then Continue For
                ' The width grows 8 px per byte of input plus 12. For example, mintNnsMaxByte 6
                ' gives 60 px, so the From box starts at PosX+120, the "～" label at PosX+186 and
                ' the To box at PosX+210.
                Dim intW = u.mintNnsMaxByte * 8 + 12
                subLbl(u.mstrName, u.mintPosX, u.mintPosY)
                subTxt配置(mtxtFrom(i), u, u.mintPosX + 120, intW, 0)
                If u.mintToTxtFlag = 1 Then
                    subLbl("～", u.mintPosX + 126 + intW, u.mintPosY)
                    subTxt配置(mtxtTo(i), u, u.mintPosX + 150 + intW, intW, 1)
                End If
            Next
            'チェックボックス・ラジオのグループ（1,2:チェック 3～5:ラジオ1～3）
            For g = 1 To 5
                ' Pass g 1 and 2 take check groups 1 and 2, and pass g 3 to 5 take radio groups 1
                ' to 3 (g-2).
                Dim udt = If(g <= 2, gudtチェックボックス項目Data(g), gudtラジオボックス項目Data(g - 2))
                If udt.mintFlag <> 1 Then Continue For
                Dim gbx As New GroupBox With {.Text = Trim(udt.mstrGbxNm)}
                gbx.SetBounds(udt.mintLocationX, udt.mintLocationY, udt.mintSizeWidth, udt.mintSizeHeight)
                For n = 1 To 8
                    ' fncFld reads the fields by name through reflection, so the names built here
                    ' must match the structure's field names exactly.
                    If Not fncFld(udt, "mblnchkNm" & n & "Flag") Then Continue For
                    Dim btn As ButtonBase
                    If g <= 2 Then
                        ' Only the first check box can start checked, and only when mblnchkNm1_Chk
                        ' is set. Because the handler is attached after the initializer, that
                        ' initial state raises no event.
                        Dim chk As New CheckBox With {.Checked = n = 1 AndAlso udt.mblnchkNm1_Chk}
                        AddHandler chk.CheckedChanged, AddressOf chk_CheckedChanged
                        btn = chk
                    Else
                        ' The first radio of each group starts checked. Radios in one GroupBox
                        ' exclude each other, so a group always opens with item 1 selected and no
                        ' event raised.
                        Dim rbn As New RadioButton With {.Checked = n = 1}
                        AddHandler rbn.CheckedChanged, AddressOf chk_CheckedChanged
                        btn = rbn
                    End If
                    btn.Text = fncFld(udt, "mstrchkNm" & n)
                    btn.Location = New Point(fncFld(udt, "mintchkNm" & n & "_X"), fncFld(udt, "mintchkNm" & n & "_Y"))
                    btn.AutoSize = True
                    ' The Tag packs the group and item as g*10+n. For example, the second radio of
                    ' radio group 1 gets 3*10+2 = 32, which chk_CheckedChanged splits back into 3
                    ' and 2.
                    btn.Tag = g * 10 + n
                    gbx.Controls.Add(btn)
                Next
                Controls.Add(gbx)
            Next
        End Sub

        Private Sub subLbl(str As String, intX As Integer, intY As Integer)
            ' The label is drawn 3 px below the row's Y, and its box is 20 px high from that same
            ' Y.
            Controls.Add(New Label With {.Text = Trim(str), .Location = New Point(intX, intY + 3), .AutoSize = True})
        End Sub

        Private Sub subTxt配置(txt As NnsTextBox.NnsTextBox, udt As 項目, intX As Integer, intW As Integer, intTo As Integer)
            txt.SetBounds(intX, udt.mintPosY, intW, 20)
            txt.MaxLength = udt.mintNnsMaxByte
            ' From gets mintIndex*2 and To gets mintIndex*2+1, so tab order goes through items by
            ' mintIndex and reaches each To right after its From. For example, mintIndex 3 gives
            ' tab indexes 6 and 7.
            txt.TabIndex = udt.mintIndex * 2 + intTo
            ' This TabStop setting is also what Enter navigation uses, because SelectNextControl
            ' skips boxes that are not tab stops.
            txt.TabStop = udt.mintTabStop = 1
            txt.NnsMsg = Trim(udt.mstrMemo1)
            Controls.Add(txt)
        End Sub

        'グループ項目の n 番目の値
        Private Function fncFld(udt As チェックボックス項目, strName As String) As Object
            ' GetField finds only public instance fields. The structure's Dim fields are public,
            ' and GetValue returns the value boxed as Object.
            Return GetType(チェックボックス項目).GetField(strName).GetValue(udt)
        End Function

        'マスタ（会社の CD, NM。CD がキー）
        Private Function fncMaster(strTable As String, int会社 As Integer) As DataTable
            Dim dtb As New DataTable
            ' CD is the primary key, so rows can be looked up by code. When Fill meets a CD
            ' already in the table, it updates that row rather than adding a second one.
            dtb.PrimaryKey = {dtb.Columns.Add("CD", GetType(Integer))}
            dtb.Columns.Add("NM", GetType(String))
            ' Only the three fixed table names passed by Load are concatenated here. If the query
            ' fails, the return value is ignored and the table stays empty.
            clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dtb, "select CD, NM from " & strTable & " where KAISYA = :P0", int会社)
            Return dtb
        End Function

        Private Sub mFrmプリント範囲_Shown(sender As Object, e As EventArgs) Handles Me.Shown
            ' ShownGo handlers run before the boxes are filled, so init values they write into
            ' gudt項目Data are the ones shown. Disp_New_Go then runs with the boxes already filled.
            RaiseEvent Frmプリント範囲_ShownGo()
            sub初期値()
            RaiseEvent Frmプリント範囲_Disp_New_Go()
        End Sub

        '初期値（日付の0は空欄、処理店舗固定時は店舗を入力不可）
        Private Sub sub初期値()
            For i = 1 To 23
                With gudt項目Data(i)
                    ' Setting Text raises TextChanged, which fires Txtchg for each index and
                    ' re-checks every placed box.
                    mtxtFrom(i).Text = fncInit(i, .mlngInitFrom, .mstrInitFrom)
                    mtxtTo(i).Text = fncInit(i, .mlngInitTo, .mstrInitTo)
                End With
            Next
            Dim int処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
            ' The store box stays editable only when 処理店舗 is 99999. Any other value is written
            ' into the box and the box is locked.
            txt店舗From.Enabled = int処理店舗 = 99999
            If Not txt店舗From.Enabled Then txt店舗From.Text = int処理店舗
        End Sub

        Private Function fncInit(i As Integer, lng As Long, str As String) As String
            ' Only WGK_HINBAN takes its initial value from the string field. Every other item uses
            ' the Long field.
            If i = WGK_HINBAN Then Return str
            ' Non-date items show the Long as plain text, so 0 appears as "0" rather than blank.
            If Not fncDate(i) Then Return lng
            ' For dates, 0 gives a blank box. Other values get slashes after the fourth and sixth
            ' digits, for example 12345678 becomes "1234/56/78".
            Return If(lng = 0, "", Format(lng, "0000/00/00"))
        End Function

        Private Sub txt_Enter(sender As Object, e As EventArgs)
            RaiseEvent Frmプリント範囲_Got(sender.Tag)
            'ガイド表示（エラー中はエラーメッセージを残す）
            If Not mblnERR_On Then
                ' While any box is in error, entering a box keeps the error text in the footer
                ' instead of replacing it with this guide.
                CntFP.mcntFPstrMsg = Trim(gudt項目Data(sender.Tag).mstrMemo1)
                CntFP.cntsubFP_Disp(5)
            End If
        End Sub

        Private Sub txt_Leave(sender As Object, e As EventArgs)
            Dim dat As Date
            '日付は yyyy/MM/dd で表示
            If fncDate(sender.Tag) AndAlso Date.TryParseExact(Replace(sender.Text, "/", ""), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, dat) Then
                ' Reassigning Text raises TextChanged again. The check strips the slashes, so a
                ' valid date stays valid.
                sender.Text = dat.ToString("yyyy/MM/dd")
            End If
            ' Lost is raised after any reformatting, so handlers see the final text.
            RaiseEvent Frmプリント範囲_Lost(sender.Tag)
        End Sub

        Private Sub txt_NnsErrorChanged(sender As Object, e As EventArgs)
            ' The flag is rebuilt over both arrays, so it stays on while any box is in error. The
            ' null test skips the empty element 0.
            mblnERR_On = mtxtFrom.Concat(mtxtTo).Any(Function(t) t IsNot Nothing AndAlso t.NnsError)
            ' The footer message changes only when the sender turns to error. Clearing an error
            ' leaves the old text in place.
            If sender.NnsError Then
                CntFP.mcntFPstrMsg = sender.NnsMsg
                CntFP.cntsubFP_Disp(5)
            End If
        End Sub

        Private Sub chk_CheckedChanged(sender As Object, e As EventArgs)
            ' The Tag is split back into group and item. For example, Tag 32 gives n = 2 and group
            ' 32\10 = 3, which raises Rbn1Chg(2).
            Dim n As Integer = sender.Tag Mod 10
            'ラジオは選ばれた方だけ
            Select Case sender.Tag \ 10
                Case 1 : RaiseEvent Frmプリント範囲_Chk1Chg(n)
                Case 2 : RaiseEvent Frmプリント範囲_Chk2chg(n)
                ' Selecting one radio unchecks another, and both raise CheckedChanged. Only the
                ' newly checked one raises Rbn1Chg, Rbn2Chg or Rbn3Chg, while check boxes raise on
                ' both states.
                Case 3 : If sender.Checked Then RaiseEvent Frmプリント範囲_Rbn1Chg(n)
                Case 4 : If sender.Checked Then RaiseEvent Frmプリント範囲_Rbn2Chg(n)
                Case 5 : If sender.Checked Then RaiseEvent Frmプリント範囲_Rbn3Chg(n)
            End Select
        End Sub

        'Mono は閉じたダイアログ（メッセージボックス等）を所有したまま終了時にファイナライズし、異常終了するため先に破棄
        Private Sub mFrmプリント範囲_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
            For Each f In OwnedForms
                f.Dispose()
            Next
        End Sub

        ''' <summary>Fkey(1～24) をパネルに反映して再表示</summary>
        Public Sub subFkey_Function()
            ' Callers set Fkey first and then call this method. The panel holds its own copy of
            ' the flags, so changes to Fkey show only after this runs.
            For i = 1 To 24
                CntFP.mcntFPintF_FUNC(i) = Fkey(i)
            Next
            CntFP.cntsubFP_Disp(1)
        End Sub

        'F1～F12→1～12、Shift+F1～F12→13～24。Enter→次の入力欄
        Private Sub mFrmプリント範囲_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
            If e.KeyCode >= Keys.F1 AndAlso e.KeyCode <= Keys.F12 Then
                ' Plain F1 to F12 map to 1 to 12, and Shift adds 12. For example, F3 gives 2+1 = 3
                ' and Shift+F3 gives 2+13 = 15, both within Fkey(24).
                Dim n = e.KeyCode - Keys.F1 + If(e.Shift, 13, 1)
                If Fkey(n) Then CntFP.cntFkey_Down_Chk(n)
                ' The key is marked handled even when it is disabled, so it never reaches the
                ' focused control.
                e.Handled = True
            ElseIf e.KeyCode = Keys.Enter AndAlso TypeOf ActiveControl Is NnsTextBox.NnsTextBox Then
                ' TxtIn is raised while the box still has focus. SelectNextControl then moves
                ' along the tab order among tab stops and wraps past the last box, and
                ' SuppressKeyPress stops the Enter key reaching the box.
                RaiseEvent Frmプリント範囲_TxtIn(ActiveControl.Tag)
                SelectNextControl(ActiveControl, True, True, True, True)
                e.SuppressKeyPress = True
            End If
        End Sub

        Private Sub CntFP_cntFkey_Down(ByVal e As Integer) Handles CntFP.cntFkey_Down
            Select Case e
                Case FGK_CANCEL                 '中止：初期値に戻す
                    ' The flag is set here and is not cleared anywhere in this class. The boxes
                    ' are then refilled from gudt項目Data, and Disp_New_Go is raised as on first
                    ' display.
                    mblnChk_Cancel = True
                    sub初期値()
                    RaiseEvent Frmプリント範囲_Disp_New_Go()
                Case FGK_SHT_F1                 '担当者変更
                    Dim str = Trim(InputBox("担当者コードを入力してください。", "担当者"))
                    ' A blank entry, which is also what InputBox returns on cancel, leaves the
                    ' current person unchanged without a message.
                    If str = "" Then Exit Sub
                    If IsNumeric(str) AndAlso fncTANTO_Nm_Get(CLng(str)) <> "" Then
                        glngIni担当者 = CLng(str)
                        ' The code is shown zero-padded to five digits, for example 42 becomes
                        ' "00042".
                        CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
                        CntHP.mcntHP_Disp()
                    Else
                        MessageBox.Show("担当者が登録されていません。", "担当者", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Case Else
                    ' Every other key that passes the Fkey check, including end and print, is
                    ' passed to the host through Out.
                    RaiseEvent Frmプリント範囲_Out(e)
            End Select
        End Sub

    End Class

End Namespace
