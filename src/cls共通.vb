Namespace cls共通

    ''' <summary>
    ''' 端数処理：mdecInData を mintInKETA 桁に丸めて mdecOutData へ
    ''' mintInType 0:切捨て 1:四捨五入 2:切上げ（負数は0から遠い側）
    ''' </summary>
    Public Class mcls4Out5in
        Public mdecInData As Decimal
        Public mintInType As Integer
        Public mintInKETA As Integer
        Public mdecOutData As Decimal

        Public Sub sub4Out5In()
            ' decP becomes 10 to the power mintInKETA. A zero or negative digit count leaves it at
            ' 1, so the value is rounded to a whole number.
            Dim decP As Decimal = 1
            For i = 1 To mintInKETA
                decP *= 10
            Next
            ' Shifting the kept digits into the integer part lets each case work on whole units.
            ' For example, 1.235 with 2 digits becomes 123.5; type 1 gives 124, and dividing back
            ' gives 1.24.
            Dim decV = mdecInData * decP
            Select Case mintInType
                Case 1
                    decV = Math.Round(decV, MidpointRounding.AwayFromZero)
                Case 2
                    ' Floor for negatives moves away from zero, mirroring Ceiling for positives.
                    ' For example, -1.231 with 2 digits becomes -123.1, then -124, then -1.24.
                    decV = If(decV < 0, Math.Floor(decV), Math.Ceiling(decV))
                Case Else
                    ' Every type other than 1 and 2 truncates toward zero.
                    decV = Decimal.Truncate(decV)
            End Select
            mdecOutData = decV / decP
        End Sub
    End Class

    ''' <summary>
    ''' 税込額：mdecTAXInData = mdecTAXOutData × (100 + mintTAX) / 100 を mintInType で mintInKeta 桁に
    ''' </summary>
    Public Class mclsTAX
        Public mdecTAXOutData As Decimal            '税抜額
        Public mintInType As Integer                '端数処理
        Public mintInKeta As Integer                '小数桁数
        Public mintTAX As Integer                   '税率（%）
        Public mdecTAXInData As Decimal             '税込額

        Public Sub subTAXIN()
            ' The rate is applied as a percentage before rounding. For example, 999 at 8% gives
            ' 1078.92, which type 0 with 0 digits cuts to 1078.
            Dim cls4Out5in As New mcls4Out5in With {.mdecInData = mdecTAXOutData * (100 + mintTAX) / 100, .mintInType = mintInType, .mintInKETA = mintInKeta}
            cls4Out5in.sub4Out5In()
            mdecTAXInData = cls4Out5in.mdecOutData
        End Sub
    End Class

    ''' <summary>日付管理（週開始曜日・期首・締日）</summary>
    Public Class mCls日付管理
        Public mint週開始 As Integer
        Public mint期首 As Integer
        Public mint締日 As Integer
    End Class

End Namespace
