''' <summary>One test a job, through the program as its Sub Main starts it.</summary>
<Collection("app")>
Public Class JobTests

    Public Sub New()
        Fresh()
    End Sub

    ''' <summary>
    ''' Sorting by Top*1000+Left gives reading order as long as Left stays under 1000. For example,
    ''' a label at Top 20, Left 300 gives 20300 and comes before one at Top 40, Left 10, which gives
    ''' 40010.
    ''' </summary>
    Private Shared Function Labels() As String()
        Return gFrmプリント範囲.Controls.OfType(Of Label).OrderBy(Function(l) l.Top * 1000 + l.Left).Select(Function(l) l.Text).ToArray()
    End Function

    ''' <summary>
    ''' Fresh deletes the definition file, so the first run builds the screen from the program's
    ''' defaults and writes the file. The second run then reads the edited copy.
    ''' </summary>
    <Fact> Public Sub Start_WritesTheScreenDefinitionThenReadsIt()
        RunApp(Up, Check(Sub()
                             Assert.Equal({"店舗コード*:", "処理日*:", "部門*:", "～", "季節*:", "～", "掛率 :"}, Labels())
                             Assert.Equal("50.00", gFrmプリント範囲.txtレジFrom.Text)
                             Assert.Equal("9999", gFrmプリント範囲.txt部門To.Text)
                             Assert.Equal("", gFrmプリント範囲.txt日付From.Text)
                             Dim hp = gFrmプリント範囲.CntHP
                             ' Index 8 holds the staff code, which is the entry that Shift+F1
                             ' changes in ShiftF1_ChangesTheStaff_SavedAtF1.
                             Assert.Equal({"格下伝票作成", "H0318MH", "店舗番号:", "1", "00001"}, {hp.mcntHP_NAME(0), hp.mcntHP_NAME(1), hp.mcntHP_NAME(3), hp.mcntHP_NAME(4), hp.mcntHP_NAME(8)})
                         End Sub), Key(FGK_END))
        Dim def = IO.File.ReadAllText(DefFile, SJIS)
        ' The file is written in Shift_JIS. The 13-digit field is edited because the check below
        ' shows it as the initial rate, with 0000000000030 turning into 30.00.
        IO.File.WriteAllText(DefFile, def.Replace("季節*:", "シーズン:").Replace("0000000000050", "0000000000030"), SJIS)
        ' Finally removes the edited definition even when a check fails.
        Try
            RunApp(Up, Check(Sub()
                                 Assert.Contains("シーズン:", Labels())
                                 Assert.Equal("30.00", gFrmプリント範囲.txtレジFrom.Text)
                             End Sub), Key(FGK_END))
        Finally
            IO.File.Delete(DefFile)
        End Try
    End Sub

    <Fact> Public Sub Start_MalformedScreenDefinition_Message90AndEnds()
        ' The element holds two values, and the program rejects that shape on start.
        IO.File.WriteAllText(DefFile, "<XmlData><Xml店舗>1,2</Xml店舗></XmlData>", SJIS)
        Try
            ' A failed Load leaves Sub Main running, so the run goes aside. The OK on the error
            ' box is the only step.
            RunAppAside(Answer("OK"))
        Finally
            IO.File.Delete(DefFile)
        End Try
        Assert.Equal({"画面定義ファイルが仕様どおりではありません。"}, Messages)
    End Sub

    <Fact> Public Sub F12_WritesTheStoresProductsAsASlip_LogsAndReports()
        Product(4901, 5, 1000, budumi:=20, teika:=2000, ukin:=1400, ukins:=1540, dkin:=800)
        ' 4902 is marked deleted and 4903 belongs to store 11. Only 4901 qualifies, so the slip
        ' has one line.
        Product(4902, 5, 1000, deldate:=20260101)
        Product(4903, 5, 1000, tenpo:=11)
        ' The log is named by today's date. It is deleted first so that Contains sees only this
        ' run's text.
        Dim log = Dir & "/LOG/" & Format(Now, "yyyyMMdd") & ".log"
        IO.File.Delete(log)
        RunApp(Up, F12("10", "2026/12/16"), Reported,
               Check(Sub() Assert.Matches("作成伝票情報\n処理日 店舗 伝票番号\n2026/12/16 10 \d+$", ReportText())),
               ReportKey(Keys.F1), Function() Report() Is Nothing, Key(FGK_END))
        Dim h = Rows("select * from KAKUDOUP_H").Single()
        ' TNMTNO 1 is the shipped staff 00001, and GYOSU 1 is the single line.
        Assert.Equal({1, 20261216, 0, 10, 1, 1, 1}, {h("KAISYA"), h("SDATE"), h("GRUP"), h("TENPO"), h("KUBN"), h("TNMTNO"), h("GYOSU")})
        Dim m = Rows("select * from KAKUDOUP_M").Single()
        Assert.Equal(h("DENP"), m("DENP"))
        ' At rate 50, SDKIN 1000 gives SDKIN_N 500, and 10% tax gives SDKINS_N 550. BUDUMI 20
        ' raises the new cost to 520, which becomes 572 with tax, and DKIN_S is 800-520=280. WARI
        ' is (2000-1540)/2000=23%. KOSU 2 is the ZKOSU that Product inserts.
        Assert.Equal({1, 4901, 800, 520, 572, 280, 500, 550, 1400, 1540, 2000, 23, 2, 1}.Select(Function(x) CDec(x)),
                     {m("GYO"), m("JAN"), m("DKIN_O"), m("DKIN_N"), m("DKINS_N"), m("DKIN_S"), m("SDKIN_N"), m("SDKINS_N"), m("UKIN_N"), m("UKINS_N"), m("SUKIN"), m("WARI"), m("KOSU"), m("TANTOO")}.Select(Function(x) CDec(x)))
        Assert.Contains("処理日 : 20261216 ,店舗 : 10 ,部門 : 0 - 9999 ,季節 : 0 - 9999 ,掛率 : 50.00 ,1伝票登録しました。", IO.File.ReadAllText(log, SJIS))
    End Sub

    <Fact> Public Sub Report_ListsSlipsAndFailedProducts_F9Prints()
        Bumon(6, 9)
        Product(4901, 5, 1000)
        Product(4902, 6, 1000)
        Dim preview As New Drawing.Printing.PreviewPrintController
        ' Answering No to the failed-tax question goes on with the products that passed. The
        ' report then lists the slip of 4901 and the error row of 4902.
        RunApp(Up, F12("10", "2026/12/16"), Answer("No"), Reported,
               Check(Sub() Assert.Matches("^作成伝票情報\n処理日 店舗 伝票番号\n2026/12/16 10 \d+\nエラー商品\n商品 部門 商品名\n4902 6 品4902$", ReportText())),
               Check(Sub() Report().Viewer1.Document.Printer.PrintController = preview),
               ReportKey(Keys.F9), Answer("OK"), Function() Report() Is Nothing,
               Check(Sub() Assert.Single(preview.GetPreviewPageInfo())), Key(FGK_END))
        Assert.Equal(4901L, Rows("select JAN from KAKUDOUP_M").Single()(0))
    End Sub

    <Fact> Public Sub ShiftF5_AsksThePassword()
        ' A wrong password shows its error and opens no settings form; the right one opens it, and
        ' function key 1 closes it. Each try first records the input box's title.
        RunApp(Up, Key(FGK_SHT_F5), Answer("OK", "9999"), Answer("OK"),
               Function() Not Application.OpenForms.OfType(Of FrmH0318MH_設定).Any(),
               Key(FGK_SHT_F5), Answer("OK", "1234"),
               Function() Not gobjPassWord.Visible AndAlso Application.OpenForms.OfType(Of FrmH0318MH_設定).Single().Visible,
               Act(Sub() Application.OpenForms.OfType(Of FrmH0318MH_設定).Single().CntFP.cntFkey_Down_Chk(1)),
               Function() Not Application.OpenForms.OfType(Of FrmH0318MH_設定).Any(), Key(FGK_END))
        Assert.Equal({"パスワード入力", "パスワードが違います。処理を終了します。", "パスワード入力"}, Messages)
    End Sub

    <Fact> Public Sub ShiftF1_ChangesTheStaff_SavedAtF1()
        Exec("insert into TANTO (KAISYA, CD, NM) values (1, 7, 'Staff')")
        ' Staff 8 is not in TANTO, so the program shows an error and keeps 00007. On ending, the
        ' code is saved zero-padded to five digits.
        RunApp(Up, Key(FGK_SHT_F1), Answer("OK", "7"), Check(Sub() Assert.Equal("00007", gFrmプリント範囲.CntHP.mcntHP_NAME(8))),
               Key(FGK_SHT_F1), Answer("OK", "8"), Answer("OK"), Check(Sub() Assert.Equal("00007", gFrmプリント範囲.CntHP.mcntHP_NAME(8))),
               Key(FGK_END))
        Assert.Equal("担当者が登録されていません。", Messages(2))
        Assert.Contains("<Xml担当者>00007</Xml担当者>", IO.File.ReadAllText(IniFile, SJIS))
    End Sub

    <Fact> Public Sub F3_PutsTheInitialValuesBack()
        ' Rate 150 is out of range, so moving the focus off its box sets mblnERR_On. The next step
        ' waits for that before pressing F3.
        RunApp(Up, Act(Sub()
                           With gFrmプリント範囲
                               .txt店舗From.Text = "10"
                               .txt日付From.Text = "2026/12/16"
                               .txt季節To.Text = "5"
                               .txtレジFrom.Focus()
                               .txtレジFrom.Text = "150"
                               .txt店舗From.Focus()
                           End With
                       End Sub), Function() gFrmプリント範囲.mblnERR_On, Key(FGK_CANCEL),
               Check(Sub()
                         With gFrmプリント範囲
                             ' F3 puts back every initial value, including store 0 and the rate
                             ' 50.00, and clears the error flag.
                             Assert.Equal({"0", "", "9999", "50.00"}, { .txt店舗From.Text, .txt日付From.Text, .txt季節To.Text, .txtレジFrom.Text})
                             Assert.False(.mblnERR_On)
                         End With
                     End Sub), Key(FGK_END))
    End Sub

    <Fact> Public Sub F1_WritesTheSettingsBack()
        ' The ini file is edited into non-standard forms. Ending the program writes the values
        ' back in its own format: the level 03 becomes 3, and the staff 42 becomes 00042.
        IO.File.WriteAllText(IniFile, IO.File.ReadAllText(IniFile, SJIS).Replace("<Xml担当Level>0<", "<Xml担当Level>03<").Replace("<Xml担当者>00001<", "<Xml担当者>42<"), SJIS)
        RunApp(Up, Key(FGK_END))
        Dim ini = IO.File.ReadAllText(IniFile, SJIS)
        Assert.Contains("<Xml担当Level>3</Xml担当Level>", ini)
        Assert.Contains("<Xml担当者>00042</Xml担当者>", ini)
    End Sub
End Class
