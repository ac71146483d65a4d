Imports Oracle.DataAccess.Client

Namespace clsTANTO

    ''' <summary>担当者 TANTO</summary>
    Public Class mclsTANTO

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mintKAISYA As Integer
        Public mlngCD As Long
        Public mstrTANTO_Name As String = ""

        ''' <summary>担当者が有ればTrue、名称はmstrTANTO_Name</summary>
        Public Function fncTANTO_Check() As Boolean
            Dim dt As New DataTable
            ' The name is cleared first so that a False result always leaves it empty, whatever an
            ' earlier call found.
            mstrTANTO_Name = ""
            ' Only the first matching row is read. KAISYA and CD are passed as :P0 and :P1.
            If Not clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dt, "select NM from TANTO where KAISYA = :P0 and CD = :P1", mintKAISYA, mlngCD) OrElse dt.Rows.Count = 0 Then Return False
            mstrTANTO_Name = dt.Rows(0)("NM").ToString
            Return True
        End Function

    End Class

End Namespace
