Imports Oracle.DataAccess.Client

Namespace clsSNAME

    ''' <summary>その他名称 SNAME</summary>
    Public Class mclsSNAME

        Public Structure Data
            Public mintKAISYA As Integer
            Public mintMAIN As Integer
            Public mlngSUB As Long
            Public mdecVALUE1 As Decimal
            Public mdecVALUE2 As Decimal
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        ''' <summary>
        ''' One element is created up front, so fncその他名_get can be used without resizing the array.
        ''' </summary>
        Public mudtSNAME() As Data = New Data(0) {}
        ''' <summary>
        ''' Only fncSQL_DataTable_Index_Get uses this field. fncその他名_get takes the company from
        ''' element 0.
        ''' </summary>
        Public mintKaisya As Integer

        ''' <summary>mudtSNAME(0)の会社・MAIN・SUBの行を読む。有ればTrue</summary>
        Public Function fncその他名_get() As Boolean
            Dim dt As New DataTable
            With mudtSNAME(0)
                ' nvl turns NULL values into 0. A database error and a missing row both return
                ' False and leave VALUE1 and VALUE2 unchanged.
                If Not clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dt, "select nvl(VALUE1,0) as V1, nvl(VALUE2,0) as V2 from SNAME where KAISYA = :P0 and MAIN = :P1 and SUB = :P2", .mintKAISYA, .mintMAIN, .mlngSUB) OrElse dt.Rows.Count = 0 Then Return False
                .mdecVALUE1 = dt.Rows(0)("V1")
                .mdecVALUE2 = dt.Rows(0)("V2")
            End With
            Return True
        End Function

        ''' <summary>mintKaisyaの全行のMAIN,SUB,NMをdtへ</summary>
        Public Function fncSQL_DataTable_Index_Get(dt As DataTable) As Boolean
            ' A NULL name comes back as a single space.
            Return clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dt, "select MAIN, SUB, nvl(NM,' ') as NM from SNAME where KAISYA = :P0", mintKaisya)
        End Function

        Public Sub subDispose()
            '保持する資源は無い
        End Sub

    End Class

End Namespace
