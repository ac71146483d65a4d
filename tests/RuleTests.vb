''' <summary>The rules that F12 rests on.</summary>
<Collection("app")>
Public Class RuleTests

    Public Sub New()
        Fresh()
    End Sub

    ''' <summary>
    ''' Single fails unless exactly one line matches the date and JAN. The two runs below use
    ''' different dates so their lines stay apart.
    ''' </summary>
    Private Shared Function Line(sdate As Integer, jan As Long) As DataRow
        Return Rows("select * from KAKUDOUP_M where SDATE = :P0 and JAN = :P1", sdate, jan).Single()
    End Function

    ''' <summary>
    ''' The values are compared as Decimal, in the order the columns are named.
    ''' </summary>
    Private Shared Sub AssertLine(r As DataRow, cols As String, ParamArray values() As Decimal)
        Assert.Equal(values, cols.Split(","c).Select(Function(c) CDec(r(c))))
    End Sub

    <Fact> Public Sub Markdown_RateBudumiRounding_RateZero_WariClampAndListPrice()
        Exec("insert into SNAME (KAISYA, MAIN, SUB, NM) values (1, 8, 3, '赤')")
        Product(1, 5, 1000, budumi:=20, teika:=2000, ukin:=1400, ukins:=1540, dkin:=800, colono:=3)
        Product(2, 5, 0, budumi:=20, dkin:=300)
        Product(3, 5, 1001, teika:=100, ukins:=500)
        ' Two runs are made in one session: rate 33.33 on the 16th and rate 0 on the 17th.
        RunApp(Up, F12("10", "2026/12/16", "33.33"), Reported, ReportKey(Keys.F1), Function() Report() Is Nothing,
               F12("10", "2026/12/17", "0"), Reported, ReportKey(Keys.F1), Function() Report() Is Nothing, Key(FGK_END))
        Const C = "DKIN_N,DKINS_N,DKIN_S,SDKIN_N,SDKINS_N,UKIN_N,UKINS_N,WARI"
        ' SDKIN 1000 at 33.33% gives 333.3, and BUDUMI 20 makes DKIN_N 353.3, so DKIN_S is
        ' 800-353.3=446.7. With tax, 353.3 and 333.3 come to 388.63 and 366.63, cut to 388 and
        ' 366. WARI is (2000-1540)/2000=23%.
        AssertLine(Line(20261216, 1), C, 353.3D, 388, 446.7D, 333.3D, 366, 1400, 1540, 23)
        ' COLONO 3 finds the SNAME row with MAIN 8 and SUB 3 inserted above.
        Assert.Equal("赤", Line(20261216, 1)("COLOR"))
        ' With SDKIN 0 every new price is 0 despite BUDUMI, DKIN_S is the whole 300, and TEIKA 0
        ' gives WARI 0.
        AssertLine(Line(20261216, 2), C, 0, 0, 300, 0, 0, 0, 0, 0)
        ' 1001 at 33.33% is 333.6333, cut to 333.63. A TEIKA of 100 against UKINS 500 would be
        ' -400%, so WARI clamps to -99.99.
        AssertLine(Line(20261216, 3), "DKIN_N,WARI", 333.63D, -99.99D)
        ' At rate 0 the test expects the selling prices at 0, DKIN_N kept at 800, SDKIN_N 780 with
        ' 858 taxed, and WARI clamped to 99.99.
        AssertLine(Line(20261217, 1), C, 800, 0, 0, 780, 858, 0, 0, 99.99D)
        ' 999/60: the list price is tax-excluded; 999/302: the new cost is rounded up.
        Fresh()
        Setting(60, 1)
        Setting(302, 2)
        Product(1, 5, 1000, budumi:=20, teika:=2000, ukin:=1400, ukins:=1540)
        Product(3, 5, 1001)
        RunApp(Up, F12("10", "2026/12/16", "33.33"), Reported, ReportKey(Keys.F1), Function() Report() Is Nothing, Key(FGK_END))
        ' With 999/60 the discount compares the tax-excluded UKIN: (2000-1400)/2000=30%.
        AssertLine(Line(20261216, 1), "WARI", 30)
        ' 333.6333 is now rounded up to 333.64.
        AssertLine(Line(20261216, 3), "DKIN_N", 333.64D)
    End Sub

    <Fact> Public Sub Chunks_OneSlipPerMaxLines_NewestFirst()
        ' With two lines per slip, five products need three slips.
        OnUi(Sub() gintMAX仕入伝票行 = 2)
        For i = 1 To 5
            Product(i, 5, 1000, esdate:=20260100 + i)
        Next
        ' The report shows two heading lines plus one row per slip, which makes 5 lines.
        RunApp(Up, F12("10", "2026/12/16"), Reported,
               Check(Sub() Assert.Equal(5, ReportText().Split(CChar(vbLf)).Length)), ReportKey(Keys.F1), Function() Report() Is Nothing, Key(FGK_END))
        Dim slips = Rows("select DENP, GYOSU from KAKUDOUP_H order by DENP")
        Assert.Equal({2, 2, 1}, slips.Select(Function(r) CInt(r("GYOSU"))))
        ' The products are ordered by ESDATE with the newest first: 5 and 4 on the first slip, 3
        ' and 2 on the next, and 1 alone.
        Assert.Equal({"1:5", "2:4", "1:3", "2:2", "1:1"}, Rows("select GYO, JAN from KAKUDOUP_M order by DENP, GYO").Select(Function(r) r("GYO") & ":" & r("JAN")))
    End Sub

    <Fact> Public Sub TaxIncluded_ZDateChoosesTheRate_FailuresStayCached_RoundingTypes()
        ' Fresh leaves tax number 1 with ZDATE 20191001 and rates 10 and 8. Tax number 2 is added
        ' with ZDATE 0 and rates 10 and 5, and tax number 3 is left missing.
        Exec("insert into TAXMF (KAISYA, CD, ZDATE, RITU1, RITU2) values (1, 2, 0, 10, 5)")
        Bumon(9, 1)
        Bumon(6, 2)
        Bumon(7, 3)
        Dim tax = Function(amount As Decimal, hasu As Integer, bumon As Integer, sdate As Integer) As String
                      Dim failed As Boolean = False
                      ' failed is set by reference. A failed lookup returns the amount unchanged,
                      ' which the lambda marks with "!".
                      Dim r = fncGet税込額(amount, hasu, bumon, sdate, failed)
                      Return r & If(failed, "!", "")
                  End Function
        RunApp(Up, Check(Sub()
                             ' Department 5 gives 10% from ZDATE on and 8% before it. Department
                             ' 6, under tax number 2, gives 1050. Department 0 gives 1080.
                             ' Departments 7 and 8 both fail.
                             Assert.Equal({"1100", "1080", "1080", "1050", "1080", "1000!", "1000!"},
                                          {tax(1000, 0, 5, 20191001), tax(1000, 0, 5, 20190930), tax(1000, 0, 9, 20190930), tax(1000, 0, 6, 20261216), tax(1000, 0, 0, 20190930), tax(1000, 0, 7, 20261216), tax(1000, 0, 8, 20261216)})
                             Exec("insert into TAXMF (KAISYA, CD, ZDATE, RITU1, RITU2) values (1, 3, 0, 10, 10)")
                             ' Tax number 3 now exists, yet the lookup still fails, because the
                             ' earlier failure stays cached for the session.
                             Assert.Equal("1000!", tax(1000, 0, 7, 20261216))
                             ' 1005*1.1=1105.5 is cut to 1105 by HASU 0 and rounded half up to
                             ' 1106 by HASU 1. 1001*1.1=1101.1 stays at 1101 under HASU 1 and is
                             ' rounded up to 1102 by HASU 2.
                             Assert.Equal({"1105", "1106", "1101", "1102"}, {tax(1005, 0, 5, 20191001), tax(1005, 1, 5, 20191001), tax(1001, 1, 5, 20191001), tax(1001, 2, 5, 20191001)})
                         End Sub), Key(FGK_END))
    End Sub

    <Fact> Public Sub OtherName_KnownUnknownAndZero()
        Exec("insert into SNAME (KAISYA, MAIN, SUB, NM) values (1, 8, 3, '赤')")
        Exec("update MSGMF set MSG = 'なし' where NO = 87")
        ' SUB 4 is not in SNAME, so it takes message 87, now "なし". SUB 0 still gives "未登録", a text
        ' that does not come from message 87.
        RunApp(Up, Check(Sub() Assert.Equal({"赤", "なし", "未登録"}, {gfncその他名取得(8, 3), gfncその他名取得(8, 4), gfncその他名取得(8, 0)})), Key(FGK_END))
    End Sub

    <Fact> Public Sub Round_CutHalfUpAndUp_AwayFromZero()
        ' Mode 0 cuts, mode 1 rounds half up, and mode 2 rounds up. Negative values are treated by
        ' their size, so -1.231 rounded up becomes -1.24.
        Assert.Equal({1.23D, 1.24D, 1.24D, 1.23D, -1.23D, -1.24D, -1.24D},
                     {fncRound(1.235D, 2, 0), fncRound(1.235D, 2, 1), fncRound(1.231D, 2, 2), fncRound(1.23D, 2, 2), fncRound(-1.239D, 2, 0), fncRound(-1.235D, 2, 1), fncRound(-1.231D, 2, 2)})
    End Sub

    <Fact> Public Sub CheckCInt_DropsSeparators_BlankIsZero_TextThrows()
        ' Commas, slashes and colons are dropped before conversion, and a blank string becomes 0.
        Assert.Equal({1234, 20151007, 1230, 0}, {fncCheck_CInt("1,234"), fncCheck_CInt("2015/10/07"), fncCheck_CInt("12:30"), fncCheck_CInt("  ")})
        Assert.Throws(Of InvalidCastException)(Function() fncCheck_CInt("abc"))
    End Sub

    <Fact> Public Sub TrimByteSize_NeverCutsADoubleByteCharacter()
        ' With あ and い counting two bytes each, ABCあい takes seven bytes, so a limit of 7 keeps it
        ' whole and 6 drops い rather than half of it. The test also expects あ at a limit of 1 to
        ' come back whole.
        Assert.Equal({"ABCあ", "ABCあい", "あ", ""}, {fncTrimByteSize("ABCあい", 6), fncTrimByteSize("ABCあい", 7), fncTrimByteSize("あ", 1), fncTrimByteSize("", 3)})
    End Sub
End Class
