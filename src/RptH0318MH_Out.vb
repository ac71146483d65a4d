''' <summary>
''' The result list of a run, over a List(Of ReportViewModel). For each run of consecutive rows of one
''' GroupType: the group title, the column heads Header1-Header3, then Detail1-Detail3 of each row.
''' </summary>
Public Class RptH0318MH_Out
    Inherits GrapeCity.ActiveReports.SectionReport

    Private Shared ReadOnly Columns As Single() = {0.8F, 2.6F, 4.2F}
    Private ReadOnly titleFont As New Font("IPAGothic", 12, FontStyle.Bold)
    Private ReadOnly textFont As New Font("IPAGothic", 10)

    Protected Overrides Sub DrawRow(row As Object, previous As Object)
        Dim r = DirectCast(row, ReportViewModel)
        Dim p = DirectCast(previous, ReportViewModel)
        If p Is Nothing OrElse p.GroupType <> r.GroupType Then
            If p IsNot Nothing Then AddLine(textFont, {})
            AddLine(titleFont, {0.6F}, r.GroupTitle)
            AddLine(textFont, Columns, r.Header1, r.Header2, r.Header3)
        End If
        AddLine(textFont, Columns, r.Detail1, r.Detail2, r.Detail3)
    End Sub
End Class
