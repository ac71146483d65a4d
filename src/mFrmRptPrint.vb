' Previews, prints or exports to PDF the RptH0318MH_Out report built from DataSource, and the
' global gintPrintType chooses the mode at load. Every mode writes a log line. The toolbar buttons
' and the F1/F9 keys share one print routine, which closes the form after a confirmed print.
' Option Compare Text makes the string comparisons below case-insensitive.
Option Compare Text

Imports GrapeCity

Public Class mFrmRptPrint

    Const mstrPGMID As String = "mFrmRptPrint"

    ''' <summary>
    ''' Rows for the report; set this before the form loads, because each mode copies it into a new
    ''' report instance.
    ''' </summary>
    Public Property DataSource As List(Of ReportViewModel)

    ''' <summary>
    ''' Runs on every invalidation, including each Me.Refresh below, so size, viewer dimensions and
    ''' zoom are applied again each time; a PintStartPosition other than 0 or 1 leaves StartPosition
    ''' unchanged.
    ''' </summary>
    Private Sub mFrmRptPrint_Invalidated(sender As Object, e As System.Windows.Forms.InvalidateEventArgs) Handles Me.Invalidated
        With gobj画面
            .Pint画面解像度 = gobjCommDB.Xml初期設定.Xml画面解像度
            .sub画面Check()
            'Form
            Select Case .PintStartPosition
                Case 0
                    StartPosition = FormStartPosition.CenterScreen  'デフォルト
                Case 1
                    StartPosition = FormStartPosition.Manual        '左上指定
                    Me.Location = New Point(0, 0)
                Case Else

            End Select

            Me.Size = New System.Drawing.Size(.PintFrmWidth, .PintFrmHeight)
            'Viewer
            Viewer1.Height = .PintVewHeight
            Viewer1.Width = .PintVewWidth
            Viewer1.ReportViewer.Zoom = Convert.ToSingle(gobj画面.PdecZoom)

        End With
    End Sub

    Private Sub mFrmRptPrint_get_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        gobjCommDB.pfcGetSysdate()
        gobjCommDB.pfcGetPrintSEQ_999()

        '-------------------------------------
        ' プレビュー
        '------------------------------------
        Select Case gintPrintType
            Case 1        '通常の印刷
                ' The thread only calls Viewer1.Invoke, so subCreateRun itself runs on the UI
                ' thread once that thread can process the call, not inside Load.
                Dim thd As New Threading.Thread(New Threading.ThreadStart(AddressOf Thread1))
                thd.IsBackground = True
                '注意：必要があれば、以下のメソッドを呼び出す。
                thd.SetApartmentState(Threading.ApartmentState.STA)
                thd.Start()

                ' The title loses its full-width and half-width spaces, and the sequence is
                ' zero-padded to eight digits, so 123 becomes 00000123.
                gobjCommDB.psbログ出力("mFrmRptPrint," &
                                       Replace(Replace(gHeaderTitle, "　", ""), " ", "") &
                                       "プレビュー ,文書管理連番 :" &
                                       Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " &
                                       Format(gFrmプリント範囲.glngIni担当者, "####0"))

            Case 2         ' 即印字時
                Dim rpt As New RptH0318MH_Out
                rpt.DataSource = DataSource
                Dim flg As Boolean = False
                Viewer1.Document = rpt.Document   '' 印刷指示の後、印刷ダイアログで固まるため先に呼ぶ

                ' A non-blank gstrPrinterNm overrides the INI printer; a blank one keeps the INI
                ' value.
                If gstrPrinterNm.Trim = "" Then
                Else
                    gstrIniプリンター = gstrPrinterNm
                End If

                '印刷先プリンター名（strプリンター名）が存在しない時は、一番最初のプリンター選択後印刷
                If gstrIniプリンター = "" Or gstrIniプリンター = "NON" Then
                    rpt.Run(False)
                    ActiveReports.PrintExtension.Print(rpt.Document, True, True, False)
                Else
                    ' Compares the configured name with each installed printer, ignoring case; the
                    ' first match becomes the document's printer and is printed with all flags
                    ' False, and flg records the match.
                    For Each rptプリンタ名 As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                        If rptプリンタ名 = gstrIniプリンター Then
                            rpt.Document.Printer.PrinterName = gstrIniプリンター
                            rpt.Run(False)
                            ActiveReports.PrintExtension.Print(rpt.Document, False, False, False)
                            flg = True
                            Exit For
                        Else
                        End If
                    Next

                    '存在しない場合（DEFAULTの場合）、OKならそのまま印刷
                    If flg = False Then
                        rpt.Run(False)
                        ActiveReports.PrintExtension.Print(rpt.Document, True, True, False)
                    End If

                End If
                ' The log line below is still written after Close, since the handler runs on to
                ' its end.
                Me.Close()

                gobjCommDB.psbログ出力("mFrmRptPrint," &
                                        Replace(Replace(gHeaderTitle, "　", ""), " ", "") &
                                        "即印字 ,文書管理連番 :" &
                                        Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " &
                                        Format(gFrmプリント範囲.glngIni担当者, "####0"))

            Case 3     ' ＰＤＦ出力
                Dim rpt As New RptH0318MH_Out
                rpt.DataSource = DataSource
                Viewer1.Document = rpt.Document   '' 印刷指示の後、印刷ダイアログで固まるため先に呼ぶ
                rpt.Run()
                ' Run must finish first so the document has pages to export to the path in
                ' mstrCSV_Write_File_Name.
                PdfExport1.Export(rpt.Document, gobjCommDB.mstrCSV_Write_File_Name)

                Me.Close()

                gobjCommDB.psbログ出力("mFrmRptPrint," &
                                        Replace(Replace(gHeaderTitle, "　", ""), " ", "") &
                                        "ＰＤＦ ,文書管理連番 :" &
                                        Format(gobjCommDB.mintPrintSEQ_999, "00000000") & ",担当者 : " &
                                        Format(gFrmプリント範囲.glngIni担当者, "####0"))

        End Select


    End Sub

    Private Sub Thread1()
        Viewer1.Invoke(New CreatereportDelegate(AddressOf subCreateRun))
    End Sub

    Private Sub subCreateRun()
        Dim rpt As New RptH0318MH_Out
        rpt.DataSource = DataSource
        Viewer1.Document = rpt.Document   '' 印刷指示の後、印刷ダイアログで固まるため先に呼ぶ

        ' Any value other than 1 takes the parameterless Run call.
        If gintIniTotalPage = 1 Then
            rpt.Run(True)   'ページ指定で１ページのみ印刷
        Else
            rpt.Run()      '通常印刷
        End If

    End Sub

    ''' <summary>
    ''' Parameterless delegate matching subCreateRun, which Thread1 uses to hand the report run to
    ''' the viewer's thread.
    ''' </summary>
    Delegate Sub CreatereportDelegate()

    Private Sub rptmFrmRptPrint_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        With Me
            .StartPosition = FormStartPosition.CenterScreen 'フォーム
            .MaximizeBox = False                            '最大化ボタン 　 Trueで表示（初期値）　Falseで非表示
            .MinimizeBox = False                            '最小化ボタン 　 Trueで表示（初期値）　Falseで非表示
            .FormBorderStyle = FormBorderStyle.Fixed3D      'コントロールボックス
            .BringToFront()
        End With

        ' btn2 is added before btn1, so Print sits left of Exit on the viewer toolbar.
        With Viewer1.Toolbar.ToolStrip
            '印刷ボタン・終了ボタンを追加 
            .Items.Add(btn2)
            .Items.Add(btn1)
        End With
        ' Refresh raises Invalidated, which applies the configured sizes again.
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' WithEvents lets the Handles clauses below attach these buttons' Click events.
    ''' </summary>
    Private WithEvents btn1 As New ToolStripButton("F1 終了")
    Private WithEvents btn2 As New ToolStripButton("F9 印刷")

    Private Sub Viewer1_KeyDown(sender As Object, e As KeyEventArgs) Handles Viewer1.KeyDown
        If e.KeyCode = Keys.F1 Then
            Me.Close()
        ElseIf e.KeyCode = Keys.F9 Then
            Call subPRINT_Go()
        End If
    End Sub
    Private Sub btn1_Click(sender As Object, e As EventArgs) Handles btn1.Click
        Me.Close()
    End Sub
    Private Sub btn2_Click(sender As Object, e As EventArgs) Handles btn2.Click
        Call subPRINT_Go()
    End Sub

    Private Sub subPRINT_Go()

        Me.Refresh()
        '印刷ダイアログの表示 
        Dim dlgPrint As New PrintDialog
        dlgPrint.Document = Viewer1.Document.Printer
        dlgPrint.AllowPrintToFile = False
        'ページが印刷できる場合はページ設定 
        If 1 < Viewer1.Document.Pages.Count Then
            dlgPrint.AllowSomePages = True
            dlgPrint.PrinterSettings.PrintRange = System.Drawing.Printing.PrintRange.SomePages
            dlgPrint.PrinterSettings.FromPage = 1
            dlgPrint.PrinterSettings.ToPage = Viewer1.Document.Pages.Count
        End If
        ' Cancelling leaves the form open; on OK the user has already chosen, so printing uses all
        ' flags False and the form then closes.
        If dlgPrint.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            'スプーラにドキュメントを送るまで、しばらく待ち状態にする 
            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()
            '印刷を行う 
            ActiveReports.PrintExtension.Print(Viewer1.Document, False, False, False)
            '印刷が終わったら、待ち状態を元に戻す 
            Me.Cursor = Cursors.Default
            dlgPrint = Nothing
            Me.Close()
        End If
        dlgPrint = Nothing

    End Sub

    ''' <summary>
    ''' Has the PrintEventHandler signature, so it can be attached to a print document's end event
    ''' to close the form.
    ''' </summary>
    Private Sub onEndPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs)

        Me.Close()

    End Sub


End Class
