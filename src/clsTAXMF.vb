Imports Oracle.DataAccess.Client

Namespace clsTAXMF

    ''' <summary>消費税マスタ TAXMF</summary>
    Public Class mclsTAXMF

        Public Structure Data
            Public mintKAISYA As Integer
            Public mintCD As Integer
            Public mintZDATE As Integer
            Public mdecRITU1 As Decimal
            Public mdecRITU2 As Decimal
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtTAXMF() As Data
        ''' <summary>
        ''' mintKAISYA and mintCD are the inputs that select the row. mintZDATE, mdecRITU1 and
        ''' mdecRITU2 are the outputs that fncTAXMF_Check fills.
        ''' </summary>
        Public mintKAISYA As Integer
        Public mintCD As Integer
        Public mintZDATE As Integer
        Public mdecRITU1 As Decimal
        Public mdecRITU2 As Decimal

        ''' <summary>mintKAISYA,mintCDの税率を読む。有ればTrue</summary>
        Public Function fncTAXMF_Check() As Boolean
            Dim dt As New DataTable
            ' On False the outputs are not reset, so they still hold the previous call's values.
            ' Check the return value before using them.
            If Not clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dt, "select ZDATE, RITU1, RITU2 from TAXMF where KAISYA = :P0 and CD = :P1", mintKAISYA, mintCD) OrElse dt.Rows.Count = 0 Then Return False
            ' Columns are converted implicitly, so a NULL in ZDATE, RITU1 or RITU2 throws instead
            ' of returning False.
            mintZDATE = dt.Rows(0)("ZDATE")
            mdecRITU1 = dt.Rows(0)("RITU1")
            mdecRITU2 = dt.Rows(0)("RITU2")
            Return True
        End Function

    End Class

End Namespace
