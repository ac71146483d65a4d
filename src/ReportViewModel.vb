' Plain data holder for one report row: a group type and title, three header texts and three
' detail texts, with no logic.
Option Explicit On 
Option Strict On


Public Class ReportViewModel
    Public Property GroupType As Integer
    Public Property GroupTitle As String
    Public Property Header1 As String
    Public Property Header2 As String
    Public Property Header3 As String
    Public Property Detail1 As String
    Public Property Detail2 As String
    Public Property Detail3 As String
End Class
