Imports System.Reflection
Imports System.Threading
Imports Oracle.DataAccess.Client

''' <summary>
''' Runs the program as its Sub Main does and drives it like a user: each step is tried on every tick of a
''' WinForms timer until it returns True. Steps that start the program's work post it, so the timer keeps
''' ticking while the program shows its message boxes and dialogs.
''' </summary>
Friend Module Driver
    Public ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Public ReadOnly IniFile As String = Dir & "/INI/初期設定.xml"
    Public ReadOnly DefFile As String = Dir & "/INI/H0318MH_格下伝票作成.xml"
    Public ReadOnly SJIS As Text.Encoding = Text.Encoding.GetEncoding("Shift_JIS")
    ''' <summary>The texts of the message boxes that the steps answered, in order.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private mCnn As OracleConnection
    Private ReadOnly mWork As New Concurrent.BlockingCollection(Of Action)
    Private mUi As Thread
    Private mPoster As Control

    ' ---------------- database ----------------
    Private Function Cnn() As OracleConnection
        If mCnn Is Nothing Then
            mCnn = New OracleConnection("User Id=h0318mh;Password=h0318mh;Data Source=127.0.0.1:3306/H0318MH")
            mCnn.Open()
        End If
        Return mCnn
    End Function

    Public Sub Exec(sql As String, ParamArray v() As Object)
        Using cmd = clsCommDB.mclsCommDB.FncCommand(Cnn(), sql, v)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Function Rows(sql As String, ParamArray v() As Object) As DataRow()
        Dim dt As New DataTable
        Assert.True(clsCommDB.mclsCommDB.FncSQL_DataTable(Cnn(), dt, sql, v), sql)
        Return dt.Select()
    End Function

    Public Sub Store(cd As Integer)
        Exec("insert into TENPO (KAISYA, CD, NM) values (1, :P0, 'Store')", cd)
    End Sub

    Public Sub Bumon(cd As Integer, taxNo As Integer)
        Exec("insert into BUMON (KAISYA, CD, NM, TAXNO) values (1, :P0, 'Dept', :P1)", cd, taxNo)
    End Sub

    ''' <summary>A product of store 10, season 1.</summary>
    Public Sub Product(cd As Long, bumon As Integer, sdkin As Decimal, Optional budumi As Decimal = 0, Optional teika As Decimal = 0,
                       Optional ukin As Decimal = 0, Optional ukins As Decimal = 0, Optional dkin As Decimal = 0,
                       Optional esdate As Integer = 0, Optional tenpo As Integer = 10, Optional deldate As Integer = 0, Optional colono As Integer = 0)
        Exec("insert into SYOHN (KAISYA, TENPO, CD, NM, BUMON, KISETU, SDKIN, BUDUMI_KIN, TEIKA, UKIN, UKINS, DKIN, ESDATE, DELDATE, COLONO, ZKOSU) " &
             "values (1, :P0, :P1, :P2, :P3, 1, :P4, :P5, :P6, :P7, :P8, :P9, :P10, :P11, :P12, 2)",
             tenpo, cd, "品" & cd, bumon, sdkin, budumi, teika, ukin, ukins, dkin, esdate, deldate, colono)
    End Sub

    Public Sub Setting(subNo As Long, value1 As Decimal, Optional value2 As Decimal = 0)
        Exec("insert into SNAME (KAISYA, MAIN, SUB, NM, VALUE1, VALUE2) values (1, 999, :P0, 'Setting', :P1, :P2)", subNo, value1, value2)
    End Sub

    ''' <summary>A fresh start: no user rows but store 10 and department 5, the shipped settings, no screen definition.</summary>
    Public Sub Fresh()
        For Each t In {"TENPO", "BUMON", "MAKER", "TANTO", "SYOHN", "SNAME", "KAKUDOUP_H", "KAKUDOUP_M"}
            Exec("delete from " & t)
        Next
        Exec("delete from TAXMF where CD <> 1")
        Exec("update TAXMF set ZDATE = 20191001, RITU1 = 10, RITU2 = 8")
        Exec("update SYSTM set SIRLOCK = 20260101, HASU = 0")
        Exec("update MSGMF set MSG = '未登録' where NO = 87")
        Store(10)
        Bumon(5, 1)
        IO.File.Copy(Dir & "/初期設定.orig.xml", IniFile, True)
        IO.File.Delete(DefFile)
        Messages.Clear()
        OnUi(Sub() gintMAX仕入伝票行 = 9999)
    End Sub

    ' ---------------- running the program ----------------
    ''' <summary>Runs a on the one thread that owns every form of the program.</summary>
    Public Sub OnUi(a As Action)
        If mUi Is Nothing Then
            mUi = New Thread(Sub()
                                 For Each w In mWork.GetConsumingEnumerable()
                                     w()
                                 Next
                             End Sub) With {.IsBackground = True}
            mUi.SetApartmentState(ApartmentState.STA)
            mUi.Start()
        End If
        Dim err As Exception = Nothing
        Using done As New ManualResetEventSlim()
            mWork.Add(Sub()
                          Try
                              a()
                          Catch ex As Exception
                              err = ex
                          Finally
                              done.Set()
                          End Try
                      End Sub)
            done.Wait()
        End Using
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>Starts the program (mFrmH0318MH.Main) and runs the steps (Func(Of Boolean) or lists of them) until it ends.</summary>
    Public Sub RunApp(ParamArray steps() As Object)
        OnUi(Sub() Drive(steps, Nothing))
    End Sub

    ''' <summary>
    ''' Runs the program on a thread of its own until the steps are done and its forms are closed. Under Mono the loop
    ''' of Sub Main goes on when its form closes in Load, so that thread is left behind. A failed step is thrown here.
    ''' </summary>
    Public Sub RunAppAside(ParamArray steps() As Object)
        Dim err As Exception = Nothing
        Dim closed As New ManualResetEventSlim()
        ' The first call tells the outcome: the steps done and the forms closed, the program ended, or a failure.
        Dim ended As Action(Of Exception) = Sub(ex)
                                                If Not closed.IsSet Then err = ex : closed.Set()
                                            End Sub
        Dim th As New Thread(Sub()
                                 Try
                                     Drive(steps, ended)
                                     ended(Nothing)
                                 Catch ex As Exception
                                     ended(ex)
                                 End Try
                             End Sub) With {.IsBackground = True}
        th.SetApartmentState(ApartmentState.STA)
        th.Start()
        Assert.True(closed.Wait(30000), "the program did not close")
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    Private Sub Drive(steps() As Object, ended As Action(Of Exception))
        Dim q As New Queue(Of Func(Of Boolean))
        For Each s In steps
            If TypeOf s Is [Delegate] Then q.Enqueue(Function() s.DynamicInvoke()) Else For Each x In s : q.Enqueue(x) : Next
        Next
        Dim total = q.Count
        mPoster = New Control() : mPoster.CreateControl()   ' on the thread that runs the program, where Act posts its work
        ' What a new process of the program would start with.
        gdtbSname = New DataTable
        gFrmプリント範囲 = New Frmプリント範囲.mFrmプリント範囲()
        GetType(ModH0318MH_Main).GetField("_TaxCache", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, Nothing)
        Dim err As Exception = Nothing
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Try
                                   If q.Count > 0 AndAlso q.Peek()() Then q.Dequeue() : sw.Restart()
                                   If q.Count > 0 AndAlso sw.Elapsed.TotalSeconds > 20 Then Throw New TimeoutException("step " & (total - q.Count + 1) & " did not come to pass")
                                   If ended IsNot Nothing AndAlso q.Count = 0 AndAlso Application.OpenForms.Cast(Of Form).All(Function(f) f.IsDisposed OrElse Not f.Visible) Then
                                       t.Stop()
                                       ended(err)
                                   End If
                               Catch ex As Exception
                                   If err Is Nothing Then err = ex
                                   q.Clear()
                               End Try
                               ' After a failure, every form the program still opens is closed too.
                               If err IsNot Nothing Then
                                   For Each f In Application.OpenForms.Cast(Of Form).Reverse().ToList()
                                       f.Close()
                                   Next
                               End If
                           End Sub
        t.Start()
        mFrmH0318MH.Main()
        t.Dispose()
        ' Dispose and finalize the program's forms now: under Mono a form finalized at exit, laying out its owner after
        ' GDI+ is gone, kills the process.
        gFrmプリント範囲.Dispose()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
        If q.Count > 0 Then Throw New Exception("the program ended before step " & (total - q.Count + 1))
    End Sub

    ' ---------------- steps ----------------
    ''' <summary>The condition screen is up with its initial values.</summary>
    Public ReadOnly Up As Func(Of Boolean) = Function() gFrmプリント範囲.Visible AndAlso gFrmプリント範囲.txtレジFrom.Text <> ""

    ''' <summary>Posts a (the program's own work, which may show dialogs) to the message loop.</summary>
    Public Function Act(a As Action) As Func(Of Boolean)
        Return Function()
                   mPoster.BeginInvoke(a)
                   Return True
               End Function
    End Function

    ''' <summary>Checks at once, in the tick.</summary>
    Public Function Check(a As Action) As Func(Of Boolean)
        Return Function()
                   a()
                   Return True
               End Function
    End Function

    Public Function Key(n As Integer) As Func(Of Boolean)
        Return Act(Sub() gFrmプリント範囲.CntFP.cntFkey_Down_Chk(n))
    End Function

    ''' <summary>Waits ms, then fails if a dialog of the program is open.</summary>
    Public Function Quiet(ms As Integer) As Func(Of Boolean)
        Dim sw As Diagnostics.Stopwatch = Nothing
        Return Function()
                   If sw Is Nothing Then sw = Diagnostics.Stopwatch.StartNew()
                   If sw.ElapsedMilliseconds < ms Then Return False
                   Assert.Empty(Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible AndAlso f.Modal AndAlso f IsNot gFrmプリント範囲))
                   Return True
               End Function
    End Function

    ''' <summary>Clicks the button of the open dialog (a message box, an input box, the password form, a print
    ''' dialog) whose text is button, after typing input into its text box; the dialog's text goes to Messages.</summary>
    Public Function Answer(button As String, Optional input As String = Nothing) As Func(Of Boolean)
        Return Function()
                   For Each f In Application.OpenForms.Cast(Of Form).Reverse()
                       If Not f.Visible Then Continue For
                       Dim b = f.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text = button)
                       If b Is Nothing Then Continue For
                       If input IsNot Nothing Then f.Controls.OfType(Of TextBox).First().Text = input
                       Dim fi = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                       Messages.Add(If(fi Is Nothing, f.Text, CStr(fi.GetValue(f))))
                       b.PerformClick()
                       Return True
                   Next
                   Return False
               End Function
    End Function

    ''' <summary>Sets the condition boxes.</summary>
    Public Function Conditions(store As String, sdate As String, Optional rate As String = "50.00") As Func(Of Boolean)
        Return Act(Sub()
                       With gFrmプリント範囲
                           .txt店舗From.Text = store
                           .txt日付From.Text = sdate
                           .txtレジFrom.Text = rate
                       End With
                   End Sub)
    End Function

    ''' <summary>Sets the condition boxes and presses F12, answering Yes to the confirmation.</summary>
    Public Function F12(store As String, sdate As String, Optional rate As String = "50.00") As Func(Of Boolean)()
        Return {Conditions(store, sdate, rate), Key(FGK_PRINT), Answer("Yes")}
    End Function

    ''' <summary>The open result report.</summary>
    Public Function Report() As mFrmRptPrint
        Return Application.OpenForms.OfType(Of mFrmRptPrint).FirstOrDefault()
    End Function

    ''' <summary>The report is shown with its pages laid out.</summary>
    Public ReadOnly Reported As Func(Of Boolean) = Function() Report() IsNot Nothing AndAlso Report().Visible AndAlso Report().Viewer1.Document.Pages.Count > 0

    ''' <summary>Every text of the report's pages, one line per row.</summary>
    Public Function ReportText() As String
        Return String.Join(vbLf, Report().Viewer1.Document.Pages.SelectMany(
            Function(p) p.Items.GroupBy(Function(i) i.Y).Select(Function(g) String.Join(" ", g.Select(Function(i) i.Text.Trim())))))
    End Function

    ''' <summary>Presses a key on the report's viewer.</summary>
    Public Function ReportKey(k As Keys) As Func(Of Boolean)
        Return Act(Sub() GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Report().Viewer1, {New KeyEventArgs(k)}))
    End Function
End Module
