''' <summary>F12 実行: the checks before anything is written, and the failure paths.</summary>
<Collection("app")>
Public Class ExecuteTests

    ''' <summary>
    ''' xUnit builds a new instance for each Fact, so every test starts from the database and files
    ''' that Fresh leaves.
    ''' </summary>
    Public Sub New()
        Fresh()
    End Sub

    <Fact> Public Sub F12_Refusals_WriteNothing()
        Setting(179, 0)                                 'the lock window is on
        ' With this lock date the accepted window is 2026/12/01 to 2027/01/31. So 2026/11/30 and
        ' 2027/02/01 below are refused with the same text, which becomes Messages 0 and 1.
        Exec("update SYSTM set SIRLOCK = 20261130")
        ' Store 11 exists but has no products, so its run gets as far as the confirmation and then
        ' reports that there is no data.
        Store(11)
        Product(4901, 5, 1000)
        ' The refusal text is read from MSGMF, so the test checks the function-key panel against
        ' whatever message 17 holds.
        Dim msg17 = Rows("select MSG from MSGMF where NO = 17").Single()(0)
        ' This is a function so that each use builds fresh steps. A Quiet step keeps its own
        ' stopwatch and would pass at once if it were reused.
        Dim refused = Function() {Key(FGK_PRINT), Quiet(300), Check(Sub() Assert.Equal(msg17, gFrmプリント範囲.CntFP.mcntFPstrMsg))}
        ' Traced in order: the blank date opens no dialog; the two dates outside the window and
        ' store 99 each give one OK box; answering No leaves nothing written; store 11 answers Yes
        ' and then gets the no-data box. That makes six messages before the two rate and store
        ' refusals, which add none.
        RunApp(Up,
               Conditions("10", ""), Key(FGK_PRINT), Quiet(300),
               Conditions("10", "2026/11/30"), Key(FGK_PRINT), Answer("OK"),
               Conditions("10", "2027/02/01"), Key(FGK_PRINT), Answer("OK"),
               Conditions("99", "2026/12/16"), Key(FGK_PRINT), Answer("OK"),
               Conditions("10", "2026/12/01"), Key(FGK_PRINT), Answer("No"),
               F12("11", "2027/01/31"), Answer("OK"),
               Act(Sub() gFrmプリント範囲.txtレジFrom.Focus()), Conditions("10", "2026/12/16", "150"), refused(),
               Check(Sub() Assert.Same(gFrmプリント範囲.txtレジFrom, gFrmプリント範囲.ActiveControl)),
               Conditions("", "2026/12/16"), refused(), Key(FGK_END))
        Assert.Equal(6, Messages.Count)
        Assert.Equal("仕入ロック日 2026/12/01 ～ 2027/01/31 以外は入力出来ません", Messages(0))
        Assert.Equal(Messages(0), Messages(1))
        Assert.Equal({"店舗番号の登録がありません", "格下伝票作成処理を実行してもよろしいですか？", "格下伝票作成処理を実行してもよろしいですか？", "該当するデータがありません。"}, Messages.Skip(2))
        ' No refusal, No answer or empty store may have written a header.
        Assert.Empty(Rows("select * from KAKUDOUP_H"))
        Exec("update SYSTM set SIRLOCK = 20261031")     'a lock month of 30 days: the window ends on 2026/12/31
        ' Each later run adds its confirmation and then its no-data text, which is why Messages 7
        ' and 9 are checked below.
        RunApp(Up, F12("11", "2026/12/31"), Answer("OK"), Key(FGK_END))
        Exec("update SYSTM set SIRLOCK = 0")            'no lock date: no window (aside, as a failed Load leaves Sub Main running)
        RunAppAside(Up, F12("11", "2020/01/01"), Answer("OK"), Key(FGK_END))
        Assert.Equal({"該当するデータがありません。", "該当するデータがありません。"}, {Messages(7), Messages(9)})
    End Sub

    ''' <summary>
    ''' Tax number 9 is not in TAXMF after Fresh, so department 6 fails the lookup. Only 4902 lands
    ''' in the report's error list.
    ''' </summary>
    <Fact> Public Sub F12_FailedTaxLookup_YesStopsAndListsTheFailures()
        Bumon(6, 9)
        Product(4901, 5, 1000)
        Product(4902, 6, 1000)
        RunApp(Up, F12("10", "2026/12/16"), Answer("Yes"), Reported,
               Check(Sub() Assert.Equal("エラー商品" & vbLf & "商品 部門 商品名" & vbLf & "4902 6 品4902", ReportText())),
               ReportKey(Keys.F1), Function() Report() Is Nothing, Key(FGK_END))
        Assert.Equal("税率の取得に失敗した商品があります。処理を中止しますか？", Messages(1))
        ' Answering Yes stops the run before any line is written, even for 4901, whose lookup
        ' succeeded.
        Assert.Empty(Rows("select * from KAKUDOUP_M"))
    End Sub

    <Fact> Public Sub Insert_AFailedSlip_LeavesNoSlipOfTheRun()
        ' With one line per slip, each product gets its own slip, so the run needs two slip
        ' numbers, and 501 is already taken.
        OnUi(Sub() gintMAX仕入伝票行 = 1)
        Exec("alter sequence KAKUDOUP_SEQ restart with 500")
        Exec("insert into KAKUDOUP_H (KAISYA, SDATE, GRUP, TENPO, KUBN, DENP) values (1, 20261216, 0, 10, 1, 501)")
        Product(4901, 5, 1000, esdate:=2)
        Product(4902, 5, 1000, esdate:=1)
        ' This Check runs inside the same session, so the second F12 below meets the state left by
        ' the failure.
        RunApp(Up, F12("10", "2026/12/16"), Answer("OK"),
               Check(Sub()
                         Assert.Equal("格下伝票作成に失敗しました。", Messages(1))
                         Assert.Equal(501, Rows("select DENP from KAKUDOUP_H").Single()(0))
                         Assert.Empty(Rows("select * from KAKUDOUP_M"))
                         ' Removing the blocking header lets the second F12 in this same session
                         ' succeed.
                         Exec("delete from KAKUDOUP_H")
                     End Sub),
               F12("10", "2026/12/16"), Reported, ReportKey(Keys.F1), Function() Report() Is Nothing, Key(FGK_END))
        ' The numbers drawn by the failed run are not handed out again.
        Assert.Equal({502, 503}, Rows("select DENP from KAKUDOUP_H order by DENP").Select(Function(r) CInt(r(0))))
    End Sub
End Class
