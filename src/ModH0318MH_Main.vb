' Shared state and helpers for the whole program: declares settings fields, action codes and
' colors, shared DataTables and master-data objects, range index constants, and name, rounding,
' tax and string helpers. Code-to-name lookups go through DataTables found by primary key or
' through the shared master objects, so subGetSnameNM must run before gfncその他名取得 can find
' anything. fncGet税込額 resolves a tax rate from the department and tax masters, remembers it per
' department and date, and hands the arithmetic to cls共通.mclsTAX. Several helpers overwrite
' properties of the shared gobj objects, so those objects hold only the last caller's values.
' Option Compare Text makes string comparisons here text-based rather than binary.
Option Compare Text

Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports Microsoft.VisualBasic.FileIO


Partial Module ModH0318MH_Main

    Public gstrVER As String = "" 'Ver5.00 追加(ヘッダー部表示用) 2012/09/15
    Public gstrPGMID As String = "H0318MH"
    ''' <summary>
    ''' These fields have no initializers, so until assigned they hold 0, Nothing or False;
    ''' fncTANTO_Nm_Get, subGetSnameNM and fncGet税込額 all read gintIni会社 as the company key.
    ''' </summary>
    Public gintIni会社 As Integer
    Public gintIni店舗 As Integer
    Public gstrIni名称 As String
    Public gintIni端末 As Integer
    Public gstrIni端末名称 As String
    Public glngIni担当者 As Long
    Public gintIni複数起動 As Integer
    Public gstrIniオラクル As String

    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String


    Public gstrIniLOG As String
    Public gintIni端末Level As Integer
    Public gintIni担当Level As Integer
    Public gintIniメンテMode As Integer
    Public gblnIni実行chk As Boolean
    Public gintIniSuperPassWord As Integer
    Public gintIniPrintNo As Integer
    Public gintIni検索 As Integer
    Public gintIni処理店舗 As Integer
    Public gstrIniプリンター As String
    Public gintIni週開始曜日 As Integer
    Public gintIni下代表示 As Integer
    Public gintIniTotalPage As Integer
    Public gintIniCYOUAI As Integer
    Public gintSyohnTenpoLock As Integer
    Public gintColor_Select As Integer
    Public gintSize_Select As Integer
    Public gint端数処理 As Integer
    Public gstrAPL_PATH As String
    Public gintSTART_Date As Integer
    Public gintSTART_Time As Integer
    Public gint期首 As Integer
    Public gint締日 As Integer
    Public gstrSysADDR As String
    Public gstrSysNM As String
    Public gstrSysTel As String
    Public gintPrintType As Integer

    '2014.08.05 add -------------------------------->>>>>>>>>>>>
    Public gblnItemTenpo As Boolean
    Public gblnAllTenpo As Boolean

    Public gintLockDate As Integer
    Public gintLockDateEnd As Integer
    '2014.08.05 add --------------------------------<<<<<<<<<<<<<<

    '2015.10.07 add -------------------------------->>>>>>>>>>>>
    Public Structure UriData
        ''' <summary>
        ''' UriData is a value type, so assigning gItemData to another variable copies every field
        ''' rather than sharing them.
        ''' </summary>
        Public intSDATE As Integer
        Public intTENPO As Integer
        Public intKUBN As Integer
        Public intREGNO As Integer
        Public intDENP As Integer
        Public lngKYAKU As Long
        Public intSub As Integer
        Public intGyo As Integer
        Public intDKubn As Integer
        Public intDATA1 As Integer
        Public intDATA2 As Integer
        Public intDATA3 As Integer
        Public lngTANTO As Long
        Public intDDATE As Integer
        Public intCount As Integer
    End Structure

    Public gItemData As UriData
    '2015.10.07 add --------------------------------<<<<<<<<<<<<<<

    Public gstrTENPO As String
    Public gstrKISETU As String
    Public GstrSSDate As String
    Public gHeaderTitle As String
    Public gintRbnFlag As Integer

    Public gstrPrinterNm As String
    'Printer Information to external process

    Public gHandle As IntPtr

    '20140514 add start
    Public gintRbn1_Type As Integer
    Public gintRbn2_Type As Integer
    Public gintRbn3_Type As Integer
    '20140514 add end

    '20150922 add start
    Public gintRbnFlag1 As Integer
    Public gintRbnFlag2 As Integer
    Public gintRbnFlag3 As Integer
    Public gintRbnFlag4 As Integer
    Public gintRbnFlag5 As Integer
    Public gintRbnFlag6 As Integer
    Public gintRbnFlag7 As Integer
    Public gintRbnFlag8 As Integer
    Public gblnChk1_1 As Boolean
    Public gblnChk1_2 As Boolean
    Public gblnChk1_3 As Boolean
    Public gblnChk1_4 As Boolean
    Public gblnChk1_5 As Boolean
    Public gblnChk1_6 As Boolean
    Public gblnChk1_7 As Boolean
    Public gblnChk1_8 As Boolean
    Public gintZaiko_Min As Integer
    Public gintZaiko_Max As Integer
    Public mblnFromTo As Boolean        '印字順　From To 切替え
    '20150922 add end

    '20151014 add start
    '定価は税抜き
    Public bln定価は税抜 As Boolean = False
    '20151014 add end

    'ADD 2008/11/28 --<<
    Public Const C_F終了 As Integer = 1
    ''' <summary>
    ''' Action codes are plain integers with gaps (1, 3, 5–8, 12, 13, 17), so they can only be
    ''' matched one by one, not checked as a range.
    ''' </summary>
    Public Const C_F中止 As Integer = 3
    Public Const C_F印刷 As Integer = 5
    Public Const C_F即印刷 As Integer = 6
    Public Const C_FＰＤＦ As Integer = 7
    Public Const C_FＣＳＶ As Integer = 8
    Public Const C_F実行 As Integer = 12
    Public Const C_F担当 As Integer = 13
    Public Const C_F設定 As Integer = 17

    ''' <summary>
    ''' Each strong color here is paired with a pale color below of the same kind (表示, 即印字, ＰＤＦ,
    ''' ＣＳＶ); for example, 40,255,40 pairs with 190,255,190.
    ''' </summary>
    Public gcolF表示 As Color = System.Drawing.Color.FromArgb(40, 255, 40)
    Public gcolF即印字 As Color = System.Drawing.Color.FromArgb(255, 130, 0)
    Public gcolFＰＤＦ As Color = System.Drawing.Color.FromArgb(255, 0, 130)
    Public gcolFＣＳＶ As Color = System.Drawing.Color.FromArgb(0, 130, 255)

    Public gcolB表示 As Color = System.Drawing.Color.FromArgb(190, 255, 190)
    Public gcolB即印字 As Color = System.Drawing.Color.FromArgb(255, 255, 190)
    Public gcolBＰＤＦ As Color = System.Drawing.Color.FromArgb(255, 190, 255)
    Public gcolBＣＳＶ As Color = System.Drawing.Color.FromArgb(190, 255, 255)

    'ADD 2008/11/28 --<<

    '条件クリア

    Public gdtbMain As New DataTable         'メインテーブル
    Public gdtbSyohn_H As New DataTable         '商品　変動
    Public gdtbKyaku_H As New DataTable         '客層　変動
    Public gdtbTenpoTotal As New DataTable       '店舗診断用


    Public gDBTableM As New DataTable
    Public gDBTableT As New DataTable

    Public gdtbSname As New DataTable

    Public gblnEnableLockDate_SDate As Boolean = True
    Public gblnEnableLockDate_DDate As Boolean = True
    '開始：log2014remix___Jyouhou_for_break____20140209
    '(JyouhouBreak_NikkeiChk)
    Public gintCheckDDATE As Integer = 0
    Public gintCheckSDATE As Integer = 0
    '終了：log2014remix___Jyouhou_for_break____20140209
    Public gcntFP As cntFkeyPanel.cntFkeyPanel = New cntFkeyPanel.cntFkeyPanel()

    '2009/4/27 mod↓
    Public gdtbTenpo As New DataTable
    Public gdtbDbnri As New DataTable
    Public gdtbBunri As New DataTable
    Public gdtbBumon As New DataTable
    Public gdtbSiire As New DataTable
    Public gdtbMaker As New DataTable
    Public gdtbTanto As New DataTable
    Public gdtbSyohn As New DataTable
    Public gdtbKmf As New DataTable
    Public gdtbClass As New DataTable
    '2009/4/27 mod↑
    '2010/1/7 add↓
    '20150916 add start
    '帳票ヘッダー項目の構造体
    Public Structure 帳票ヘッダー項目
        ''' <summary>
        ''' Thirty-two header name slots; gudt帳票ヘッダー項目Data below holds five of these structures.
        ''' </summary>
        Public mstrHeaderNm1 As String
        Public mstrHeaderNm2 As String
        Public mstrHeaderNm3 As String
        Public mstrHeaderNm4 As String
        Public mstrHeaderNm5 As String
        Public mstrHeaderNm6 As String
        Public mstrHeaderNm7 As String
        Public mstrHeaderNm8 As String
        Public mstrHeaderNm9 As String
        Public mstrHeaderNm10 As String
        Public mstrHeaderNm11 As String
        Public mstrHeaderNm12 As String
        Public mstrHeaderNm13 As String
        Public mstrHeaderNm14 As String
        Public mstrHeaderNm15 As String
        Public mstrHeaderNm16 As String
        Public mstrHeaderNm17 As String
        Public mstrHeaderNm18 As String
        Public mstrHeaderNm19 As String
        Public mstrHeaderNm20 As String
        Public mstrHeaderNm21 As String
        Public mstrHeaderNm22 As String
        Public mstrHeaderNm23 As String
        Public mstrHeaderNm24 As String
        Public mstrHeaderNm25 As String
        Public mstrHeaderNm26 As String
        Public mstrHeaderNm27 As String
        Public mstrHeaderNm28 As String
        Public mstrHeaderNm29 As String
        Public mstrHeaderNm30 As String
        Public mstrHeaderNm31 As String
        Public mstrHeaderNm32 As String
    End Structure
    '20150916 add end

    Public gudtCommandData(5) As Frmプリント範囲.mFrmプリント範囲.Command項目
    ''' <summary>
    ''' VB array bounds are inclusive, so (4) gives five elements 0–4, (2) three, (3) four and (23)
    ''' twenty-four; C_ヘッダー1–4, C_チェック1–2, C_ラジオ1–3 and C_店舗 through C_年月日４ (1–23) all fall inside
    ''' these bounds, with slot 0 left over.
    ''' </summary>
    Public gudt帳票ヘッダー項目Data(4) As 帳票ヘッダー項目
    Public gudtチェックボックス項目Data(2) As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目
    Public gudtラジオボックス項目Data(3) As Frmプリント範囲.mFrmプリント範囲.チェックボックス項目
    Public gudt項目Data(23) As Frmプリント範囲.mFrmプリント範囲.項目
    Public g日付管理 As cls共通.mCls日付管理 = New cls共通.mCls日付管理()

    '数量の小数点桁数
    Public gint数量少数桁 As Integer = 0

    'チェックボックスの内容
    '条件クリア

    Public gintRound原価 As Integer = 0
    Public gintRound売価 As Integer = 0

    Public gintMAX仕入伝票行 As Integer = 9999

    'デフラグ
    'AddTag クラスの共用体をプロジェクトに
    Public gobjCommDB As clsCommDB.mclsCommDB = New clsCommDB.mclsCommDB()
    Public gobjTenpo As clsTENPO.mclsTENPO = New clsTENPO.mclsTENPO()
    Public gobjBumon As clsBUMON.mclsBUMON = New clsBUMON.mclsBUMON()
    Public gobjSystm As clsSYSTM.mclsSYSTM = New clsSYSTM.mclsSYSTM()
    Public gobjSyohn As clsSYOHN.mclsSYOHN = New clsSYOHN.mclsSYOHN()
    Public gobjTanto As clsTANTO.mclsTANTO = New clsTANTO.mclsTANTO()
    Public gobjSNAME As clsSNAME.mclsSNAME = New clsSNAME.mclsSNAME()
    Public gobjTaxmf As clsTAXMF.mclsTAXMF = New clsTAXMF.mclsTAXMF()

    Public gobjKAKUDOUP As clsKAKUDOUP.mclsKAKUDOUP = New clsKAKUDOUP.mclsKAKUDOUP()


    'PassWord
    Public gobjPassWord As cls共通.mFrmPassWord = New cls共通.mFrmPassWord()

    Public gobj日付管理 As cls共通.mCls日付管理 = New cls共通.mCls日付管理()

    Public gobj画面 As cls画面.mcls画面 = New cls画面.mcls画面()

    Public gFrmMs_Get As frmMASTER_GET.mfrmMASTER_GET = New frmMASTER_GET.mfrmMASTER_GET()
    Public gFrmプリント範囲 As Frmプリント範囲.mFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲()

    Public mcnnMate As Oracle.DataAccess.Client.OracleConnection = New Oracle.DataAccess.Client.OracleConnection()


    '基準
    Public Const C_基本 As Integer = 0
    '端数
    Public Const C_バラ As Integer = 1

    Public gint処理タイプ As Integer


    ''' <summary>
    ''' Item kinds run from 1 to 23 without gaps; C_担当者変更 (91) lies outside that run and has no F/T
    ''' pair below.
    ''' </summary>
    Public Const C_店舗 As Integer = 1
    Public Const C_年月 As Integer = 2
    Public Const C_日付 As Integer = 3
    Public Const C_大分 As Integer = 4
    Public Const C_分類 As Integer = 5
    Public Const C_部門 As Integer = 6
    Public Const C_仕入先 As Integer = 7
    Public Const C_メーカー As Integer = 8
    Public Const C_商品 As Integer = 9
    Public Const C_得意先 As Integer = 10
    Public Const C_担当者 As Integer = 11
    Public Const C_担当者変更 As Integer = 91
    Public Const C_クラス As Integer = 12
    Public Const C_委託 As Integer = 13
    Public Const C_レポート As Integer = 14
    Public Const C_レジ As Integer = 15
    Public Const C_品番 As Integer = 16
    Public Const C_カラー As Integer = 17
    Public Const C_サイズ As Integer = 18
    Public Const C_季節 As Integer = 19
    Public Const C_年月日 As Integer = 20
    Public Const C_年月日２ As Integer = 21
    Public Const C_年月日３ As Integer = 22
    Public Const C_年月日４ As Integer = 23

    ''' <summary>
    ''' Each From index is 2×kind−1, for example C_商品 9 gives C_商品F 17 and C_年月日４ 23 gives 45.
    ''' </summary>
    Public Const C_店舗F As Integer = 1
    Public Const C_年月F As Integer = 3
    Public Const C_日付F As Integer = 5
    Public Const C_大分F As Integer = 7
    Public Const C_分類F As Integer = 9
    Public Const C_部門F As Integer = 11
    Public Const C_仕入先F As Integer = 13
    Public Const C_メーカーF As Integer = 15
    Public Const C_商品F As Integer = 17
    Public Const C_得意先F As Integer = 19
    Public Const C_担当者F As Integer = 21
    Public Const C_クラスF As Integer = 23
    Public Const C_委託F As Integer = 25
    Public Const C_レポートF As Integer = 27
    Public Const C_レジF As Integer = 29
    Public Const C_品番F As Integer = 31
    Public Const C_カラーF As Integer = 33
    Public Const C_サイズF As Integer = 35
    Public Const C_季節F As Integer = 37
    Public Const C_年月日F As Integer = 39
    Public Const C_年月日２F As Integer = 41
    Public Const C_年月日３F As Integer = 43
    Public Const C_年月日４F As Integer = 45

    ''' <summary>
    ''' Each To index is 2×kind, one above its From index, for example C_商品T 18 and C_年月日４T 46.
    ''' </summary>
    Public Const C_店舗T As Integer = 2
    Public Const C_年月T As Integer = 4
    Public Const C_日付T As Integer = 6
    Public Const C_大分T As Integer = 8
    Public Const C_分類T As Integer = 10
    Public Const C_部門T As Integer = 12
    Public Const C_仕入先T As Integer = 14
    Public Const C_メーカーT As Integer = 16
    Public Const C_商品T As Integer = 18
    Public Const C_得意先T As Integer = 20
    Public Const C_担当者T As Integer = 22
    Public Const C_クラスT As Integer = 24
    Public Const C_委託T As Integer = 26
    Public Const C_レポートT As Integer = 28
    Public Const C_レジT As Integer = 30
    Public Const C_品番T As Integer = 32
    Public Const C_カラーT As Integer = 34
    Public Const C_サイズT As Integer = 36
    Public Const C_季節T As Integer = 38
    Public Const C_年月日T As Integer = 40
    Public Const C_年月日２T As Integer = 42
    Public Const C_年月日３T As Integer = 44
    Public Const C_年月日４T As Integer = 46
#Region "←メンバー変数"

    '↓条件クリア用メンバー変数

    Public Const C_チェック1 As Integer = 1
    Public Const C_チェック2 As Integer = 2

    Public Const C_ラジオ1 As Integer = 1                      '按分対象
    Public Const C_ラジオ2 As Integer = 2                          '店舗
    Public Const C_ラジオ3 As Integer = 3                             '商品

    'ここからｸﾞﾛｰﾊﾞﾙ変数
    '見出し

    '4/5表現変更 合計に　固定表記
    Public Const C_ヘッダー1 As Integer = 1
    Public Const C_ヘッダー2 As Integer = 2
    Public Const C_ヘッダー3 As Integer = 3
    Public Const C_ヘッダー4 As Integer = 4


    '条件クリア用メンバー変数↑
#End Region
    '----------------------------- Function -----------------------------

    Public Function fncBUMON_Nm_Get(ByVal intCd As Integer) As String
        ' Searches the gdtbBumon held by gFrmプリント範囲, not the module-level gdtbBumon; it returns
        ' "未登録" for an unknown code and "" if that table is Nothing.
        fncBUMON_Nm_Get = fncGetNM_MyTable(gFrmプリント範囲.gdtbBumon, intCd)
    End Function

    Public Function fncMAKER_Nm_Get(ByVal intCd As Integer) As String
        fncMAKER_Nm_Get = fncGetNM_MyTable(gFrmプリント範囲.gdtbMaker, intCd)
    End Function

    Public Function fncTANTO_Nm_Get(ByVal lngCD As Long) As String
        ' Sets the company and code on the shared gobjTanto, and reads the name only when
        ' fncTANTO_Check returns True; otherwise the result is "". Either way, gobjTanto keeps
        ' this call's values.
        Dim sTANTO As String = ""
        With gobjTanto
            .mintKAISYA = gintIni会社
            .mlngCD = lngCD
            If (.fncTANTO_Check) Then
                sTANTO = .mstrTANTO_Name
            End If
        End With
        Return sTANTO
    End Function

    Public Sub subGetSnameNM()
        ' Builds the schema first, with MAIN and SUB as a composite primary key and NM as the
        ' name, and then lets gobjSNAME fill the table. Call this only once: a second call would
        ' add columns named MAIN and SUB again, which DataColumnCollection rejects.
        Dim strSnameNM As String = ""
        Dim dc_key_sub() As DataColumn = {gdtbSname.Columns.Add("MAIN", GetType(Int32)), _
                        gdtbSname.Columns.Add("SUB", GetType(Int64))}
        gdtbSname.PrimaryKey = dc_key_sub
        gdtbSname.Columns.Add("NM", GetType(String))
        With gobjSNAME
            .mintKaisya = gintIni会社

            .fncSQL_DataTable_Index_Get(gdtbSname)

            .subDispose()

        End With
    End Sub

    Public Function gfncその他名取得(intMain As Integer, lngSub As Long) As String

        'DataTable　から名称を取得する
        gfncその他名取得 = "未登録"
        ' A sub code of 0 returns "未登録" without any lookup.
        If lngSub = 0 Then Exit Function
        Dim objKey(1) As Object
        objKey(0) = intMain
        objKey(1) = lngSub
        ' Rows.Find with two values needs the two-column key set by subGetSnameNM, in order (main,
        ' sub).
        Dim objRows As DataRow = gdtbSname.Rows.Find(objKey)
        If objRows Is Nothing Then
            With gobjCommDB
                ' For a missing pair, the default "未登録" is replaced by the text of message 87 only
                ' if FncGET_MSG finds it. For example, (3, 5) with no row gives mstrMsg_1, or
                ' "未登録" if the message lookup fails.
                If .FncGET_MSG(87, 87) Then
                    gfncその他名取得 = .mstrMsg_1
                End If
            End With
            Exit Function
        End If
        Return CStr(objRows("NM"))
    End Function

    Public Function fncGetNM_MyTable(ByVal dtb As DataTable, ByVal objCD As Object) As String
        Dim objKey(0) As Object
        Dim drow As DataRow
        fncGetNM_MyTable = "未登録"
        ' A Nothing table gives "" while a missing row gives "未登録", so callers can tell the two
        ' apart.
        If dtb Is Nothing Then Return ""

        objKey(0) = objCD
        ' The single-element key means dtb must have a one-column primary key whose type matches
        ' objCD.
        drow = dtb.Rows.Find(objKey)
        If drow IsNot Nothing Then
            fncGetNM_MyTable = drow("NM").ToString
        End If
    End Function

    Public Function fncRound(ByVal decValue As Decimal, ByVal intDigit As Integer, ByVal int小数端数計算 As Integer) As Decimal
        ' A fresh mcls4Out5in per call means no input or output carries over between calls; the
        ' rounding rule itself lives in that class.
        Dim mcls4Out5in As New cls共通.mcls4Out5in()

        With mcls4Out5in
            .mdecInData = decValue
            .mintInType = int小数端数計算 '四捨更入
            .mintInKETA = intDigit
            .sub4Out5In()
        End With
        Return mcls4Out5in.mdecOutData
    End Function

    ''' <summary>
    ''' Holds the rate for each (department, date) pair, or Nothing when the master lookup failed,
    ''' so failures are remembered too and never retried while the module lives.
    ''' </summary>
    Dim _TaxCache As Dictionary(Of (Integer, Integer), Decimal?)
    ''' <summary>
    ''' 税込額を求める
    ''' </summary>
    Public Function fncGet税込額(ByVal dec税抜額 As Decimal, ByVal int端数処理 As Integer, ByVal intBumon As Integer, ByVal intDate As Integer, ByRef blnZeiErr As Boolean) As Decimal
        ' Created on the first call instead of at declaration.
        If _TaxCache Is Nothing Then
            _TaxCache = New Dictionary(Of (Integer, Integer), Decimal?)
        End If
        Dim mcls税込額算出 As cls共通.mclsTAX
        Dim intZeiNo As Integer
        Dim decZeiRate As Decimal
        Dim blnRet As Boolean

        Dim decZeiTemp As Decimal?

        '初期化
        intZeiNo = 1
        decZeiRate = 0
        blnRet = True
        ' The cache is keyed by department and date, as the rate depends on both.
        If Not _TaxCache.ContainsKey((intBumon, intDate)) Then
            '部門がある場合はデータを取得
            If 0 < intBumon Then
                '部門リストデータ取得
                gobjBumon.mudtBUMON = New clsBUMON.mclsBUMON.Data() {}
                ' Replaces any existing array with a one-element array, because the department
                ' query reads its key from element 0; this discards whatever gobjBumon held
                ' before.
                ReDim Preserve gobjBumon.mudtBUMON(0)

                gobjBumon.mudtBUMON(0).mintKAISYA = gintIni会社
                gobjBumon.mudtBUMON(0).mintCD = intBumon
                blnRet = gobjBumon.fnc部門_get()

                ' If the department lookup fails, blnRet stays False, the tax master is skipped,
                ' and the pair is stored as Nothing.
                If blnRet = True Then
                    '部門がある場合で消費税NOを求めている
                    intZeiNo = gobjBumon.mudtBUMON(0).mintTAXNO
                End If
            End If

            '消費税マスタを求める
            If blnRet = True Then
                '消費税マスタデータ取得
                gobjTaxmf.mudtTAXMF = New clsTAXMF.mclsTAXMF.Data() {}
                ReDim Preserve gobjTaxmf.mudtTAXMF(0)
                With gobjTaxmf
                    .mintKAISYA = gintIni会社
                    .mintCD = intZeiNo
                    blnRet = .fncTAXMF_Check()
                    If blnRet = True Then
                        ' A nonzero mintZDATE at or before intDate selects RITU1, and otherwise
                        ' RITU2 applies. For example, with mintZDATE 100, intDate 150 gives RITU1,
                        ' while intDate 50 or mintZDATE 0 gives RITU2.
                        If 0 <> .mintZDATE AndAlso .mintZDATE <= intDate Then
                            decZeiRate = .mdecRITU1
                        Else
                            decZeiRate = .mdecRITU2
                        End If
                    End If
                End With
            End If
            ' blnZeiErr is only ever set to True and never cleared here, so the caller must reset
            ' it and it stays True across calls.
            If blnRet = True Then
                _TaxCache.Add((intBumon, intDate), decZeiRate)
            Else
                _TaxCache.Add((intBumon, intDate), Nothing)
                blnZeiErr = True
            End If
        Else
            decZeiTemp = _TaxCache((intBumon, intDate))
            ' A cached Nothing sets the error flag and leaves the rate at 0.
            If decZeiTemp.HasValue Then
                decZeiRate = decZeiTemp.Value
            Else
                blnZeiErr = True
            End If
        End If

        '税込額取得
        mcls税込額算出 = New cls共通.mclsTAX
        ' The amount is still computed on error, using a rate of 0.
        With mcls税込額算出
            .mdecTAXOutData = dec税抜額
            .mintInType = int端数処理
            .mintInKeta = 0
            ' CInt rounds a fractional rate to the nearest whole number, with halves going to
            ' even: 10 stays 10, and 8.5 becomes 8.
            .mintTAX = CInt(decZeiRate)
            .subTAXIN()

            fncGet税込額 = .mdecTAXInData
        End With

    End Function

    Public Function fncCheck_CInt(ByVal strValue As String) As Integer
        Dim strTemp As String

        ' Blank or whitespace-only input gives 0 instead of an error.
        If Trim(strValue) = "" Then
            fncCheck_CInt = 0
            Exit Function
        End If

        ' Removing separators turns "1,234" into 1234, "12/31" into 1231 and "10:30" into 1030;
        ' CInt still throws on any other non-numeric text or on overflow.
        strTemp = Replace(strValue, ",", "")
        strTemp = Replace(strTemp, "/", "")
        strTemp = Replace(strTemp, ":", "")

        fncCheck_CInt = CInt(strTemp)

    End Function

    Public Function fncTrimByteSize(ByVal str As String, ByVal intWidth As Integer) As String
        ''文字列取得
        Dim s As String = "" + str
        Dim strTemp As String = s
        ''初期値は元の文字列の文字数
        Dim len As Integer = s.Length
        ' Shrinks the string one character at a time from its full length until the Shift_JIS byte
        ' count fits intWidth. For example, "ABC" with width 2 gives "AB", and "あい" (2 bytes each)
        ' with width 3 gives "あ".
        While (1 <= len)
            strTemp = s.Substring(0, len)
            'バイト数が指定数以下の場合ループを抜ける
            Dim intByteCount As Integer = System.Text.Encoding.GetEncoding("Shift_JIS").GetByteCount(strTemp)
            If intByteCount <= intWidth Then
                Exit While
            Else
                len -= 1
            End If
        End While
        Return strTemp
    End Function

    Public Iterator Function Chunks(Of T)(ByVal list As IEnumerable(Of T), ByVal size As Integer) As IEnumerable(Of IEnumerable(Of T))
        ' Each Take and Skip is deferred, so each pass re-enumerates the source through every
        ' earlier Skip. For example, five items with size 2 give [1,2], [3,4], [5]. size must be
        ' positive, because with 0 or less Skip removes nothing and the loop never ends.
        While list.Any()
            Yield list.Take(size)
            list = list.Skip(size)
        End While
    End Function

End Module
