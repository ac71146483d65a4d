' Builds 格下伝票 slips for one store. It reads a screen definition, hosts the shared range dialog
' gFrmプリント範囲, and on F12 reads matching products from SYOHN, reprices their cost by an entered
' rate and inserts the result through gobjKAKUDOUP. Load must run first: it opens or borrows the
' connection, hands it to the shared objects, loads settings and the lock-date window, and parses
' the definition XML and the command line into the global gudt arrays. Shown then copies those
' arrays into the dialog, routes its events to the handlers here and shows it modally; this form
' closes as soon as the dialog returns. F-key events reach gFrmプリント範囲_Out, which checks for errors
' and calls Execute; Execute converts rows with the two ConvertTo overloads, writes them in one
' transaction in Insert and lists new slips and failed products in ShowResult, while Option
' Compare Text makes this file's string comparisons ignore case.
Option Compare Text

Imports System.Xml.Serialization

Public Class mFrmH0318MH
    ''' <summary>
    ''' True only when Load opened the connection itself; FormClosed closes it only then, so a
    ''' connection that was already open stays with its owner.
    ''' </summary>
    Private mblnDBOpen As Boolean                   'DB Open Flag
    ''' <summary>
    ''' Relative path that subXml_画面定義_Read appends to either the system folder or the application
    ''' folder; Shown also hands it to the dialog.
    ''' </summary>
    Private mstr画面定義_File As String = "\INI\H0318MH_格下伝票作成.xml"    '画面定義ファイル名称
    ''' <summary>
    ''' Full path chosen in subXml_画面定義_Read, used both to read the definition and, when no file
    ''' exists, to write the defaults.
    ''' </summary>
    Private mstrXml画面定義_File As String
    ''' <summary>
    ''' Reading and writing both use this encoding, so the definition file keeps one encoding across
    ''' runs.
    ''' </summary>
    Private Shift_JIS As System.Text.Encoding = System.Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>
    ''' Holds the deserialized definition; subXML_NoFile fills it with defaults when no file exists,
    ''' and its printer entry feeds the header bar and gstrPrinterNm.
    ''' </summary>
    Public mXml画面定義 As XmlData = New XmlData()       '画面定義ファイルデータ
    ''' <summary>
    ''' One serializer for XmlData serves both Deserialize in subXml_画面定義_Read and Serialize in
    ''' subXML_NoFile.
    ''' </summary>
    Private serializer As XmlSerializer = New XmlSerializer(GetType(XmlData))

    '個別
    Private mdecRec_Cnt As Decimal = 0          'マスタ出力レコード数
    Private mdecRec_Cnt_M As Decimal = 0        'テーブル＿マスタ出力レコード数
    Private mdecRec_Cnt_T As Decimal = 0        'テーブル＿トラン出力レコード数
    Private mTxtBox As NnsTextBox.NnsTextBox    'NEXT ＣＴＬ
    Private mintTag As Integer                  'TAG  0 = 送り有り
    ''' <summary>
    ''' Filled from Command() in Load before the definition is read, then split on commas by
    ''' subXml_to_項目Data into gudtCommandData.
    ''' </summary>
    Private mstrCommand As String = ""

    ''' <summary>
    ''' Each member is one comma-separated record; XmlSerializer matches members by element name, so
    ''' a renamed member is no longer filled from existing files.
    ''' </summary>
    Public Structure XmlData
        Dim Xml名称 As String
        Dim Xmlタイトル As String
        Dim Xml店舗 As String
        Dim Xml年月 As String
        Dim Xml日付 As String
        Dim Xml大分類 As String
        Dim Xml分類 As String
        Dim Xml部門 As String
        Dim Xml仕入先 As String
        Dim Xmlメーカー As String
        Dim Xml商品 As String
        Dim Xml得意先 As String
        Dim Xml担当者 As String
        Dim Xmlクラス As String
        Dim Xml委託 As String
        Dim Xmlレポート As String
        Dim Xmlレジ As String
        Dim Xml品番 As String
        Dim Xmlカラー As String
        Dim Xmlサイズ As String
        Dim Xml季節 As String
        '
        Dim Xml年月日 As String
        Dim Xml年月日２ As String
        Dim Xml年月日３ As String
        Dim Xml年月日４ As String
        Dim Xmlチェック1 As String
        Dim Xmlチェック2 As String
        Dim Xmlラジオ1 As String
        Dim Xmlラジオ2 As String
        Dim Xmlラジオ3 As String
        Dim Xml帳票ヘッダーA As String
        Dim Xml帳票ヘッダーB As String
        Dim Xml帳票ヘッダーC As String
        Dim Xml帳票ヘッダーD As String
        Dim Xmlプリンター As String
    End Structure
    ''' <summary>
    ''' Index of the last item reported to gFrmプリント範囲_Got; a repeat of the same index returns there
    ''' without work.
    ''' </summary>
    Private mintBakGot_e As Integer                 'リストボックスのインデックス番号を退避
    Private mblnBumonFree_Get As Boolean = False
    Private mblnMakerFree_Get As Boolean = False
    Private mblnkisetFree_Get As Boolean = False    '季節フリー取得済かのフラグ

    ''' <summary>	メインルーチン処理	</summary>
    Public Shared Sub Main()
        ' Runs this form as the application's main window; its Load and Shown handlers drive the
        ' whole program.
        Call System.Windows.Forms.Application.Run(New mFrmH0318MH)
    End Sub
    '
    Private Sub mFrmH0318MH_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        '
        gobjCommDB.Xml初期設定.Xml担当者 = Format(glngIni担当者, "00000")
        ' Together with the staff number written just above, padded to five digits (42 becomes
        ' 00042), the level and last CSV path go back into the shared settings before psb共通終了
        ' runs, so it sees this session's values.
        gobjCommDB.Xml初期設定.Xml担当Level = Format(gintIni担当Level, "0")
        gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast = gstrIniCSV_WRITE_PATHLast
        Call gobjCommDB.psb共通終了()
        ' Only a connection this form opened is closed; one borrowed in Load stays open.
        If mblnDBOpen = True Then
            Call gobjCommDB.mcnnMate.Close()
        End If
        '
    End Sub
    '
    Private Sub mFrmH0318MH_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Scratch dates for building the lock-date window below.
        Dim c年月日 As Date
        Dim c年月 As Date
        Dim c月初 As Date
        '
        gstrVER = "Ver " & ProductVersion
        ' gstrAPL_PATH is the base of the definition path and the fallback when the system folder
        ' has no file.
        gstrAPL_PATH = Application.StartupPath '実行形式の格納フォルダー
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' A failed common start ends the process at once with End, so nothing after it runs.
        If Not gobjCommDB.pfc共通開始(Nothing) Then
            Call MsgBox("プログラム開始できませんでした。強制終了いたします。")
            End
        End If
        ' A connection already open is borrowed and not owned (mblnDBOpen False); a closed one is
        ' opened through gobjCommDB and owned, so FormClosed will close it.
        If mcnnMate.State = ConnectionState.Closed Then
            If Not gobjCommDB.pfcDBOpen() Then
                Call MsgBox("データベースに接続できませんでした。強制終了いたします。")
                End
                Exit Sub
            Else
                mcnnMate = gobjCommDB.mcnnMate
                mblnDBOpen = True
            End If
        Else
            gobjCommDB.mcnnMate = mcnnMate
            mblnDBOpen = False
        End If
        ' Every data object and the dialog share this one connection, so the transaction begun in
        ' Insert is on the connection gobjKAKUDOUP uses.
        gobjTenpo.mcnnMate = gobjCommDB.mcnnMate
        gobjBumon.mcnnMate = gobjCommDB.mcnnMate
        gobjTanto.mcnnMate = gobjCommDB.mcnnMate
        gobjSystm.mcnnMate = gobjCommDB.mcnnMate
        gobjSyohn.mcnnMate = gobjCommDB.mcnnMate
        gobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        gobjTaxmf.mcnnMate = gobjCommDB.mcnnMate
        gobjKAKUDOUP.mcnnMate = gobjCommDB.mcnnMate
        gFrmMs_Get.mcnnMate = gobjCommDB.mcnnMate
        gFrmプリント範囲.mcnnMate = gobjCommDB.mcnnMate
        '
        gobjTenpo.mobjcommDB = gobjCommDB
        ' Each data object also receives gobjCommDB itself; gobjSystm and gFrmMs_Get receive only
        ' the connection.
        gobjBumon.mobjcommDB = gobjCommDB
        gobjTanto.mobjcommDB = gobjCommDB
        gobjSyohn.mobjcommDB = gobjCommDB
        gobjSNAME.mobjcommDB = gobjCommDB
        gobjTaxmf.mobjcommDB = gobjCommDB
        gobjKAKUDOUP.mobjcommDB = gobjCommDB
        gFrmプリント範囲.gobjCommDB = gobjCommDB
        '
        ' 共通項目型取得
        Call gobjCommDB.pfcGetSysdate()
        ' Start date and time from pfcGetSysdate are kept here, then replaced further down with
        ' the local clock.
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time
        '
        ' 初期設定取得
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        ' Each numeric setting goes through CInt or CLng, so a blank or non-numeric value in the
        ' settings throws here and stops Load.
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintIni複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        ' CBool accepts True/False text as well as numeric text, where any nonzero number means
        ' True.
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)
        gintIni処理店舗 = CInt(gobjCommDB.Xml初期設定.Xml処理店舗)
        gstrIniプリンター = gobjCommDB.Xml初期設定.Xmlプリンター
        gintIni週開始曜日 = CInt(gobjCommDB.Xml初期設定.Xml週開始曜日)
        gintIni下代表示 = CInt(gobjCommDB.Xml初期設定.Xml下代表示)
        gintIniTotalPage = CInt(gobjCommDB.Xml初期設定.XmlTotalPage)
        '
        mstrCommand = Command()
        '
        ' 画面定義XML読込
        Call subXml_画面定義_Read()
        If IsDisposed Then Exit Sub     ' closed: the definition is not to specification
        '
        'システム情報
        Call gobjSystm.subシステム_Clear_All()
        ' gobjSystm reads by company, so the key is set in slot 0 before fncシステム_get fills that
        ' same slot.
        gobjSystm.mudtSYSTM(0).mintKAISYA = gintIni会社
        Call gobjSystm.fncシステム_get()
        ' Fiscal start and closing day go to gobj日付管理 below, and the rounding method is passed to
        ' fncGet税込額 in ConvertTo.
        gint期首 = gobjSystm.mudtSYSTM(0).mintHAJIME
        gint締日 = gobjSystm.mudtSYSTM(0).mintSIME
        gint端数処理 = gobjSystm.mudtSYSTM(0).mintHASU
        With gobjSystm.mudtSYSTM(0)
            ' Both address lines are trimmed and joined without a separator.
            gstrSysADDR = Trim(.mstrADDR1) & Trim(.mstrADDR2)
            gstrSysNM = .mstrNM
            gstrSysTel = .mstrTEL
        End With
        '
        gintLockDate = gobjSystm.mudtSYSTM(0).mintSIRLOCK
        ' The yyyyMMdd integer gets slashes through the numeric format so that Date.Parse can read
        ' it. A lock date of 0 (none) has no window, as in Execute.
        If gintLockDate > 0 Then
            c年月日 = Date.Parse(Format(gintLockDate, "0000/00/00"))
            c月初 = c年月日.AddDays(1)
            '
            '     "システム情報のロック最終日にシステム日をプラス する"
            '
            c年月日 = New Date(c月初.Year, c月初.Month, 1) '当月1日
            ' Example: a lock date of 31 January gives c月初 1 February, c年月日 1 February, c年月 1
            ' March and an end of 31 March; a lock date of 15 January gives c年月日 1 January, c年月 1
            ' February and an end on the last day of February.
            c年月 = c年月日.AddMonths(1) '翌月1日
            ' c月初 is the day after the lock date. The upper bound is the end of the next month:
            ' the day before the first of the month after it.
            gintLockDateEnd = CInt(Format(c年月.AddMonths(1).AddDays(-1), "yyyyMMdd"))
        End If
        '
        ' 小数点以下桁数の取得
        gintIniCYOUAI = 0
        ' Each その他名称 lookup puts company, main 999 and a sub code into slot 0 of gobjSNAME; when
        ' fncその他名_get finds nothing, the global keeps the default set just before.
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 28          '小数点以下桁数
            If .fncその他名_get() = True Then
                ' Convert.ToInt32 rounds the decimal to the nearest integer with halves going to
                ' even, so 2.5 becomes 2 and 3.5 becomes 4.
                gintIniCYOUAI = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
            .mudtSNAME(0).mlngSUB = 34          '小数点以下桁数
            If .fncその他名_get() = True Then
                gint数量少数桁 = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        ' 商品情報引数　0:会社　1:店舗　2:CD　3:SCD　4:テーブル　5:マスタ
        gintSyohnTenpoLock = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40          '商品検索時の店舗コード制限
            If .fncその他名_get() = True Then
                gintSyohnTenpoLock = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        ' The store-restriction setting is also handed to gobjSyohn.
        gobjSyohn.mintSyohnTenpoLock = gintSyohnTenpoLock
        '色サイズは初期設定（商品マスタ）で設定
        gintColor_Select = 0
        gintSize_Select = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 49     '   その他名称マスタより  1:マスタ参照　0:カラーボックス
            If .fncその他名_get() = True Then
                ' When this stays 0, ConvertTo replaces the product's colour text with a name
                ' looked up by COLONO; the size setting below works the same way with SIZENO.
                gintColor_Select = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 50     '   その他名称マスタより  1:マスタ参照　0:カラーボックス
            If .fncその他名_get() = True Then
                gintSize_Select = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
        '
        gintRound原価 = 0
        gintRound売価 = 0
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 302     ' 1つ目単価の四捨五入方法  2つ目売価の四捨五入方法
            If .fncその他名_get() = True Then
                ' VALUE1 is the rounding mode that ConvertTo passes to fncRound for the new cost;
                ' VALUE2 is kept in gintRound売価.
                gintRound原価 = Convert.ToInt32(.mudtSNAME(0).mdecVALUE1)
                gintRound売価 = Convert.ToInt32(.mudtSNAME(0).mdecVALUE2)
            End If
        End With
        '
        ' その他名称マスタより
        bln定価は税抜 = False
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 60     '元単価　税込価格区分　0:税込　1:税抜
            ' Any VALUE1 above zero sets bln定価は税抜, which makes ConvertTo compute WARI from the
            ' pre-tax new sell price instead of the tax-inclusive one.
            If .fncその他名_get() = True And .mudtSNAME(0).mdecVALUE1 > 0 Then
                bln定価は税抜 = True
            End If
        End With
        'ロック日付
        gblnEnableLockDate_SDate = True
        gblnEnableLockDate_DDate = True
        With gobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 179     '仕入値引ロック日を伝票日付に適用  1::ON  0:OFF
            If .fncその他名_get() = True Then
                ' Convert.ToBoolean on a decimal gives True for any nonzero value; with VALUE1
                ' zero, Execute holds the entered date to the lock window.
                gblnEnableLockDate_SDate = Convert.ToBoolean(.mudtSNAME(0).mdecVALUE1)
                gblnEnableLockDate_DDate = Convert.ToBoolean(.mudtSNAME(0).mdecVALUE2)
            End If
        End With
        '
        gobj日付管理.mint週開始 = gintIni週開始曜日
        gobj日付管理.mint期首 = gint期首
        gobj日付管理.mint締日 = gint締日
        '
        ' 開始時間
        gintSTART_Date = CInt(Format(Now, "yyyyMMdd"))
        ' Start date and time are reset from the local clock as integers; 09:05:07 formats as
        ' 090507 and becomes 90507.
        gintSTART_Time = CInt(Format(Now, "HHmmss"))

        ' The product and customer caches start empty for this run.
        gdtbSyohn_H.Clear()
        gdtbKyaku_H.Clear()

        'GetSnameNM
        subGetSnameNM()

    End Sub

    ''' <summary>処理概要: 設定ファイル名はcommand項目２には処理番号</summary>
    ''' <remarks>説明補足: </remarks>
    Private Sub FrmH0318MH_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        '
        With gFrmプリント範囲
            'リスナー登録
            AddHandler .Frmプリント範囲_ShownGo, AddressOf gFrmプリント範囲_ShownGo
            ' Each dialog event is routed to a handler here; Out carries the F-key actions, while
            ' ShownGo and Disp_New_Go set up the rate field and the first focus.
            AddHandler .Frmプリント範囲_Disp_New_Go, AddressOf gFrmプリント範囲_Disp_New_Go
            AddHandler .Frmプリント範囲_Out, AddressOf gFrmプリント範囲_Out
            AddHandler .Frmプリント範囲_TxtIn, AddressOf gFrmプリント範囲_TxtIn
            AddHandler .Frmプリント範囲_Lost, AddressOf gFrmプリント範囲_Lost
            AddHandler .Frmプリント範囲_Got, AddressOf gFrmプリント範囲_Got
            AddHandler .Frmプリント範囲_Txtchg, AddressOf gFrmプリント範囲_TxtChg
            AddHandler .Frmプリント範囲_Rbn1Chg, AddressOf gFrmプリント範囲_Rbn1Chg
            AddHandler .Frmプリント範囲_Rbn2Chg, AddressOf gFrmプリント範囲_Rbn2Chg
            AddHandler .Frmプリント範囲_Rbn3Chg, AddressOf gFrmプリント範囲_Rbn3Chg
            AddHandler .Frmプリント範囲_Chk1Chg, AddressOf gFrmプリント範囲_Chk1Chg
            AddHandler .Frmプリント範囲_Chk2chg, AddressOf gFrmプリント範囲_Chk2Chg
            'Open
            .mstr画面定義_File = mstr画面定義_File
            ' The ReDim is followed by plain assignment, so the dialog holds the same array
            ' objects as the globals; a change made through either side, such as the check set
            ' further down, is seen by both.
            ReDim .gudtCommandData(gudtCommandData.Length)
            .gudtCommandData = gudtCommandData
            ReDim .gudtチェックボックス項目Data(gudtチェックボックス項目Data.Length)
            .gudtチェックボックス項目Data = gudtチェックボックス項目Data
            ReDim .gudtラジオボックス項目Data(gudtラジオボックス項目Data.Length)
            .gudtラジオボックス項目Data = gudtラジオボックス項目Data
            ReDim .gudt項目Data(gudt項目Data.Length)
            .gudt項目Data = gudt項目Data
            'ヘッダータイトル
            gHeaderTitle = Trim(gudt項目Data(0).mstrMemo1)
            ' gHeaderTitle comes from Memo1 of slot 0 and is reused as the header bar title, in
            ' Execute's confirmation prompt and in its failure message.
            .Text = " "
            .CntHP.mcntHP_Init()
            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_NAME(1) = gstrPGMID
            .CntHP.mcntHP_NAME(2) = gstrVER
            .CntHP.mcntHP_NAME(3) = "店舗番号:"
            .CntHP.mcntHP_NAME(4) = Format(gintIni店舗, "####0")
            .CntHP.mcntHP_NAME(5) = "端末番号:"
            .CntHP.mcntHP_NAME(6) = Format(gintIni端末, "####0")
            .CntHP.mcntHP_NAME(7) = "担当者:"
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "####0")
            ' The printer name appears in header slot 11 only when the definition names one.
            If Len(Trim(mXml画面定義.Xmlプリンター)) > 0 Then .CntHP.mcntHP_NAME(11) = mXml画面定義.Xmlプリンター
            .CntHP.mcntHP_Disp()
            '
            'ファンクションバー表示
            .CntFP.mcntFP_Init()
            ' These visibility flags are copied into Fkey for keys 1 to 24 further down, after
            ' which F1, F3, F12 and the two shifted keys are switched on and the print,
            ' quick-print, PDF and CSV keys off.
            .CntFP.mcntFPintF_FUNC(0) = True
            .CntFP.mcntFPintF_FUNC(FGK_END) = True
            .CntFP.mcntFPstrL_NAME(FGK_END) = "F1"
            .CntFP.mcntFPstrB_NAME(FGK_END) = "終了"
            .CntFP.mcntFPcolBColor(FGK_END) = Color.LightCoral
            .CntFP.mcntFPcolFColor(FGK_END) = Color.Black
            .CntFP.mcntFPintF_FUNC(FGK_CANCEL) = False      ' False:非表示  True:表示
            .CntFP.mcntFPstrL_NAME(FGK_CANCEL) = "F3"
            .CntFP.mcntFPstrB_NAME(FGK_CANCEL) = "中止"
            .CntFP.mcntFPcolBColor(FGK_CANCEL) = Color.LightPink
            .CntFP.mcntFPcolFColor(FGK_CANCEL) = Color.Red
            .CntFP.mcntFPintF_FUNC(FGK_PRINT) = False      ' False:非表示  True:表示
            .CntFP.mcntFPstrL_NAME(FGK_PRINT) = "F12"
            .CntFP.mcntFPstrB_NAME(FGK_PRINT) = "実行"
            .CntFP.mcntFPcolBColor(FGK_PRINT) = Color.White
            .CntFP.mcntFPcolFColor(FGK_PRINT) = Color.Black
            .CntFP.mcntFPintF_FUNC(FGK_SHT_F1) = False      ' False:非表示  True:表示
            .CntFP.mcntFPstrL_NAME(FGK_SHT_F1) = "F1 "
            .CntFP.mcntFPstrB_NAME(FGK_SHT_F1) = "担当者"
            .CntFP.mcntFPcolBColor(FGK_SHT_F1) = Color.LightGray
            .CntFP.mcntFPcolFColor(FGK_SHT_F1) = Color.Black
            .CntFP.mcntFPintF_FUNC(FGK_SHT_F5) = False      ' False:非表示  True:表示
            .CntFP.mcntFPstrL_NAME(FGK_SHT_F5) = "F5 "
            .CntFP.mcntFPstrB_NAME(FGK_SHT_F5) = "設定"
            .CntFP.mcntFPcolBColor(FGK_SHT_F5) = Color.LightGray
            .CntFP.mcntFPcolFColor(FGK_SHT_F5) = Color.Black
            ' Fkey starts as a copy of the visibility flags for all 24 slots before the explicit
            ' settings below override some of them.
            For i As Integer = 1 To 24
                .Fkey(i) = .CntFP.mcntFPintF_FUNC(i)
            Next i
            .CntFP.cntsubFP_Disp(1)
            'フラグ初期化
            .mblnChk_Cancel = False
            ' The staff number is redisplayed with five digits, replacing the '####0' form set
            ' above.
            .CntHP.mcntHP_NAME(8) = Format(glngIni担当者, "00000")
            .CntHP.mcntHP_Disp()
            ' ファンクションキー制御
            .Fkey(FGK_END) = True
            .Fkey(FGK_CANCEL) = True
            .Fkey(C_F印刷) = False
            .Fkey(C_F即印刷) = False
            .Fkey(C_FＰＤＦ) = False
            .Fkey(C_FＣＳＶ) = False
            .Fkey(FGK_PRINT) = True
            .Fkey(FGK_SHT_F1) = True
            .Fkey(FGK_SHT_F5) = True
            ' Fキー制御
            .subFkey_Function()
            'コマンドによる処理
            subCommand_処理()
            '
            ' ***** 初期値セット *****
            .gudtチェックボックス項目Data(1).mblnchkNm1_Chk = True
            ' SNAME_Home取得済
            .gblnSNAME_Home_get = True
            ' 画面表示位置
            Call .ShowDialog()

            ' 終了処理
            Enabled = True      ' Mono closes no disabled form
            ' This form only hosts the dialog, so once ShowDialog returns it closes, which raises
            ' FormClosed and ends the Application.Run loop.
            Call Me.Close()
        End With
    End Sub

    ''' <summary>'Commandによる、処理タイプ決定</summary>
    ''' <remarks></remarks>
    Private Sub subCommand_処理()
        '
        If gudtCommandData(1).mstrCommand = "" Then
            ' A blank first argument gives type 0; otherwise Val reads the leading digits, so '2a'
            ' gives 2 and text with no leading digits gives 0.
            gint処理タイプ = 0
        Else
            '処理タイプ
            gint処理タイプ = CInt(Val(gudtCommandData(1).mstrCommand))
        End If
        '
    End Sub


    Public Sub New()

        ' この呼び出しは Windows フォーム デザイナーで必要です。

        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub


    ''' <summary>
    ''' Runs the batch for one store: checks the date and store, asks for confirmation, reads
    ''' products, converts each line, asks what to do about tax failures, inserts all good lines in
    ''' one transaction and reports; the function bar shows steps 1 to 5 of 5.
    ''' </summary>
    Private Sub Execute()
        ' The text boxes are turned into numbers by implicit conversion as they are read, the date
        ' through fncCheck_CInt; store, department range and season range become the query's
        ' filters.
        Dim tenpo As Integer = gFrmプリント範囲.txt店舗From.Text
        Dim sdate As Integer = fncCheck_CInt(gFrmプリント範囲.txt日付From.Text)
        Dim bumonFrom As Integer = gFrmプリント範囲.txt部門From.Text
        Dim bumonTo As Integer = gFrmプリント範囲.txt部門To.Text
        Dim kisetuFrom As Integer = gFrmプリント範囲.txt季節From.Text
        Dim kisetuTo As Integer = gFrmプリント範囲.txt季節To.Text
        ' rate is a percentage; ShownGo limits the field to 0 through 100 with two decimals, and
        ' the definition's initial 50 shows as 50.00.
        Dim rate As Decimal = gFrmプリント範囲.txtレジFrom.Text
        If gFrmプリント範囲.txt日付From.Text = "" Then Exit Sub
        ' The date is held to the window only when a lock date is set and the slip-date setting is
        ' off; it must lie after gintLockDate and on or before gintLockDateEnd, so with a lock of
        ' 31 January and an end of 31 March, 31 January and 1 April are refused and 1 February is
        ' accepted.
        If gblnEnableLockDate_SDate = False And gintLockDate > 0 Then

            If fncCheck_CInt(gFrmプリント範囲.txt日付From.Text) <= gintLockDate _
            Or fncCheck_CInt(gFrmプリント範囲.txt日付From.Text) > gintLockDateEnd Then
                Dim strLock As String = gintLockDate
                ' The lock date is rebuilt as yyyy/MM/dd so CDate can parse it, then one day is
                ' added to give the start shown in the message.
                strLock = strLock.Substring(0, 4) & "/" & strLock.Substring(4, 2) & "/" & strLock.Substring(6, 2)
                Dim lockdate As Date = CDate(strLock)
                '   "システム情報のロック最終日にシステム日をプラス する"
                strLock = lockdate.AddDays(1)
                Dim strMessage As String = "仕入ロック日 " & strLock & " ～ " & Format(gintLockDateEnd, "0000/00/00") & " 以外は入力出来ません"
                MessageBox.Show(strMessage, "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If
        ' Rows.Find looks up the dialog's store table by its primary key; no row means the store
        ' is not registered, and focus goes back to the store field.
        Dim recTenpo As DataRow = gFrmプリント範囲.gdtbTenpo.Rows.Find(tenpo)
        If recTenpo Is Nothing Then
            MessageBox.Show("店舗番号の登録がありません", "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            gFrmプリント範囲.txt店舗From.Focus()
            Exit Sub
        End If

        Dim msg = gHeaderTitle & "処理を実行してもよろしいですか？"
        ' Choosing No returns focus to the store field and stops before any database work.
        If MessageBox.Show(msg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then gFrmプリント範囲.txt店舗From.Focus() : Exit Sub

        With gFrmプリント範囲
            ' Pbar(0) holds the step count, 5, and Pbar(1) the current step; every change is
            ' followed by cntsubFP_Disp(6) to redraw it.
            .CntFP.mcntFPintPbar(0) = 5
            .CntFP.mcntFPintPbar(1) = 1
            .CntFP.cntsubFP_Disp(6)
        End With

        With gobjCommDB
            '
            If .FncGET_MSG(37, 37) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            gFrmプリント範囲.CntFP.Refresh()
        End With

        Dim sql As String
        Dim succDatas As New List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_M)()
        Dim errorDatas As New List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_M)()

        ' MakeSQL_JanList returns a template; its placeholders {0} to {5} receive company, store,
        ' department range and season range in that order, all as integers.
        sql = String.Format(MakeSQL_JanList, gintIni会社, tenpo, bumonFrom, bumonTo, kisetuFrom, kisetuTo)
        Dim dt As New DataTable

        ' A failed query and an empty result are treated alike: SubNo_Data shows the no-data
        ' message and the run stops.
        If gobjKAKUDOUP.FncSQL_DataTable_EXEC(dt, sql) AndAlso dt.Rows.Count > 0 Then

            With gFrmプリント範囲
                .CntFP.mcntFPintPbar(1) = 2
                .CntFP.cntsubFP_Disp(6)
            End With

            Dim result As clsKAKUDOUP.mclsKAKUDOUP.Data_M
            For Each row As DataRow In dt.Rows
                ' Each row becomes a product record and then a slip line; zeiError reports whether
                ' a tax-inclusive price could not be computed for that line.
                Dim syohin As clsSYOHN.mclsSYOHN.Data = ConvertTo(tenpo, row)
                Dim zeiError As Boolean = False
                result = ConvertTo(sdate, rate, syohin, zeiError)
                ' Lines with a tax error are kept apart for the report and are never inserted.
                If zeiError Then
                    errorDatas.Add(result)
                Else
                    succDatas.Add(result)
                End If
            Next

            With gFrmプリント範囲
                .CntFP.mcntFPintPbar(1) = 3
                .CntFP.cntsubFP_Disp(6)
            End With

        Else
            SubNo_Data()
            Exit Sub
        End If


        ' Yes aborts and lists only the failed products; No goes on with the rest, and the
        ' failures are listed again in the final report.
        If errorDatas.Count > 0 Then
            If MessageBox.Show("税率の取得に失敗した商品があります。処理を中止しますか？", "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                ShowResult(Nothing, errorDatas)
                Exit Sub
            End If
        End If

        ' When every line failed, the no-data message is shown and the failures are listed,
        ' without starting a transaction.
        If succDatas.Count = 0 Then
            SubNo_Data()

            If errorDatas.Count > 0 Then
                ShowResult(Nothing, errorDatas)
            End If
            Exit Sub
        End If

        With gobjCommDB
            '
            If .FncGET_MSG(38, 38) Then
                gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
            End If
            gFrmプリント範囲.CntFP.cntsubFP_Disp(5)
            gFrmプリント範囲.CntFP.Refresh()
        End With

        ' Insert returns the key of every slip written, or Nothing after a rollback.
        Dim sts As List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_Key) = Insert(tenpo, sdate, succDatas)
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 4
            .CntFP.cntsubFP_Disp(6)
        End With

        ' Both outcomes are logged; on success the log records date, store, both ranges, the rate
        ' with two decimals and the slip count, such as 3伝票登録しました for three slips.
        If sts Is Nothing Then
            gobjCommDB.psbログ出力(gstrPGMID & " ,格下伝票作成に失敗しました。")
            MessageBox.Show(gHeaderTitle & "に失敗しました。", "確認", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            gobjCommDB.psbログ出力(gstrPGMID & " ,格下伝票作成  ,処理日 : " & sdate & " ,店舗 : " & tenpo & " ,部門 : " & bumonFrom & " - " & bumonTo & " ,季節 : " & kisetuFrom & " - " & kisetuTo & " ,掛率 : " & rate.ToString("#0.00") & " ," & sts.Count & "伝票登録しました。")
            ' The report lists the new slips first and any tax-error products after them.
            ShowResult(sts, errorDatas)
        End If

        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(1) = 5
            .CntFP.cntsubFP_Disp(6)
        End With
    End Sub

    ''' <summary>
    ''' Builds one report row per created slip (group 0) and one per failed product (group 1);
    ''' either list may be Nothing, and when both are empty the report has no rows.
    ''' </summary>
    Private Sub ShowResult(denpList As List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_Key), errorData As List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_M))
        Dim datas As New List(Of ReportViewModel)()

        If denpList IsNot Nothing Then
            For Each data As clsKAKUDOUP.mclsKAKUDOUP.Data_Key In denpList
                ' mintSDATE in yyyyMMdd form gets slashes through the numeric format '0000/00/00',
                ' and the slip number is right-aligned in eight characters, so 123 shows as five
                ' spaces followed by 123.
                datas.Add(New ReportViewModel() With {
                    .GroupType = 0,
                    .GroupTitle = "作成伝票情報",
                    .Header1 = "処理日",
                    .Header2 = "店舗",
                    .Header3 = "伝票番号",
                    .Detail1 = data.mintSDATE.ToString("0000/00/00"),
                    .Detail2 = data.mintTENPO.ToString(),
                    .Detail3 = String.Format("{0, 8}", data.mintDENP)
                })
            Next
        End If

        If errorData IsNot Nothing Then
            For Each data As clsKAKUDOUP.mclsKAKUDOUP.Data_M In errorData
                datas.Add(New ReportViewModel() With {
                    .GroupType = 1,
                    .GroupTitle = "エラー商品",
                    .Header1 = "商品",
                    .Header2 = "部門",
                    .Header3 = "商品名",
                    .Detail1 = data.mlngJAN.ToString(),
                    .Detail2 = data.mintBUMON.ToString(),
                    .Detail3 = data.mstrJanNM
                    })
            Next
        End If

        ' gintPrintType is set to 1 before the viewer opens, and Using disposes the viewer once
        ' its dialog closes.
        Using viewer As New mFrmRptPrint()
            gintPrintType = 1

            viewer.DataSource = datas

            viewer.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Writes every line as slips inside one transaction; each group that Chunks returns for the
    ''' limit gintMAX仕入伝票行 becomes one slip with its own number.
    ''' </summary>
    Private Function Insert(tenpo As Integer, sdate As Integer, data As List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_M)) As List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_Key)
        Dim dbSuccess As Boolean = True
        Dim denpList As New List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_Key)()

        ' The transaction is begun on the shared connection and handed to gobjKAKUDOUP with
        ' mblnOutmtrnOracle set; commit or rollback happens below, once for all slips.
        gobjCommDB.mtrnMate = gobjCommDB.mcnnMate.BeginTransaction
        gobjKAKUDOUP.mtrnOracle = gobjCommDB.mtrnMate
        gobjKAKUDOUP.mblnOutmtrnOracle = True

        For Each chunk In Chunks(data, gintMAX仕入伝票行)

            '伝票番号
            gobjCommDB.pfcGetKakuDoUpSEQ_999()

            ' A fresh sequence number is fetched for each slip and becomes mintDENP of the key;
            ' group 0 and kind 1 are the same for every slip written here.
            With gobjKAKUDOUP
                .mudtKEY.mintKAISYA = gintIni会社
                .mudtKEY.mintSDATE = sdate
                .mudtKEY.mintGRUP = 0
                .mudtKEY.mintTENPO = tenpo
                .mudtKEY.mintKUBN = 1
                .mudtKEY.mintDENP = gobjCommDB.mintKakuDoUpSEQ_999
            End With

            ' The key is recorded before its insert; if any insert fails, the whole list is
            ' dropped and Nothing is returned.
            denpList.Add(gobjKAKUDOUP.mudtKEY)

            ' Lines are numbered from 1 within each slip, and an empty record is put at index 0,
            ' so real lines occupy 1 to n and mintM_Max = UBound gives n; a group of 3 lines
            ' yields an array of 4 with mintM_Max 3.
            Dim rowData As List(Of clsKAKUDOUP.mclsKAKUDOUP.Data_M) = chunk _
                                    .Select(Function(p, index)
                                                p.mintGYO = index + 1
                                                Return p
                                            End Function).ToList()
            rowData.Insert(0, New clsKAKUDOUP.mclsKAKUDOUP.Data_M())

            gobjKAKUDOUP.mudtM = rowData.ToArray()

            With gobjKAKUDOUP
                .mintTNMTNO = gintIni端末
                .mstrPGMID = gstrPGMID
                .mintM_Max = UBound(gobjKAKUDOUP.mudtM)
            End With

            ' The first failed slip stops the loop, and every slip written before it is rolled
            ' back with it.
            If Not gobjKAKUDOUP.FncKAKUDOUP_Insert_DENP Then
                dbSuccess = False
                Exit For
            End If
        Next

        ' Commit happens only when every slip succeeded; otherwise the rollback returns Nothing,
        ' which Execute reports as a failure.
        If dbSuccess Then
            gobjCommDB.mtrnMate.Commit()
            Return denpList
        Else
            gobjCommDB.mtrnMate.Rollback()
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Copies the query's columns into a product record; columns the query does not select are set
    ''' to zero or empty, SCD equals CD, and the staff is the logged-in one.
    ''' </summary>
    Private Function ConvertTo(tenpo As Integer, r As DataRow) As clsSYOHN.mclsSYOHN.Data
        Dim data As clsSYOHN.mclsSYOHN.Data = New clsSYOHN.mclsSYOHN.Data()

        data.mintKAISYA = gintIni会社
        data.mintTENPO = tenpo
        ' The query wraps every column in nvl, so none of these implicit casts meets a database
        ' null.
        data.mlngCD = r("CD")
        data.mlngSCD = data.mlngCD
        data.mstrNM = r("NM").ToString()
        data.mstrKANA = ""
        data.mstrKIKAKU = ""
        data.mintBUMON = r("BUMON")
        data.mintMAKER = r("MAKER")
        data.mintCLASS = 0
        data.mintREPOT = 0
        data.mstrHINBAN = ""
        data.mstrCOLOR = r("COLOR").ToString()
        data.mstrSSIZE = r("SSIZE").ToString()
        data.mintURITAX = r("URITAX")
        data.mintSIRTAX = r("SIRTAX")
        data.mintITAK = r("ITAK")
        data.mintSETKUB = r("SETKUB")
        data.mintNKUBN1 = 0
        data.mintNKUBN2 = 0
        data.mintPBAISU = 0
        data.mintMIX = 0
        data.mintTANABAN = 0
        data.mlngTANTO = glngIni担当者
        data.mintSYUKYU = 0
        data.mdecDOSUU = 0
        data.mdecYOURYOU = 0
        data.mdecIRISUU = 0
        data.mintTANI = 0
        data.mdecTEIKA = r("TEIKA")
        data.mdecIDKIN = 0
        data.mintSIIRE = r("SIIRE")

        data.mdecUKINS = r("UKINS")
        data.mdecUKIN = r("UKIN")

        data.mdecDKINS = r("DKINS")
        data.mdecDKIN = r("DKIN")

        data.mintCOLONO = r("COLONO")
        data.mintSIZENO = r("SIZENO")
        data.mintKISETU = r("KISETU")
        data.mintGENKA = r("GENKA")
        data.mintPRES = r("PRES")
        data.mdecZKOSU = r("ZKOSU")
        data.mdecSDKIN = r("SDKIN")
        data.mdecSDKINS = r("SDKINS")
        data.mdecBUDUMI_KIN = r("BUDUMI_KIN")

        ' HINBAN was set empty above; the queried value assigned here is what remains.
        data.mstrHINBAN = r("HINBAN").ToString()

        Return data
    End Function

    ''' <summary>
    ''' Turns a product into one slip line: old cost prices stay as the _O fields, the new cost is
    ''' rate percent of SDKIN plus BUDUMI_KIN, sell prices are carried over, and differences and a
    ''' margin percentage are derived.
    ''' </summary>
    Private Function ConvertTo(sdate As Integer, rate As Decimal, udtSYOHN As clsSYOHN.mclsSYOHN.Data, ByRef zeiError As Boolean) As clsKAKUDOUP.mclsKAKUDOUP.Data_M
        Dim zError As Boolean = False

        Dim rtn As New clsKAKUDOUP.mclsKAKUDOUP.Data_M()
        rtn.mlngJAN = udtSYOHN.mlngCD
        rtn.mintBUMON = udtSYOHN.mintBUMON
        rtn.mintSIIRE = udtSYOHN.mintSIIRE
        rtn.mintMAKER = udtSYOHN.mintMAKER
        ' String.Concat with an empty string turns a Nothing text into an empty one.
        rtn.mstrHINBAN = String.Concat("", udtSYOHN.mstrHINBAN)
        '色、サイズマスタから取得 
        rtn.mstrCOLOR = String.Concat("", udtSYOHN.mstrCOLOR)
        rtn.mstrSSIZE = String.Concat("", udtSYOHN.mstrSSIZE)
        ' With colour or size selection 0, the text comes from the その他名称 lookup by number instead
        ' of the product's own text.
        If gintColor_Select = 0 Then rtn.mstrCOLOR = gfncその他名取得(8, udtSYOHN.mintCOLONO)
        If gintSize_Select = 0 Then rtn.mstrSSIZE = gfncその他名取得(6, udtSYOHN.mintSIZENO)

        rtn.mintCOLONO = udtSYOHN.mintCOLONO
        rtn.mintSIZENO = udtSYOHN.mintSIZENO
        rtn.mintKISETU = udtSYOHN.mintKISETU
        ' A new line takes the product's ZKOSU as its quantity while its own quantity is still
        ' zero.
        If rtn.mdecKOSU = 0 Then
            rtn.mdecKOSU = udtSYOHN.mdecZKOSU
        End If

        rtn.mdecDKIN_O = udtSYOHN.mdecDKIN
        rtn.mdecDKINS_O = udtSYOHN.mdecDKINS
        If Not udtSYOHN.mdecSDKIN = 0 Then
            ' Example: SDKIN 1000, rate 60 and BUDUMI_KIN 50 give 1000 × 60 / 100 = 600, rounded
            ' to two places by fncRound with gintRound原価, plus 50, so 650; the tax-inclusive price
            ' then comes from fncGet税込額 using department and slip date.
            rtn.mdecDKIN_N = fncRound(udtSYOHN.mdecSDKIN * rate / 100, 2, gintRound原価) + udtSYOHN.mdecBUDUMI_KIN
            rtn.mdecDKINS_N = fncGet税込額(rtn.mdecDKIN_N, gint端数処理, rtn.mintBUMON, sdate, zError)
        Else
            ' A product with no SDKIN gets a new cost of 0 whatever the rate.
            rtn.mdecDKIN_N = 0
            rtn.mdecDKINS_N = 0
        End If

        ' Sell prices are carried over unchanged, so UKIN_S is 0 unless the rate is 0.
        rtn.mdecUKIN_O = udtSYOHN.mdecUKIN
        rtn.mdecUKIN_N = udtSYOHN.mdecUKIN
        rtn.mdecUKINS_O = udtSYOHN.mdecUKINS
        rtn.mdecUKINS_N = udtSYOHN.mdecUKINS

        '0%の場合
        If rate = 0 Then
            ' Rate 0 keeps the old cost and zeroes the new sell prices, so DKIN_S is 0 and UKIN_S
            ' equals the old sell price.
            rtn.mdecDKIN_N = rtn.mdecDKIN_O
            rtn.mdecDKINS_N = rtn.mdecDKINS_O
            rtn.mdecUKIN_N = 0
            rtn.mdecUKINS_N = 0
        End If

        ' Differences are old minus new: an old DKIN of 1050 and a new one of 650 give DKIN_S 400.
        rtn.mdecDKIN_S = rtn.mdecDKIN_O - rtn.mdecDKIN_N
        rtn.mdecUKIN_S = rtn.mdecUKIN_O - rtn.mdecUKIN_N

        rtn.mdecSUKIN = udtSYOHN.mdecTEIKA

        rtn.mlngTANTOO = glngIni担当者
        rtn.mintITAK = udtSYOHN.mintITAK
        rtn.mintTOKUBAI = udtSYOHN.mintITAK
        rtn.mstrJanNM = udtSYOHN.mstrNM
        rtn.mdecBUDUMI_KIN = udtSYOHN.mdecBUDUMI_KIN

        rtn.mdecSDKIN_O = udtSYOHN.mdecSDKIN
        ' SDKIN_N takes BUDUMI_KIN off again, so in the example 650 − 50 = 600; a negative result
        ' is raised to 0.
        rtn.mdecSDKIN_N = rtn.mdecDKIN_N - udtSYOHN.mdecBUDUMI_KIN
        If rtn.mdecSDKIN_N < 0 Then rtn.mdecSDKIN_N = 0
        rtn.mdecSDKINS_O = udtSYOHN.mdecSDKINS
        ' The tax call for SDKINS_N runs only when the first tax call did not already set zError
        ' and the base is nonzero.
        If Not zError AndAlso Not rtn.mdecSDKIN_N = 0 Then
            rtn.mdecSDKINS_N = fncGet税込額(rtn.mdecSDKIN_N, gint端数処理, rtn.mintBUMON, sdate, zError)
        Else
            rtn.mdecSDKINS_N = 0
        End If

        rtn.mdecWARI = 0
        '原価がゼロなら　％表示は出ない
        If Not rtn.mdecSUKIN = 0 Then
            If bln定価は税抜 Then
                rtn.mdecWARI = (rtn.mdecSUKIN - (rtn.mdecUKIN_N)) / rtn.mdecSUKIN * 100
            Else
                rtn.mdecWARI = (rtn.mdecSUKIN - (rtn.mdecUKINS_N)) / rtn.mdecSUKIN * 100
            End If
        End If
        ' The result is clamped to ±99.99; with rate 0 the new sell price is 0, so a nonzero TEIKA
        ' gives exactly 100, stored as 99.99.
        If rtn.mdecWARI >= 100 Then rtn.mdecWARI = 99.99D
        '割合ーの場合
        If rtn.mdecWARI <= -100 Then rtn.mdecWARI = -99.99D

        rtn.mintKAKUTEI = 1
        ' The maker name is cut by fncTrimByteSize with a limit of 20 before it is stored.
        rtn.mstrHINKUBNNM = fncMAKER_Nm_Get(rtn.mintMAKER)
        rtn.mstrHINKUBNNM = fncTrimByteSize(rtn.mstrHINKUBNNM, 20)
        '
        rtn.mstrKisetuNM = gfncその他名取得(3, rtn.mintKISETU)
        rtn.mstrBumonNM = fncBUMON_Nm_Get(rtn.mintBUMON)
        rtn.mintCheck = 1
        rtn.mstrMEMO = String.Empty
        ' zeiError is set only at the end, from whichever tax call reported a failure.
        zeiError = zError
        Return rtn
    End Function

    ''' <summary>
    ''' Builds a template, not finished SQL: {0} company, {1} store, {2}–{3} department range and
    ''' {4}–{5} season range are filled by String.Format in Execute. Only rows with DELDATE 0 are
    ''' chosen, newest ESDATE first, which is the order in which Execute converts them.
    ''' </summary>
    Private Function MakeSQL_JanList() As String
        Dim strSQL As String = ""

        strSQL = " select "
        ' nvl turns database nulls into 0 or a single space, which the casts in ConvertTo depend
        ' on.
        strSQL = strSQL & "   nvl(A.CD     ,0  ) as CD     "

        strSQL = strSQL & "  ,nvl(A.NM     ,' ') as NM     "
        strSQL = strSQL & "  ,nvl(A.BUMON  ,0  ) as BUMON  "
        strSQL = strSQL & "  ,nvl(A.MAKER  ,0  ) as MAKER  "

        strSQL = strSQL & "  ,nvl(A.COLOR  ,' ') as COLOR  "
        strSQL = strSQL & "  ,nvl(A.SSIZE  ,' ') as SSIZE  "
        strSQL = strSQL & "  ,nvl(A.URITAX ,0  ) as URITAX "
        strSQL = strSQL & "  ,nvl(A.SIRTAX ,0  ) as SIRTAX "
        '
        strSQL = strSQL & "  ,nvl(A.ITAK   ,0  ) as ITAK   "
        strSQL = strSQL & "  ,nvl(A.SETKUB ,0  ) as SETKUB "
        strSQL = strSQL & "  ,nvl(A.SIIRE  ,0  ) as SIIRE  "
        strSQL = strSQL & "  ,nvl(A.DKIN   ,0  ) as DKIN   "
        strSQL = strSQL & "  ,nvl(A.DKINS  ,0  ) as DKINS  "
        strSQL = strSQL & "  ,nvl(A.UKIN   ,0  ) as UKIN   "
        strSQL = strSQL & "  ,nvl(A.UKINS  ,0  ) as UKINS  "
        strSQL = strSQL & "  ,nvl(A.TEIKA  ,0  ) as TEIKA  "
        '
        strSQL = strSQL & "  ,nvl(A.ZKOSU  ,0  ) as ZKOSU  "

        strSQL = strSQL & "  ,nvl(A.COLONO ,0  ) as COLONO "
        strSQL = strSQL & "  ,nvl(A.SIZENO ,0  ) as SIZENO "
        strSQL = strSQL & "  ,nvl(A.KISETU ,0  ) as KISETU "
        strSQL = strSQL & "  ,nvl(A.GENKA  ,0  ) as GENKA  "
        strSQL = strSQL & "  ,nvl(A.PRES   ,0  ) as PRES   "
        strSQL = strSQL & "  ,nvl(A.HINBAN   ,' '  ) as HINBAN   "

        strSQL = strSQL & "  ,nvl(A.SDKIN   ,0  ) as SDKIN   "
        strSQL = strSQL & "  ,nvl(A.SDKINS   ,0  ) as SDKINS   "
        strSQL = strSQL & "  ,nvl(A.BUDUMI_KIN   ,0  ) as BUDUMI_KIN   "

        strSQL = strSQL & " FROM SYOHN A "
        strSQL = strSQL & " WHERE "
        strSQL = strSQL & "       A.KAISYA  = {0}"
        strSQL = strSQL & "   AND A.TENPO = {1}"
        strSQL = strSQL & "   AND A.BUMON BETWEEN {2} AND {3}"
        strSQL = strSQL & "   AND A.KISETU BETWEEN {4} AND {5}"
        strSQL = strSQL & "   AND A.DELDATE = 0 "
        strSQL = strSQL & " ORDER BY A.ESDATE desc"
        Return strSQL

    End Function

    ''' <summary>
    ''' Shows the no-data message only when message 15 can be fetched; under that same condition
    ''' focus goes to the store field when it is enabled, else to the date field, and the progress
    ''' step returns to 0.
    ''' </summary>
    Private Sub SubNo_Data()
        With gobjCommDB
            '
            If .FncGET_MSG(15, 15) Then
                Call MsgBox(.mstrMsg_1)
                If gFrmプリント範囲.txt店舗From.Enabled Then
                    gFrmプリント範囲.txt店舗From.Focus()
                Else
                    gFrmプリント範囲.txt日付From.Focus()
                End If
                gFrmプリント範囲.CntFP.mcntFPintPbar(1) = 0
                gFrmプリント範囲.CntFP.cntsubFP_Disp(6)
            End If
        End With
    End Sub

    '****************************************************************
    '機能      : 画面定義XMLファイルの読込処理
    '返り値    : 
    '機能説明  : 
    '****************************************************************
    Private Sub subXml_画面定義_Read()
        '
        Dim sr As System.IO.StreamReader = Nothing
        '
        With gobjCommDB
            ' With system type 1 the file is first looked for in the system folder, with the
            ' application folder as fallback; any other type uses only the application folder.
            If .gintSYS_TYPE = 1 Then
                mstrXml画面定義_File = .mstrSYSTEM_DIR & mstr画面定義_File
                If Not System.IO.File.Exists(mstrXml画面定義_File) Then
                    mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
                End If
            Else
                mstrXml画面定義_File = gstrAPL_PATH & mstr画面定義_File
            End If
        End With
        '
        ' 画面定義 XMLファイル読込
        '
        If System.IO.File.Exists(mstrXml画面定義_File) Then
            ' ■XMLファイルが存在する場合、ファイル読込処理
            sr = New System.IO.StreamReader(mstrXml画面定義_File, Shift_JIS)
            ' 逆シリアル化し、インスタンスを再生成 
            Try
                ' A file that fails to deserialize, or whose records fail to convert, lands in
                ' Catch: the specification-error message is shown and the form is closed, which
                ' Load detects through IsDisposed.
                mXml画面定義 = CType(serializer.Deserialize(sr), XmlData)
                sr.Close()
                '
                ' 各項目定義へのセット処理
                subXml_to_項目Data()
                '
            Catch ex As Exception
                With gobjCommDB
                    If .FncGET_MSG(90, 90) Then '******** 画面定義XMLファイル 仕様誤り ********
                        Call MsgBox(.mstrMsg_1)
                    End If
                End With
                sr.Close()
                ' Enabled is set True before Close, as in the Shown handler.
                Enabled = True
                Close()
            End Try
        Else

            ' ■XMLファイルが存在しない場合（新規作成）
            subXML_NoFile()

            ' 各項目定義へのセット処理
            subXml_to_項目Data()
            '
        End If
        '
    End Sub

    ''' <summary>
    ''' Fills every record with defaults and writes them to mstrXml画面定義_File, creating the file for
    ''' later runs. Records are comma-separated with a leading Dummy field, and the Xml名称 line names
    ''' the columns that sub各項目定義変換処理 reads.
    ''' </summary>
    Private Sub subXML_NoFile()

        ' Column order: 1 Name, 2 Flag, 3 Key, 4–5 position, 6 index, 7 tab stop, 8 home, 9 order,
        ' 10 note flag, 11 note text, 12 ToTxtFlag, 13–14 initial range, 15 max bytes, 16 copy
        ' flag, 17–18 memos.
        mXml画面定義.Xml名称 = "Dummy,Name           ,Flag,Key,PosX,PosY,Inde,Tabs,Home,Order,Note,NoteContents          ,ToTxtFlag,InitFrom,     InitTo       ,NnsMaxByte,CopyFlag,Memo1                                                      ,Meno2             ,"
        mXml画面定義.Xmlタイトル = "Dummy,           ,0001,000,0000,0000,0000,0000,0999,00000,0000,                      ,000000000,0000000000000,0000000000000,0000000000,00000000,格下伝票作成                                               ,                  ,"
        ' Besides the title, Flag 1 is set only on the fields Execute reads: store, date,
        ' department, season and the rate in Xmlレジ; all others keep flag 0.
        mXml画面定義.Xml店舗 = "Dummy,店舗コード*:   ,0001,003,0220,0110,0001,0001,0003,00000,0000,店舗                  ,000000000,0000000000000,0000000099999,0000000005,00000001,店舗を設定してください。　０－９９９９９                   ,                  ,"
        mXml画面定義.Xml年月 = "Dummy,基準年月*:     ,0000,000,0220,0160,0000,0000,0900,00000,0002,年月                  ,000000001,0000000000000,0000000999999,0000000008,00000000,年月を設定してください。                                   ,                  ,"
        mXml画面定義.Xml日付 = "Dummy,処理日*:       ,0001,001,0220,0160,0002,0001,0900,00000,0002,日付                  ,000000000,0000000000000,0000088888888,0000000010,00000000,処理日を設定してください。                                   ,                  ,"
        mXml画面定義.Xml大分類 = "Dummy,大分類*:     ,0000,004,0220,0215,0000,0000,0007,00000,0000,大分類                ,000000001,0000000000000,0000000009999,0000000004,00000001,大分類を設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml分類 = "Dummy,分類*:         ,0000,005,0220,0200,0000,0000,0006,00000,0000,分類                  ,000000001,0000000000000,0000000009999,0000000004,00000001,分類を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml部門 = "Dummy,部門*:         ,0001,006,0220,0210,0003,0001,0005,00000,0000,部門                  ,000000001,0000000000000,0000000009999,0000000004,00000001,部門を設定してください。　０－９９９９                     ,                  ,"
        mXml画面定義.Xml仕入先 = "Dummy,仕入先*:     ,0000,007,0220,0210,0000,0000,0008,00000,0000,仕入先                ,000000001,0000000000000,0000000999999,0000000006,00000001,仕入先を設定してください。　０－９９９９９９               ,                  ,"
        mXml画面定義.Xmlメーカー = "Dummy,ブランド*: ,0000,008,0220,0350,0000,0000,0009,00000,0000,メーカー              ,000000001,0000000000000,0000999999999,0000000009,00000001,メーカーを設定してください。　０－９９９９９９９９９       ,                  ,"
        mXml画面定義.Xml商品 = "Dummy,商品*:         ,0000,010,0220,0415,0000,0000,0101,00000,0000,商品　　              ,000000001,0000000000000,9999999999999,0000000013,00000001,商品を設定してください。　０－９９９９９９９９９           ,                  ,"
        mXml画面定義.Xml得意先 = "Dummy,顧客*:       ,0000,012,0220,0210,0000,0000,0022,00000,0000,得意先　              ,000000001,0000000000001,9999999999999,0000000005,00000001,得意先を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xml担当者 = "Dummy,担当者*:   　,0000,011,0220,0310,0000,0000,0014,00000,0000,担当者　　            ,000000001,0000000000000,9999999999999,0000000013,00000001,担当者を設定してください。　０－９９９９９９９９９         ,                  ,"
        mXml画面定義.Xmlクラス = "Dummy,クラス*:   　,0000,009,0220,0498,0000,0000,0023,00000,0000,クラス　　            ,000000001,0000000000000,0000000009999,0000000004,00000001,クラスを設定してください。　０－９９９９                   ,                  ,"
        mXml画面定義.Xml委託 = "Dummy,取引区分 :     ,0000,019,0220,0260,0000,0000,0999,00000,0001,取引区分              ,000000001,0000000000001,0000000000012,0000000002,00000000,取引区分を設定してください　０－９９。　             　　　,                  ,"
        mXml画面定義.Xmlレポート = "Dummy,伝票番号 : ,0000,015,0220,0360,0000,0000,0999,00000,0000,伝票番号              ,000000001,000000000000 ,0000009999999,0000000008,00000000,対象伝票番号を設定してください。　０－９９９９９９９９  　　       ,                  ,"
        ' The rate record's InitFrom of 50 is what Disp_New_Go puts into the rate field as 50.00.
        mXml画面定義.Xmlレジ = "Dummy,掛率 :         ,0001,020,0220,0310,0005,0001,0000,00000,0002,掛率                  ,000000000,0000000000050,0000000000001,0000000006,00000000,掛率を設定してください。                              　　 ,                  ,"
        ' 品番 keeps text initial values, blank and a row of z here, which is why its columns 13–14
        ' are read as strings.
        mXml画面定義.Xml品番 = "Dummy,品番*: 　　　　,0000,021,0220,0436,0000,0000,0030,00000,0000,品番番号　            ,000000001,           ,zzzzzzzzzzzzzzz,0000000015,00000001,品番を設定してください。　　　　　　　　　　　　     　　  ,                  ,"
        mXml画面定義.Xmlカラー = "Dummy,会社*:   　　,0000,021,0220,0220,0000,0000,1391,00000,0000,会社　　　            ,000000001,0000000000000,0000000009999,0000000003,00000001,会社番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xmlサイズ = "Dummy,船名*:   　　,0000,021,0220,0270,0000,0000,1392,00000,0000,船名　                ,000000001,0000000000000,0000000009999,0000000003,00000001,船名番号を設定してください。　　　　　　　　　　　　     ,                  ,"
        mXml画面定義.Xml季節 = "Dummy,季節*:     　　,0001,021,0220,0260,0004,0001,1393,00000,0000,季節　　              ,000000001,0000000000000,0000000009999,0000000004,00000001,季節番号を設定してください。　　　　　　　　　　　　   ,                  ,"
        mXml画面定義.Xml年月日 = "Dummy,  伝票日付*: ,0000,001,0220,0410,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000010,00000000,伝票日付を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日２ = "Dummy,売上期間*: ,0000,001,0220,0265,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,売上対象期間を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日３ = "Dummy,年月日３*: ,0000,001,0220,0486,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        mXml画面定義.Xml年月日４ = "Dummy,年月日４*: ,0000,001,0220,0536,0000,0000,0900,00000,0002,年月日                ,000000001,0000000000000,0000099999999,0000000008,00000000,年月日を設定してください。                                 ,                  ,"
        ' Check and radio records use another layout: 1 flag, 2 group caption, 3–6 position and
        ' size, then eight boxes of flag, X, Y and caption from index 7 to 38.
        mXml画面定義.Xmlチェック1 = "Dummy,0,区分選択  　,220,500,590,062,1,100,024,取置中　,1,250,024,引渡済み,1,400,024,取消済み,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6            ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlチェック2 = "Dummy,0,０を印字する,220,500,590,062,1,152,024,数量０を印字する,0,388,024,店舗合計,0,588,024,box3    ,0,788,024,box4    ,0,588,024,box5    ,0,588,024,box6    ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ1 = "　Dummy,0,印刷種別　　,220,510,590,062,1,152,024,仕入モニター  ,1,388,024,納品書  ,1,040,080,仕入数  ,0,040,105,仕入額  ,0,040,130,在庫数　,0,040,155,在庫額　        ,0,040,180,粗利益率,0,040,205,粗利益額,"
        mXml画面定義.Xmlラジオ2 = "　Dummy,0,期間指定    ,010,100,200,300,1,040,040,日 次   ,1,040,080,週      ,1,040,120,月　次  ,1,040,160,４半期  ,1,040,200,年　次  ,1,040,240,期間指定        ,0,588,014,box7,0,588,014,box8,"
        mXml画面定義.Xmlラジオ3 = "　Dummy,0,横軸項目    ,820,360,180,250,1,040,030,売上数  ,1,040,055,売上額  ,1,040,080,仕入数  ,1,040,105,仕入額  ,1,040,130,在庫数　,1,040,155,在庫額　        ,1,040,180,粗利益率,1,040,205,粗利益額,"
        '
        mXml画面定義.Xml帳票ヘッダーA = "帳表  ,処理日付,伝票日付,登録時間,区分1,区分2,伝票番号,仕入先,仕入先名称,行,担当,商品コード,商品名称,品番,ｶﾗｰ,ｻｲｽﾞ,季節,ｱｲﾃﾑ,ｱｲﾃﾑ名称,数量,原単価,原価金額,売単価,売価金額,税,帳合先,帳合先名称,粗利率,運送費:,合計値引:,伝票合計:,ブランド,,,,"
        mXml画面定義.Xml帳票ヘッダーB = "ＣＳＶ,処理日付,伝票日付,登録時間,区分1,区分2,伝票番号,仕入先,仕入先名称,エラー,行,担当,メーカー,商品コード,商品名称,品番,ｶﾗｰ,ｻｲｽﾞ,季節,ｱｲﾃﾑ,ｱｲﾃﾑ名称,数量,原単価,原価金額,売単価,売価金額,粗利率,税,連番,帳合先,帳合先名称,ブランド,,,,"""
        mXml画面定義.Xml帳票ヘッダーC = "Dummy,合計数量,合計金額,入金１,金額１,入金２,金額２,入金３,金額３,入金４,金額４,入金５,金額５,,,,,,,,,,,,,,,,,,,,"
        mXml画面定義.Xml帳票ヘッダーD = "Dummy,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        '
        mXml画面定義.Xmlプリンター = ""
        '
        Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(mstrXml画面定義_File, False, Shift_JIS)
        ' シリアル化し、XML ファイルに書き込む 
        serializer.Serialize(sw, mXml画面定義)
        ' The values in mXml画面定義 are used straight from memory afterwards; the written file serves
        ' later runs.
        sw.Close()

    End Sub

    ''' <summary>
    ''' Splits each record on commas and stores it in the global slot given by its WGK_ or RPT_
    ''' constant; checkbox, radio and report header records use their own converters. The command
    ''' line is parsed last, so gudtCommandData is filled whether or not the file existed.
    ''' </summary>
    Private Sub subXml_to_項目Data()
        '
        Dim strXmlData() As String
        '
        ' タイトル
        gudt項目Data(WGK_TITLE).mintHome = 14
        strXmlData = Split(mXml画面定義.Xmlタイトル, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_TITLE)
        ' 店舗
        strXmlData = Split(mXml画面定義.Xml店舗, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_TENPO)
        ' 年月
        strXmlData = Split(mXml画面定義.Xml年月, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_NENGETU)
        ' 日付
        strXmlData = Split(mXml画面定義.Xml日付, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_NITIJI)
        ' 大分類
        strXmlData = Split(mXml画面定義.Xml大分類, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_DAIBUN)
        ' 分類
        strXmlData = Split(mXml画面定義.Xml分類, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_BUNRUI)
        ' 部門
        strXmlData = Split(mXml画面定義.Xml部門, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_BUMON)
        ' 仕入先
        strXmlData = Split(mXml画面定義.Xml仕入先, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_SIIRE)
        ' メーカー
        strXmlData = Split(mXml画面定義.Xmlメーカー, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_MEKER)
        ' 品種
        strXmlData = Split(mXml画面定義.Xml商品, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_SYOHIN)
        ' 相手先
        strXmlData = Split(mXml画面定義.Xml得意先, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_KOKYAKU)
        ' 店員
        strXmlData = Split(mXml画面定義.Xml担当者, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_TANTOU)
        ' クラス
        strXmlData = Split(mXml画面定義.Xmlクラス, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_CLASS)
        ' 委託
        strXmlData = Split(mXml画面定義.Xml委託, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_ITAKU)
        ' レポート番号
        strXmlData = Split(mXml画面定義.Xmlレポート, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_REPORT)
        ' レジ  確定区分
        strXmlData = Split(mXml画面定義.Xmlレジ, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_REJI)
        ' 品番
        strXmlData = Split(mXml画面定義.Xml品番, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_HINBAN)
        'カラー
        strXmlData = Split(mXml画面定義.Xmlカラー, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_COLOR)
        'サイズ
        strXmlData = Split(mXml画面定義.Xmlサイズ, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_SSIZE)
        '季節
        strXmlData = Split(mXml画面定義.Xml季節, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_KISETU)
        '
        '' 年月日From
        strXmlData = Split(mXml画面定義.Xml年月日, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_NENGETU_D)
        '
        ' 年月日２
        strXmlData = Split(mXml画面定義.Xml年月日２, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_NENGETU_D2)
        '
        ' 年月日３
        strXmlData = Split(mXml画面定義.Xml年月日３, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_NENGETU_D3)
        '
        ' 年月日４
        strXmlData = Split(mXml画面定義.Xml年月日４, ",")
        Call sub各項目定義変換処理(strXmlData, WGK_NENGETU_D4)
        '
        ' チェックボックス ここから *******************************************************
        'チェックボックス１を処理
        strXmlData = Split(mXml画面定義.Xmlチェック1, ",")
        Call subチェックボックス定義変換処理(strXmlData, WGK_CHK_SORT)  '1:チェックボックスグループNo.
        'チェックボックス２を処理
        strXmlData = Split(mXml画面定義.Xmlチェック2, ",")
        Call subチェックボックス定義変換処理(strXmlData, WGK_CHK_SORT2)  '2:チェックボックスグループNo.

        ' ************************************** ここまで
        ' ラジオボックス ここから *******************************************************
        'ラジオボックス１を処理
        strXmlData = Split(mXml画面定義.Xmlラジオ1, ",")
        Call subラジオボックス定義変換処理(strXmlData, WGK_RBN1)  '1:ラジオボックスグループNo.
        'ラジオボックス２を処理
        strXmlData = Split(mXml画面定義.Xmlラジオ2, ",")
        Call subラジオボックス定義変換処理(strXmlData, WGK_RBN2)  '2:ラジオボックスグループNo.
        'ラジオボックス３を処理
        strXmlData = Split(mXml画面定義.Xmlラジオ3, ",")
        Call subラジオボックス定義変換処理(strXmlData, WGK_RBN3)  '3:ラジオボックスグループNo.
        ' ************************************** ここまで
        '
        '帳票ヘッダータイトル　小項目
        strXmlData = Split(mXml画面定義.Xml帳票ヘッダーA, ",")
        Call sub帳票ヘッダー項目定義変換処理(strXmlData, RPT_HEADER1)
        strXmlData = Split(mXml画面定義.Xml帳票ヘッダーB, ",")
        Call sub帳票ヘッダー項目定義変換処理(strXmlData, RPT_HEADER2)
        strXmlData = Split(mXml画面定義.Xml帳票ヘッダーC, ",")
        Call sub帳票ヘッダー項目定義変換処理(strXmlData, RPT_HEADER3)
        strXmlData = Split(mXml画面定義.Xml帳票ヘッダーD, ",")
        Call sub帳票ヘッダー項目定義変換処理(strXmlData, RPT_HEADER4)
        '' プリンター
        gstrPrinterNm = mXml画面定義.Xmlプリンター
        ' ＣＯＭＭＡＮＤ
        strXmlData = Split(mstrCommand, ",")
        ' An empty command line splits into one empty string, so only gudtCommandData(1) is set,
        ' to empty.
        Call subＣｏｍｍａｎｄ項目定義変換処理(strXmlData)
        '
    End Sub

    '****************************************************************
    '機能      : チェックボックス定義変換処理
    '返り値    : 
    '機能説明  : 
    '****************************************************************
    Private Sub subチェックボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Reads fixed positions 1 to 38; a shorter record or a non-numeric value throws, and when
        ' the record came from a read file the Catch in subXml_画面定義_Read handles it.
        With gudtチェックボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))
            '
            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = Trim(strData(10))
            '
            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = Trim(strData(14))
            '
            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = Trim(strData(18))
            '
            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = Trim(strData(22))
            '
            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = Trim(strData(26))
            '
            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = Trim(strData(30))
            '
            .mblnchkNm7Flag = CBool(strData(31))
            .mintchkNm7_X = CInt(strData(32))
            .mintchkNm7_Y = CInt(strData(33))
            .mstrchkNm7 = Trim(strData(34))
            '
            .mblnchkNm8Flag = CBool(strData(35))
            .mintchkNm8_X = CInt(strData(36))
            .mintchkNm8_Y = CInt(strData(37))
            .mstrchkNm8 = Trim(strData(38))
        End With
    End Sub
    
''' <summary>
''' Same layout and positions as the checkbox converter, writing into gudtラジオボックス項目Data.
''' </summary>
Private Sub subラジオボックス定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudtラジオボックス項目Data(intI)
            .mintFlag = CInt(strData(1))
            .mstrGbxNm = strData(2)
            .mintLocationX = CInt(strData(3))
            .mintLocationY = CInt(strData(4))
            .mintSizeWidth = CInt(strData(5))
            .mintSizeHeight = CInt(strData(6))
            '
            .mblnchkNm1Flag = CBool(strData(7))
            .mintchkNm1_X = CInt(strData(8))
            .mintchkNm1_Y = CInt(strData(9))
            .mstrchkNm1 = Trim(strData(10))
            '
            .mblnchkNm2Flag = CBool(strData(11))
            .mintchkNm2_X = CInt(strData(12))
            .mintchkNm2_Y = CInt(strData(13))
            .mstrchkNm2 = Trim(strData(14))
            '
            .mblnchkNm3Flag = CBool(strData(15))
            .mintchkNm3_X = CInt(strData(16))
            .mintchkNm3_Y = CInt(strData(17))
            .mstrchkNm3 = Trim(strData(18))
            '
            .mblnchkNm4Flag = CBool(strData(19))
            .mintchkNm4_X = CInt(strData(20))
            .mintchkNm4_Y = CInt(strData(21))
            .mstrchkNm4 = Trim(strData(22))
            '
            .mblnchkNm5Flag = CBool(strData(23))
            .mintchkNm5_X = CInt(strData(24))
            .mintchkNm5_Y = CInt(strData(25))
            .mstrchkNm5 = Trim(strData(26))
            '
            .mblnchkNm6Flag = CBool(strData(27))
            .mintchkNm6_X = CInt(strData(28))
            .mintchkNm6_Y = CInt(strData(29))
            .mstrchkNm6 = Trim(strData(30))
            '
            .mblnchkNm7Flag = CBool(strData(31))
            .mintchkNm7_X = CInt(strData(32))
            .mintchkNm7_Y = CInt(strData(33))
            .mstrchkNm7 = Trim(strData(34))
            '
            .mblnchkNm8Flag = CBool(strData(35))
            .mintchkNm8_X = CInt(strData(36))
            .mintchkNm8_Y = CInt(strData(37))
            .mstrchkNm8 = Trim(strData(38))
        End With
    End Sub
    
    ''' <summary>
    ''' Converts one item record into gudt項目Data(intI) in the column order of the Xml名称 line; index
    ''' 0, the Dummy field, is skipped.
    ''' </summary>
    Private Sub sub各項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        With gudt項目Data(intI)
            .mstrName = strData(1)
            .mintFlag = CInt(strData(2))
            .mintKey = CInt(strData(3))
            .mintPosX = CInt(strData(4))
            .mintPosY = CInt(strData(5))
            .mintIndex = CInt(strData(6))
            .mintTabStop = CInt(strData(7))
            .mintHome = CInt(strData(8))
            .mintOrder = CInt(strData(9))
            .mintNoteFlag = CInt(strData(10))
            .mstrNoteContents = strData(11)
            ' ToTxtFlag is taken only for input items; every other item gets 0 whatever the record
            ' holds.
            If .mintFlag = 1 Then   ' 入力可の場合
                '
                .mintToTxtFlag = CInt(strData(12))
            Else
                .mintToTxtFlag = 0
            End If
            ' 品番 keeps its range as trimmed text; every other item parses it with CLng, so a blank
            ' range there throws.
            If intI = WGK_HINBAN Then
                .mstrInitFrom = Trim(strData(13))
                .mstrInitTo = Trim(strData(14))
            Else
                .mlngInitFrom = CLng(strData(13))
                .mlngInitTo = CLng(strData(14))
            End If
            .mintNnsMaxByte = CInt(strData(15))
            .mintCopyFlag = CInt(strData(16))
            '
            .mstrMemo1 = strData(17)
            .mstrMemo2 = strData(18)
        End With
    End Sub
    
    ''' <summary>
    ''' Copies up to five comma-separated arguments into gudtCommandData(1) to (5), ignoring any
    ''' beyond the fifth; '2,A' sets slot 1 to '2' and slot 2 to 'A'.
    ''' </summary>
    Private Sub subＣｏｍｍａｎｄ項目定義変換処理(ByVal strData() As String)
        Dim i As Integer
        '
        Const CONST_コマンド開始番号 As Integer = 0
        '
        For i = CONST_コマンド開始番号 To strData.GetUpperBound(0)
            Select Case i
                Case 0
                    '
                    gudtCommandData(1).mstrCommand = strData(0)
                Case 1
                    '
                    gudtCommandData(2).mstrCommand = strData(1)
                Case 2
                    '
                    gudtCommandData(3).mstrCommand = strData(2)
                Case 3
                    '
                    gudtCommandData(4).mstrCommand = strData(3)
                Case 4
                    '
                    gudtCommandData(5).mstrCommand = strData(4)
            End Select
        Next i
    End Sub

    '****************************************************************
    '機能      : 帳票ヘッダー項目定義変換処理
    '返り値    : 
    '機能説明  : 
    '****************************************************************
    Private Sub sub帳票ヘッダー項目定義変換処理(ByVal strData() As String, ByVal intI As Integer)
        ' Header names 1 to 32 come from positions 1 to 32; position 0 holds the record's label,
        ' such as 帳表 or ＣＳＶ.
        With gudt帳票ヘッダー項目Data(intI)
            .mstrHeaderNm1 = strData(1)
            .mstrHeaderNm2 = strData(2)
            .mstrHeaderNm3 = strData(3)
            .mstrHeaderNm4 = strData(4)
            .mstrHeaderNm5 = strData(5)
            .mstrHeaderNm6 = strData(6)
            .mstrHeaderNm7 = strData(7)
            .mstrHeaderNm8 = strData(8)
            .mstrHeaderNm9 = strData(9)
            .mstrHeaderNm10 = strData(10)
            .mstrHeaderNm11 = strData(11)
            .mstrHeaderNm12 = strData(12)
            .mstrHeaderNm13 = strData(13)
            .mstrHeaderNm14 = strData(14)
            .mstrHeaderNm15 = strData(15)
            .mstrHeaderNm16 = strData(16)
            .mstrHeaderNm17 = strData(17)
            .mstrHeaderNm18 = strData(18)
            .mstrHeaderNm19 = strData(19)
            .mstrHeaderNm20 = strData(20)
            .mstrHeaderNm21 = strData(21)
            .mstrHeaderNm22 = strData(22)
            .mstrHeaderNm23 = strData(23)
            .mstrHeaderNm24 = strData(24)
            .mstrHeaderNm25 = strData(25)
            .mstrHeaderNm26 = strData(26)
            .mstrHeaderNm27 = strData(27)
            .mstrHeaderNm28 = strData(28)
            .mstrHeaderNm29 = strData(29)
            .mstrHeaderNm30 = strData(30)
            .mstrHeaderNm31 = strData(31)
            .mstrHeaderNm32 = strData(32)
        End With
    End Sub

    Public Sub gFrmプリント範囲_TxtIn(ByVal e As Integer)

        Select Case e
            Case WGK_NENGETU_D

            Case WGK_NENGETU_D2

            Case WGK_NENGETU_D3

            Case WGK_NENGETU_D4
        End Select

    End Sub

    ''' <summary>
    ''' Runs when the dialog is shown: hides the レジ combo boxes and turns the レジ text box into the
    ''' rate field with two decimals, a range of 0 to 100 and its own error message.
    ''' </summary>
    Public Sub gFrmプリント範囲_ShownGo()
        With gFrmプリント範囲
            .cboレジFrom.Visible = False
            .cboレジTo.Visible = False

            .txtレジFrom.NnsDecimal = 2
            .txtレジFrom.NnsFormat = "#0.00"
            .txtレジFrom.NnsMinValue = 0
            .txtレジFrom.NnsMaxValue = 100

            .txtレジFrom.NnsMsg = "入力の値が正しくありません"


            .CntHP.mcntHP_NAME(0) = gHeaderTitle
            .CntHP.mcntHP_Disp()

            .txt店舗From.Focus()

        End With
    End Sub
    ''' <summary>
    ''' Puts the definition's initial rate into the field, so 50 becomes 50.00, then sets the first
    ''' focus: with gintIni処理店舗 99999 the store field when it is an input item, else the
    ''' year-month-day field; otherwise the date field.
    ''' </summary>
    Public Sub gFrmプリント範囲_Disp_New_Go()

        With gFrmプリント範囲
            '
            .txtレジFrom.Text = gudt項目Data(WGK_REJI).mlngInitFrom.ToString("#0.00")

            If gintIni処理店舗 = 99999 Then
                If .gudt項目Data(WGK_TENPO).mintFlag = 1 Then
                    .txt店舗From.Focus()
                Else
                    .txt年月日From.Focus()
                End If
            Else
                .txt日付From.Focus()
            End If
        End With
    End Sub
    Public Sub gFrmプリント範囲_TxtChg(ByVal e As Integer)

        With gFrmプリント範囲
            Select Case e

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Returns at once when the dialog is gone; the cancel flag is cleared on every call, so it
    ''' covers only one lost-focus event.
    ''' </summary>
    Public Sub gFrmプリント範囲_Lost(ByVal e As Integer)

        If gFrmプリント範囲 Is Nothing Then Exit Sub
        With gFrmプリント範囲
            If Not .mblnChk_Cancel Then
                Select Case e


                End Select
            End If
            .mblnChk_Cancel = False
        End With

    End Sub

    Public Sub gFrmプリント範囲_Rbn1Chg(ByVal e As Integer)
        '
        Select Case e
            Case 1  '仕入モニター

            Case 2  '納品書

            Case 3  '仕入数

            Case 4  '仕入額

            Case 5  '在庫数

        End Select
        '
    End Sub

    Public Sub gFrmプリント範囲_Rbn2Chg(ByVal e As Integer)
        '
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select
        '
    End Sub

    Public Sub gFrmプリント範囲_Rbn3Chg(ByVal e As Integer)
        '
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select
        '
    End Sub

    Public Sub gFrmプリント範囲_Chk1Chg(ByVal e As Integer)
        '
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select
    End Sub

    Public Sub gFrmプリント範囲_Chk2Chg(ByVal e As Integer)
        '
        Select Case e
            Case 1

            Case 2

            Case 3

            Case 4

            Case 5

        End Select
    End Sub

    ''' <summary>
    ''' The same index twice in a row returns early, so focus that stays on one item is handled
    ''' once, until another item gets focus.
    ''' </summary>
    Public Sub gFrmプリント範囲_Got(ByVal e As Integer)
        '
        If mintBakGot_e = e Then Return
        mintBakGot_e = e
        '
        With gFrmプリント範囲
            Select Case e
                Case WGK_BUMONFREE
                Case WGK_MAKERFREE
                Case WGK_KISETUFREE
            End Select
        End With
    End Sub


    ''' <summary>
    ''' Clears the progress bar and message first, then acts on the key: Shift+F5 opens the settings
    ''' form and redraws the function bar, F1 closes both forms, and F12 runs Execute once
    ''' fnc実行条件チェック passes.
    ''' </summary>
    Private Sub gFrmプリント範囲_Out(ByVal e As Integer)
        With gFrmプリント範囲
            .CntFP.mcntFPintPbar(0) = 20        '終了処理を行っているので１００％
            .CntFP.mcntFPintPbar(1) = 0
            .CntFP.cntsubFP_Disp(6)

            .CntFP.mcntFPstrMsg = ""
            .CntFP.cntsubFP_Disp(5)

            Select Case e
                Case FGK_SHT_F5                                 '設定ボタン
                    Dim Ｆ As New FrmH0318MH_設定
                    Ｆ.ShowDialog()
                    Ｆ = Nothing
                    .CntFP.cntsubFP_Disp(1)
                Case FGK_END                                    '終了

                    ' The dialog's staff number is copied back before closing, so FormClosed
                    ' writes the current one to the settings.
                    glngIni担当者 = .glngIni担当者

                    Call .Close()
                    Call Me.Close()
                Case FGK_PRINT                                  '実行
                    '
                    If fnc実行条件チェック() = True Then
                        '
                        Call Execute()

                        ' The bar message is cleared after Execute, whatever its outcome.
                        .CntFP.mcntFPstrMsg = ""
                        .CntFP.cntsubFP_Disp(5)
                        .CntFP.Refresh()
                    End If
            End Select
        End With
        e = 0               ' to remove warning
    End Sub

    ''' <summary>
    ''' Blocks execution while the dialog reports an input error through mblnERR_On, putting message
    ''' 17 in the bar when it can be fetched.
    ''' </summary>
    Private Function fnc実行条件チェック() As Boolean
        Dim fncRtn As Boolean

        fncRtn = True

        With gFrmプリント範囲
            '
            '
            If .mblnERR_On = True Then
                With gobjCommDB
                    If .FncGET_MSG(17, 17) Then    'エラーがある為、印字できません
                        gFrmプリント範囲.CntFP.mcntFPstrMsg = .mstrMsg_1
                    End If
                End With
                .CntFP.cntsubFP_Disp(5)
                fncRtn = False
            End If
        End With

        Return fncRtn
    End Function

End Class
