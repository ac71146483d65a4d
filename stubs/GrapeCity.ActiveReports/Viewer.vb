' Stands in for the reporting library's viewer (GrapeCity ActiveReports): a plain stand-in.
Imports System.Drawing
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports.Document

Namespace GrapeCity.Viewer.Common.Model
    Public Enum ViewType
        Normal
    End Enum
End Namespace

Namespace GrapeCity.ActiveReports.Viewer.Win

    ''' <summary>
    ''' A ToolStrip across the top, and below it the document's pages one under another, scrolling.
    ''' Key presses in the page area come out as the Viewer's own KeyDown.
    ''' </summary>
    Public Class Viewer
        Inherits UserControl

        Private ReadOnly area As PageArea
        Private doc As SectionDocument

        Public ReadOnly Property Toolbar As New ViewerToolbar
        Public ReadOnly Property ReportViewer As ReportView
        Public ReadOnly Property TableOfContents As New TableOfContentsPane

        Public Sub New()
            ReportViewer = New ReportView(Me)
            area = New PageArea(Me)
            Controls.Add(area)
            Controls.Add(Toolbar.ToolStrip)
        End Sub

        ''' <summary>The document shown; setting it, or Run filling it, redraws.</summary>
        Public Property Document As SectionDocument
            Get
                Return doc
            End Get
            Set(value As SectionDocument)
                If doc IsNot Nothing Then RemoveHandler doc.Changed, AddressOf DocumentChanged
                doc = value
                If doc IsNot Nothing Then AddHandler doc.Changed, AddressOf DocumentChanged
                area.Redraw()
            End Set
        End Property

        Private Sub DocumentChanged(sender As Object, e As EventArgs)
            area.Redraw()
        End Sub

        Friend Sub Redraw()
            area.Redraw()
        End Sub

        Friend Sub ForwardKeyDown(e As KeyEventArgs)
            OnKeyDown(e)
        End Sub
    End Class

    Public Class ViewerToolbar
        Public ReadOnly Property ToolStrip As New ToolStrip With {.Dock = DockStyle.Top}
    End Class

    ''' <summary>
    ''' This stub only stores Text and Width and draws no contents pane, unlike the ActiveReports
    ''' viewer, which shows its table of contents in a side pane.
    ''' </summary>
    Public Class TableOfContentsPane
        Public Property Text As String
        Public Property Width As Integer
    End Class

    ''' <summary>How the pages are shown; a new Zoom redraws them.</summary>
    Public Class ReportView
        Private ReadOnly owner As Viewer
        Private zoomValue As Single = 1

        Friend Sub New(owner As Viewer)
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' This stub only stores CurrentPage, MultiplePageCols and MultiplePageRows and always
        ''' paints the pages in one column from the top. The ActiveReports viewer moves to
        ''' CurrentPage and can lay pages out in several columns and rows.
        ''' </summary>
        Public Property CurrentPage As Integer
        Public Property MultiplePageCols As Integer
        Public Property MultiplePageRows As Integer
        Public Property ViewType As Global.GrapeCity.Viewer.Common.Model.ViewType

        Public Property Zoom As Single
            Get
                Return zoomValue
            End Get
            Set(value As Single)
                If value = zoomValue Then Return
                zoomValue = value
                owner.Redraw()
            End Set
        End Property
    End Class

    ''' <summary>The focusable, scrolling area that paints the pages at 96 pixels per inch times Zoom.</summary>
    Friend Class PageArea
        Inherits Panel
        Const Gap As Integer = 10, Dpi As Single = 96
        Private ReadOnly owner As Viewer

        Sub New(owner As Viewer)
            Me.owner = owner
            Dock = DockStyle.Fill
            AutoScroll = True
            BackColor = Color.DimGray
            DoubleBuffered = True
            TabStop = True
            SetStyle(ControlStyles.Selectable Or ControlStyles.ResizeRedraw, True)
        End Sub

        Private Function PageSize() As Size
            Dim z = owner.ReportViewer.Zoom
            Return New Size(CInt(Page.Width * Dpi * z), CInt(Page.Height * Dpi * z))
        End Function

        Friend Sub Redraw()
            Dim n = If(owner.Document Is Nothing, 0, owner.Document.Pages.Count)
            Dim s = PageSize()
            AutoScrollMinSize = New Size(s.Width + 2 * Gap, n * (s.Height + Gap) + Gap)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If owner.Document Is Nothing Then Return
            Dim g = e.Graphics, s = PageSize(), z = owner.ReportViewer.Zoom
            For i = 0 To owner.Document.Pages.Count - 1
                Dim x = Gap + AutoScrollPosition.X, y = Gap + i * (s.Height + Gap) + AutoScrollPosition.Y
                g.FillRectangle(Brushes.White, x, y, s.Width, s.Height)
                owner.Document.Pages(i).Draw(g, x, y, Dpi * z)
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            owner.ForwardKeyDown(e)
        End Sub
    End Class

End Namespace
