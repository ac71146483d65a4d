Namespace cntHaedPanel86

    ''' <summary>
    ''' ヘッダーパネル：0 タイトル、1 PGMID、2 バージョン、3/4 店舗、5/6 端末、7/8 担当者、11 プリンター
    ''' </summary>
    Public Class cntHeadPanel86
        Inherits UserControl

        ''' <summary>
        ''' Callers fill this array and then call mcntHP_Disp. Changing the array alone does not
        ''' update the labels.
        ''' </summary>
        Public mcntHP_NAME(11) As String
        Private mlblName(11) As Label

        Public Sub New()
            Size = New Size(800, 80)
            BackColor = Color.Navy
            ForeColor = Color.White
            ' 各項目の X, Y, 幅
            Dim p = {10, 8, 540, 560, 8, 110, 680, 8, 110, 10, 52, 70, 80, 52, 60, 150, 52, 70, 220, 52, 60,
                     290, 52, 60, 350, 52, 60, 420, 52, 60, 480, 52, 60, 560, 52, 230}
            For i = 0 To 11
                mlblName(i) = New Label
                ' p holds three numbers per label, so label i reads p(i*3) to p(i*3+2). For
                ' example, label 1 gets X 560, Y 8 and width 110. The title is 36 pixels high and
                ' every other label 20.
                mlblName(i).SetBounds(p(i * 3), p(i * 3 + 1), p(i * 3 + 2), If(i = 0, 36, 20))
                Controls.Add(mlblName(i))
            Next
            ' Set after the loop from the control's own font family, so only the title is 16-point
            ' bold.
            mlblName(0).Font = New Font(Font.FontFamily, 16, FontStyle.Bold)
            mcntHP_Init()
        End Sub

        ''' <summary>全項目をクリア</summary>
        Public Sub mcntHP_Init()
            For i = 0 To 11
                mcntHP_NAME(i) = ""
            Next
            ' Displaying right after clearing empties every label on screen as well.
            mcntHP_Disp()
        End Sub

        ''' <summary>mcntHP_NAME を表示</summary>
        Public Sub mcntHP_Disp()
            For i = 0 To 11
                mlblName(i).Text = mcntHP_NAME(i)
            Next
        End Sub

    End Class

End Namespace
