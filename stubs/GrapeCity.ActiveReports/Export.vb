' Stands in for the reporting library's printing and PDF export (GrapeCity ActiveReports): a plain stand-in.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports.Document

Namespace GrapeCity.ActiveReports

    Public Module PrintExtension
        ''' <summary>
        ''' Prints the pages through document.Printer, after a PrintDialog when showPrintDialog; False when
        ''' that is cancelled. showProgress and usePrintingThread change nothing here.
        ''' </summary>
        Public Function Print(document As SectionDocument, showPrintDialog As Boolean, showProgress As Boolean, usePrintingThread As Boolean) As Boolean
            If showPrintDialog Then
                Using dlg As New PrintDialog With {.Document = document.Printer}
                    If dlg.ShowDialog() <> DialogResult.OK Then Return False
                End Using
            End If
            document.Printer.Print()
            Return True
        End Function
    End Module

End Namespace

Namespace GrapeCity.ActiveReports.Export.Pdf.Section

    <Flags>
    Public Enum PdfPermissions
        AllowPrint = 1
        AllowModify = 2
        AllowCopy = 4
        AllowModifyAnnotations = 8
        AllowFillIn = 16
        AllowAccessibleReaders = 32
        AllowAssembly = 64
    End Enum

    ''' <summary>Kept as set; the file is written without encryption.</summary>
    Public Class PdfSecurity
        Public Property Permissions As PdfPermissions
    End Class

    ''' <summary>Writes a document as a PDF: each page as one JPEG image drawn at 150 dpi.</summary>
    Public Class PdfExport
        Inherits System.ComponentModel.Component
        Public ReadOnly Property Security As New PdfSecurity

        ''' <summary>
        ''' This stub draws each page as a 150 dpi JPEG, so the resulting PDF has no selectable or
        ''' searchable text. ActiveReports' own PdfExport writes report text as PDF text.
        ''' </summary>
        Public Sub Export(document As SectionDocument, fileName As String)
            Const Dpi As Integer = 150
            Dim inv = CultureInfo.InvariantCulture
            Dim w = (Page.Width * 72).ToString("0.##", inv), h = (Page.Height * 72).ToString("0.##", inv)
            Dim pw = CInt(Page.Width * Dpi), ph = CInt(Page.Height * Dpi)
            Dim n = document.Pages.Count
            Dim offsets As New List(Of Long)
            Using fs As New FileStream(fileName, FileMode.Create)
                Dim put = Sub(s As String)
                              Dim b = System.Text.Encoding.ASCII.GetBytes(s)
                              fs.Write(b, 0, b.Length)
                          End Sub
                Dim kids = ""
                For i = 0 To n - 1
                    kids &= (3 + 3 * i) & " 0 R "
                Next
                put("%PDF-1.4" & vbLf)
                offsets.Add(fs.Position) : put("1 0 obj << /Type /Catalog /Pages 2 0 R >> endobj" & vbLf)
                offsets.Add(fs.Position) : put($"2 0 obj << /Type /Pages /Kids [{kids}] /Count {n} >> endobj" & vbLf)
                For i = 0 To n - 1
                    Dim k = 3 + 3 * i, jpeg As Byte()
                    Using bmp = document.Pages(i).ToBitmap(Dpi), ms As New MemoryStream
                        bmp.Save(ms, ImageFormat.Jpeg)
                        jpeg = ms.ToArray()
                    End Using
                    Dim content = $"q {w} 0 0 {h} 0 0 cm /Im0 Do Q"
                    offsets.Add(fs.Position)
                    put($"{k} 0 obj << /Type /Page /Parent 2 0 R /MediaBox [0 0 {w} {h}] /Resources << /XObject << /Im0 {k + 2} 0 R >> >> /Contents {k + 1} 0 R >> endobj" & vbLf)
                    offsets.Add(fs.Position)
                    put($"{k + 1} 0 obj << /Length {content.Length} >> stream" & vbLf & content & vbLf & "endstream endobj" & vbLf)
                    offsets.Add(fs.Position)
                    put($"{k + 2} 0 obj << /Type /XObject /Subtype /Image /Width {pw} /Height {ph} /ColorSpace /DeviceRGB /BitsPerComponent 8 /Filter /DCTDecode /Length {jpeg.Length} >> stream" & vbLf)
                    fs.Write(jpeg, 0, jpeg.Length)
                    put(vbLf & "endstream endobj" & vbLf)
                Next
                Dim xref = fs.Position
                put($"xref" & vbLf & $"0 {offsets.Count + 1}" & vbLf & "0000000000 65535 f " & vbLf)
                For Each o In offsets
                    put(o.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                put($"trailer << /Size {offsets.Count + 1} /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            End Using
        End Sub
    End Class

End Namespace
