Imports Oracle.DataAccess.Client

Namespace clsKAKUDOUP

    ''' <summary>格下伝票 KAKUDOUP_H(ヘッダー) / KAKUDOUP_M(明細)</summary>
    Public Class mclsKAKUDOUP

        Public Structure Data_Key
            Public mintKAISYA, mintSDATE, mintGRUP, mintTENPO, mintKUBN, mintDENP As Integer
        End Structure

        Public Structure Data_M
            Public mlngJAN As Long
            Public mintBUMON, mintSIIRE, mintMAKER As Integer
            Public mstrHINBAN, mstrCOLOR, mstrSSIZE As String
            Public mintCOLONO, mintSIZENO, mintKISETU As Integer
            Public mdecKOSU, mdecDKIN_O, mdecDKINS_O, mdecDKIN_N, mdecDKINS_N, mdecDKIN_S As Decimal
            Public mdecUKIN_O, mdecUKINS_O, mdecUKIN_N, mdecUKINS_N, mdecUKIN_S, mdecSUKIN As Decimal
            Public mlngTANTOO As Long
            Public mintITAK, mintTOKUBAI As Integer
            Public mstrJanNM As String
            Public mdecBUDUMI_KIN, mdecSDKIN_O, mdecSDKIN_N, mdecSDKINS_O, mdecSDKINS_N, mdecWARI As Decimal
            Public mintKAKUTEI As Integer
            Public mstrHINKUBNNM, mstrKisetuNM, mstrBumonNM As String    '表示用(登録しない)
            Public mintCheck As Integer
            Public mstrMEMO As String
            Public mintGYO As Integer
        End Structure

        Public mcnnMate As OracleConnection
        Public mobjcommDB As clsCommDB.mclsCommDB
        Public mudtKEY As Data_Key
        ''' <summary>
        ''' Rows are read from index 1, so element 0 is never inserted.
        ''' </summary>
        Public mudtM() As Data_M        '1..mintM_Max
        Public mintTNMTNO As Integer
        Public mstrPGMID As String
        Public mintM_Max As Integer
        Public mtrnOracle As OracleTransaction
        ''' <summary>
        ''' When True, mtrnOracle must be set by the caller before inserting, and committing or
        ''' rolling back is left to the caller.
        ''' </summary>
        Public mblnOutmtrnOracle As Boolean     'True:外部のトランザクション(Commit/Rollbackしない)

        ''' <summary>
        ''' The trailing comma lets C_H and C_M append their own columns directly.
        ''' </summary>
        Private Const C_KEY As String = "KAISYA,SDATE,GRUP,TENPO,KUBN,DENP,"
        ''' <summary>
        ''' These nine columns match, in order, the six key values plus mintTNMTNO, mstrPGMID and
        ''' mintM_Max passed to subInsert.
        ''' </summary>
        Private Const C_H As String = C_KEY & "TNMTNO,PGMID,GYOSU"
        ''' <summary>
        ''' The order of this column list must match the order of the values in the detail subInsert
        ''' call, because parameters bind by position.
        ''' </summary>
        Private Const C_M As String = C_KEY & "GYO,JAN,BUMON,SIIRE,MAKER,HINBAN,COLOR,SSIZE,COLONO,SIZENO,KISETU,KOSU," &
            "DKIN_O,DKINS_O,DKIN_N,DKINS_N,DKIN_S,UKIN_O,UKINS_O,UKIN_N,UKINS_N,UKIN_S,SUKIN,TANTOO,ITAK,TOKUBAI,JANNM," &
            "BUDUMI_KIN,SDKIN_O,SDKIN_N,SDKINS_O,SDKINS_N,WARI,KAKUTEI,MEMO"

        Public Function FncSQL_DataTable_EXEC(dt As DataTable, sql As String) As Boolean
            Return clsCommDB.mclsCommDB.FncSQL_DataTable(mcnnMate, dt, sql)
        End Function

        ''' <summary>伝票1枚(ヘッダーと明細1..mintM_Max)を登録。DBエラーはFalse</summary>
        Public Function FncKAKUDOUP_Insert_DENP() As Boolean
            ' Clearing the field first means a failure in BeginTransaction does not roll back a
            ' transaction left from an earlier call.
            If Not mblnOutmtrnOracle Then mtrnOracle = Nothing
            Try
                If Not mblnOutmtrnOracle Then mtrnOracle = mcnnMate.BeginTransaction
                With mudtKEY
                    ' The header's GYOSU stores mintM_Max, the number of detail rows inserted
                    ' below.
                    subInsert("KAKUDOUP_H", C_H, .mintKAISYA, .mintSDATE, .mintGRUP, .mintTENPO, .mintKUBN, .mintDENP,
                              mintTNMTNO, mstrPGMID, mintM_Max)
                End With
                ' With mintM_Max 0, only the header is inserted.
                For i As Integer = 1 To mintM_Max
                    With mudtM(i)
                        subInsert("KAKUDOUP_M", C_M, mudtKEY.mintKAISYA, mudtKEY.mintSDATE, mudtKEY.mintGRUP, mudtKEY.mintTENPO, mudtKEY.mintKUBN, mudtKEY.mintDENP,
                                  .mintGYO, .mlngJAN, .mintBUMON, .mintSIIRE, .mintMAKER, .mstrHINBAN, .mstrCOLOR, .mstrSSIZE, .mintCOLONO, .mintSIZENO, .mintKISETU, .mdecKOSU,
                                  .mdecDKIN_O, .mdecDKINS_O, .mdecDKIN_N, .mdecDKINS_N, .mdecDKIN_S, .mdecUKIN_O, .mdecUKINS_O, .mdecUKIN_N, .mdecUKINS_N, .mdecUKIN_S, .mdecSUKIN, .mlngTANTOO, .mintITAK, .mintTOKUBAI, .mstrJanNM,
                                  .mdecBUDUMI_KIN, .mdecSDKIN_O, .mdecSDKIN_N, .mdecSDKINS_O, .mdecSDKINS_N, .mdecWARI, .mintKAKUTEI, .mstrMEMO)
                    End With
                Next
                If Not mblnOutmtrnOracle Then mtrnOracle.Commit()
                Return True
            Catch ex As Exception
                ' The rollback undoes the header and any detail rows already inserted. With an
                ' outside transaction, the caller decides.
                If Not mblnOutmtrnOracle AndAlso mtrnOracle IsNot Nothing Then mtrnOracle.Rollback()
                Return False
            End Try
        End Function

        'insert into 表 (列...) values (:P0, :P1, ...)
        Private Sub subInsert(strTable As String, strCols As String, ParamArray values() As Object)
            ' The placeholders are numbered by position. For example, three values give
            ' ":P0,:P1,:P2", matching the names FncCommand gives the parameters.
            Dim strVals As String = String.Join(",", values.Select(Function(v, i) ":P" & i))
            Using cmd As OracleCommand = clsCommDB.mclsCommDB.FncCommand(mcnnMate, "insert into " & strTable & " (" & strCols & ") values (" & strVals & ")", values)
                ' The command joins the current transaction, whether this class began it or the
                ' caller supplied it.
                cmd.Transaction = mtrnOracle
                cmd.ExecuteNonQuery()
            End Using
        End Sub

    End Class

End Namespace
