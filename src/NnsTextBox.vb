Namespace NnsTextBox

    ''' <summary>
    ''' 数値入力テキストボックス：画面に置かれた欄は値が変わる都度検査し（数値は空欄も誤り、日付は空欄か実在日）、離れる時に書式で表示する
    ''' </summary>
    Public Class NnsTextBox
        Inherits TextBox

        Public Property NnsDecimal As Integer           '小数桁数
        Public Property NnsFormat As String = ""        '表示書式
        ''' <summary>
        ''' When no value is set, there is no lower bound, and the same holds for the maximum.
        ''' </summary>
        Public Property NnsMinValue As Decimal?         '最小値（HasValue の時のみ検査）
        Public Property NnsMaxValue As Decimal?         '最大値（HasValue の時のみ検査）
        Public Property NnsMsg As String = ""           'エラーメッセージ（表示は画面側）
        ''' <summary>
        ''' This also switches the empty-text rule. A blank date box is accepted, but a blank
        ''' numeric box is an error.
        ''' </summary>
        Public Property NnsDate As Boolean              '日付（"/" を除き yyyyMMdd）

        Public Event NnsErrorChanged As EventHandler

        Private mblnError As Boolean

        ''' <summary>True:入力エラー中</summary>
        Public ReadOnly Property NnsError As Boolean
            Get
                Return mblnError
            End Get
        End Property

        ''' <summary>
        ''' The check and formatting run before MyBase.OnLeave raises Leave, so Leave handlers see
        ''' the formatted text.
        ''' </summary>
        Protected Overrides Sub OnLeave(e As EventArgs)
            subCheck(True)
            MyBase.OnLeave(e)
        End Sub

        'F12 はカーソルが欄にあるまま押されるため、画面に置かれた欄は入力の都度検査
        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            ' Boxes not yet added to a container are never checked on typing. This also covers
            ' text set before the box is placed.
            If Parent IsNot Nothing Then subCheck(False)
        End Sub

        Private Sub subCheck(blnFormat As Boolean)
            Dim blnErr As Boolean = False
            Dim decVal As Decimal
            If NnsDate Then
                blnErr = Trim(Text) <> "" AndAlso Not Date.TryParseExact(Replace(Trim(Text), "/", ""), "yyyyMMdd", Nothing, Globalization.DateTimeStyles.None, Nothing)
            Else
                ' Parsing uses the invariant culture with NumberStyles.Number, so a sign, a "."
                ' decimal point and "," group separators are accepted.
                blnErr = Not Decimal.TryParse(Text, Globalization.NumberStyles.Number, Globalization.CultureInfo.InvariantCulture, decVal) _
                    OrElse (NnsMinValue.HasValue AndAlso decVal < NnsMinValue.Value) _
                    OrElse (NnsMaxValue.HasValue AndAlso decVal > NnsMaxValue.Value)
            End If
            ' The colour and the event change only on a change of state, so NnsErrorChanged fires
            ' once per switch, not on every keystroke.
            If blnErr <> mblnError Then
                mblnError = blnErr
                BackColor = If(blnErr, Color.Pink, Color.Empty)
                RaiseEvent NnsErrorChanged(Me, EventArgs.Empty)
            End If
            If blnFormat AndAlso Not blnErr AndAlso NnsFormat <> "" Then
                ' The value is rounded half away from zero before formatting. For example,
                ' NnsDecimal 1 turns 0.25 into 0.3, and NnsFormat "#,0.0" then shows 1234.56 as
                ' "1,234.6".
                Text = Math.Round(decVal, NnsDecimal, MidpointRounding.AwayFromZero).ToString(NnsFormat)
            End If
        End Sub

    End Class

End Namespace
