Namespace NnsTextBox

    ''' <summary>
    ''' 数値入力テキストボックス：離れる時に値（"," "/" ":" を除く）を検査し、書式で表示する
    ''' </summary>
    Public Class NnsTextBox
        Inherits TextBox

        Public Property NnsDecimal As Integer           '小数桁数
        Public Property NnsFormat As String = ""        '表示書式
        Public Property NnsMinValue As Decimal?         '最小値（HasValue の時のみ検査）
        Public Property NnsMaxValue As Decimal?         '最大値（HasValue の時のみ検査）
        Public Property NnsMsg As String = ""           'エラーメッセージ（表示は画面側）

        Public Event NnsErrorChanged As EventHandler

        Private mblnError As Boolean

        ''' <summary>True:入力エラー中</summary>
        Public ReadOnly Property NnsError As Boolean
            Get
                Return mblnError
            End Get
        End Property

        Protected Overrides Sub OnLeave(e As EventArgs)
            subCheck(True)
            MyBase.OnLeave(e)
        End Sub

        'エラー中に値が直された時（F3 の初期値など）はすぐにエラーを解除
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            If mblnError Then subCheck(False)
        End Sub

        Private Sub subCheck(blnFormat As Boolean)
            Dim blnErr As Boolean = False
            Dim decVal As Decimal
            If Trim(Text) <> "" Then
                Dim strVal = Trim(Replace(Replace(Replace(Text, ",", ""), "/", ""), ":", ""))
                blnErr = Not Decimal.TryParse(strVal, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, decVal) _
                    OrElse (NnsMinValue.HasValue AndAlso decVal < NnsMinValue.Value) _
                    OrElse (NnsMaxValue.HasValue AndAlso decVal > NnsMaxValue.Value)
            End If
            If blnErr <> mblnError Then
                mblnError = blnErr
                BackColor = If(blnErr, Color.Pink, Color.Empty)
                RaiseEvent NnsErrorChanged(Me, EventArgs.Empty)
            End If
            If blnFormat AndAlso Not blnErr AndAlso Trim(Text) <> "" AndAlso NnsFormat <> "" Then
                Text = Math.Round(decVal, NnsDecimal, MidpointRounding.AwayFromZero).ToString(NnsFormat)
            End If
        End Sub

    End Class

End Namespace
