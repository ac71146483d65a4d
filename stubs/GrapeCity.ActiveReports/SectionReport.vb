' Stands in for the reporting library (GrapeCity ActiveReports): a plain stand-in, not a reporting engine.
' A report lays text out at positions (inches) on A4 pages; the document shows, prints and exports them.
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports.Document

Namespace GrapeCity.ActiveReports

    ''' <summary>
    ''' Base of a report. Run calls DrawRow once per row of DataSource; DrawRow adds lines with AddLine,
    ''' and the base starts a new page when a line does not fit.
    ''' </summary>
    Public Class SectionReport
        Const Margin As Single = 0.6F
        Private top As Single

        Public Property DataSource As Object
        Public ReadOnly Property Document As New SectionDocument

        Public Sub Run()
            Run(False)
        End Sub

        ''' <summary>Lays the rows out into Document's pages (at least one page) and redraws its viewer. syncDocument changes nothing here.</summary>
        Public Sub Run(syncDocument As Boolean)
            Document.Pages.Clear()
            NewPage()
            Dim previous As Object = Nothing
            If DataSource IsNot Nothing Then
                For Each row As Object In CType(DataSource, IEnumerable)
                    DrawRow(row, previous)
                    previous = row
                Next
            End If
            Document.RaiseChanged()
        End Sub

        ''' <summary>Draws one row; previous is the row before it (Nothing for the first).</summary>
        Protected Overridable Sub DrawRow(row As Object, previous As Object)
        End Sub

        ''' <summary>Adds one line: texts(i) at lefts(i) inches, in font.</summary>
        Protected Sub AddLine(font As Font, lefts As Single(), ParamArray texts As String())
            Dim height = font.SizeInPoints * 1.6F / 72
            If top + height > Page.Height - Margin Then NewPage()
            Dim items = Document.Pages(Document.Pages.Count - 1).Items
            For i = 0 To texts.Length - 1
                items.Add(New TextItem With {.Text = texts(i), .Font = font, .X = lefts(i), .Y = top})
            Next
            top += height
        End Sub

        Private Sub NewPage()
            Document.Pages.Add(New Page)
            top = Margin
        End Sub
    End Class

End Namespace

Namespace GrapeCity.ActiveReports.Document

    ''' <summary>A laid-out report: its pages, and the PrintDocument that prints them.</summary>
    Public Class SectionDocument
        Public ReadOnly Property Pages As New List(Of Page)
        Public ReadOnly Property Printer As DocumentPrinter
        Friend Event Changed As EventHandler

        Public Sub New()
            Printer = New DocumentPrinter(Me)
        End Sub

        Friend Sub RaiseChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>One A4 page of text items.</summary>
    Public Class Page
        Friend Const Width As Single = 8.27F, Height As Single = 11.69F
        Public ReadOnly Property Items As New List(Of TextItem)

        ''' <summary>Draws the page on g in pixels, its top left at (left, top), at ppi pixels per inch.</summary>
        Friend Sub Draw(g As Graphics, left As Single, top As Single, ppi As Single)
            For Each item In Items
                Using f As New Font(item.Font.FontFamily, item.Font.SizeInPoints * ppi / 72, item.Font.Style, GraphicsUnit.Pixel)
                    g.DrawString(item.Text, f, Brushes.Black, left + item.X * ppi, top + item.Y * ppi)
                End Using
            Next
        End Sub

        ''' <summary>
        ''' The page as an image at ppi pixels per inch. Printing and the PDF draw this image: Mono draws
        ''' text in device units whatever the PageUnit, images in the PageUnit.
        ''' </summary>
        Friend Function ToBitmap(ppi As Single) As Bitmap
            Dim bmp As New Bitmap(CInt(Width * ppi), CInt(Height * ppi))
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                Draw(g, 0, 0, ppi)
            End Using
            Return bmp
        End Function
    End Class

    Public Class TextItem
        Public Property Text As String
        Public Property Font As Font
        Public Property X As Single
        Public Property Y As Single
    End Class

    ''' <summary>Prints the document's pages, or those from FromPage to ToPage when PrintRange is SomePages.</summary>
    Public Class DocumentPrinter
        Inherits PrintDocument
        Private ReadOnly owner As SectionDocument
        Private index, last As Integer

        Friend Sub New(owner As SectionDocument)
            Me.owner = owner
        End Sub

        Public Property PrinterName As String
            Get
                Return PrinterSettings.PrinterName
            End Get
            Set(value As String)
                PrinterSettings.PrinterName = value
            End Set
        End Property

        Protected Overrides Sub OnBeginPrint(e As PrintEventArgs)
            index = 0
            last = owner.Pages.Count - 1
            If PrinterSettings.PrintRange = PrintRange.SomePages Then
                index = PrinterSettings.FromPage - 1
                last = Math.Min(PrinterSettings.ToPage, owner.Pages.Count) - 1
            End If
            e.Cancel = index > last
            MyBase.OnBeginPrint(e)
        End Sub

        Protected Overrides Sub OnPrintPage(e As PrintPageEventArgs)
            MyBase.OnPrintPage(e)
            Using bmp = owner.Pages(index).ToBitmap(150)
                e.Graphics.DrawImage(bmp, 0, 0, Page.Width * 100, Page.Height * 100)   ' a printer's unit: 1/100 inch
            End Using
            index += 1
            e.HasMorePages = index <= last
        End Sub
    End Class

End Namespace
