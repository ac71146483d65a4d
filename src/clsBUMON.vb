Imports Oracle.DataAccess.Client

Namespace clsBUMON

    ''' <summary>部門 BUMON</summary>
    Public Class mclsBUMON

        Public Structure Data
            Public mintKAISYA As Integer
            Public mintCD As Integer
            Public mintTAXNO As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtBUMON() As Data

        ''' <summary>mudtBUMON(0)の部門を読む。有ればTrue</summary>
        Public Function fnc部門_get() As Boolean
            Dim dt As New DataTable
            ' The lookup keys and the result both use element 0, so the caller must set mintKAISYA
            ' and mintCD there first.
            With mudtBUMON(0)
                ' A database error and a missing row both return False, and in either case
                ' mintTAXNO keeps its old value.
                If Not clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dt, "select TAXNO from BUMON where KAISYA = :P0 and CD = :P1", .mintKAISYA, .mintCD) OrElse dt.Rows.Count = 0 Then Return False
                .mintTAXNO = dt.Rows(0)("TAXNO")
            End With
            Return True
        End Function

    End Class

End Namespace
