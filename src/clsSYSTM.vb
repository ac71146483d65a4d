Imports Oracle.DataAccess.Client

Namespace clsSYSTM

    ''' <summary>システム情報 SYSTM</summary>
    Public Class mclsSYSTM

        Public Structure Data
            Public mintKAISYA As Integer
            Public mintHAJIME As Integer    '期首
            Public mintSIME As Integer      '締日
            Public mintHASU As Integer      '端数処理
            Public mstrADDR1 As String
            Public mstrADDR2 As String
            Public mstrNM As String
            Public mstrTEL As String
            Public mintSIRLOCK As Integer   '仕入ロック日
        End Structure

        Public mcnnMate As OracleConnection
        ''' <summary>
        ''' fncシステム_get only reads and fills element 0, so subシステム_Clear_All must run before it.
        ''' Until then the array is Nothing and indexing it throws.
        ''' </summary>
        Public mudtSYSTM() As Data

        Public Sub subシステム_Clear_All()
            ' ReDim without Preserve leaves a single element with every field at its default (0 or
            ' Nothing), so the company code in mintKAISYA must be set again after clearing.
            ReDim mudtSYSTM(0)
        End Sub

        ''' <summary>mudtSYSTM(0).mintKAISYA の行を読む。有ればTrue</summary>
        Public Function fncシステム_get() As Boolean
            Dim dt As New DataTable
            ' The company code comes from mudtSYSTM(0).mintKAISYA as bind parameter :P0. A failed
            ' query and an empty result both return False and leave the other fields as they were.
            If Not clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dt, "select * from SYSTM where KAISYA = :P0", mudtSYSTM(0).mintKAISYA) OrElse dt.Rows.Count = 0 Then Return False
            Dim r As DataRow = dt.Rows(0)
            With mudtSYSTM(0)
                ' The Integer fields are assigned from the raw column values by implicit
                ' conversion, so a NULL in HAJIME, SIME, HASU or SIRLOCK throws. The text columns
                ' go through ToString and become empty instead.
                .mintHAJIME = r("HAJIME")
                .mintSIME = r("SIME")
                .mintHASU = r("HASU")
                .mstrADDR1 = r("ADDR1").ToString
                .mstrADDR2 = r("ADDR2").ToString
                .mstrNM = r("NM").ToString
                .mstrTEL = r("TEL").ToString
                .mintSIRLOCK = r("SIRLOCK")
            End With
            Return True
        End Function

    End Class

End Namespace
