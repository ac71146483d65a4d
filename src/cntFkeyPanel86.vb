Namespace cntFkeyPanel86

    ''' <summary>
    ''' ファンクションキーパネル：メッセージ行、プログレスバー、上段 F1～F12（1～12）、下段 Shift+F1～F12（13～24）
    ''' </summary>
    Public Class cntFkeyPanel86
        Inherits UserControl

        ''' <summary>
        ''' Element 0 switches the whole panel. A key shows and fires only when both element 0 and
        ''' its own element are True.
        ''' </summary>
        Public mcntFPintF_FUNC(24) As Boolean       '表示・有効（0:パネル全体）
        Public mcntFPstrL_NAME(24) As String        'キー名 "F1"
        Public mcntFPstrB_NAME(24) As String        'ボタン名 "終了"
        Public mcntFPcolBColor(24) As Color         '背景色
        Public mcntFPcolFColor(24) As Color         '文字色
        Public mcntFPintPbar(1) As Integer          '0:最大 1:現在
        Public mcntFPstrMsg As String = ""          'メッセージ

        ''' <summary>
        ''' Raised only through cntFkey_Down_Chk, with the key number from 1 to 24.
        ''' </summary>
        Public Event cntFkey_Down(ByVal e As Integer)

        Private mlblMsg As New Label With {.BorderStyle = BorderStyle.Fixed3D, .TextAlign = ContentAlignment.MiddleLeft}
        Private mpbrBar As New ProgressBar With {.Visible = False}
        ''' <summary>
        ''' Element 0 is never created. The buttons sit at indices 1 to 24 so that they match the
        ''' key numbers.
        ''' </summary>
        Private mbtnKey(24) As Button

        Public Sub New()
            Size = New Size(796, 99)
            mlblMsg.SetBounds(2, 2, 590, 20)
            mpbrBar.SetBounds(596, 3, 196, 18)
            Controls.Add(mlblMsg)
            Controls.Add(mpbrBar)
            For n = 1 To 24
                ' Each group of four keys is pushed 8 pixels further right. For example, key 5
                ' gets c = 4 and X = 4 + 256 + 8 = 268. Keys 13 to 24 reuse the same columns on
                ' the lower row at Y 61.
                Dim c = (n - 1) Mod 12               '4キーごとに間隔
                ' The Tag carries the key number so that one Click handler serves every button,
                ' and TabStop False keeps focus off the buttons.
                mbtnKey(n) = New Button With {.Tag = n, .TabStop = False, .Visible = False}
                mbtnKey(n).SetBounds(4 + c * 64 + (c \ 4) * 8, If(n <= 12, 24, 61), 62, 36)
                AddHandler mbtnKey(n).Click, AddressOf btnKey_Click
                Controls.Add(mbtnKey(n))
            Next
            ' Called only after all 24 buttons exist, because mode 1 of the display writes to
            ' every one of them.
            mcntFP_Init()
        End Sub

        ''' <summary>全キー・メッセージ・プログレスバーをクリア</summary>
        Public Sub mcntFP_Init()
            ' Changing the arrays alone does not update the screen. After clearing, Init pushes
            ' the new values with all three display modes.
            For n = 0 To 24
                mcntFPintF_FUNC(n) = False
                mcntFPstrL_NAME(n) = ""
                mcntFPstrB_NAME(n) = ""
                mcntFPcolBColor(n) = Color.Empty
                mcntFPcolFColor(n) = Color.Empty
            Next
            mcntFPintPbar(0) = 0
            mcntFPintPbar(1) = 0
            mcntFPstrMsg = ""
            cntsubFP_Disp(1)
            cntsubFP_Disp(5)
            cntsubFP_Disp(6)
        End Sub

        ''' <summary>1:キー表示 5:メッセージ表示 6:プログレスバー表示</summary>
        Public Sub cntsubFP_Disp(ByVal intMode As Integer)
            ' Callers set the public arrays, then call this with a mode to copy them onto the
            ' controls. Any other mode number does nothing.
            Select Case intMode
                Case 1
                    For n = 1 To 24
                        With mbtnKey(n)
                            ' vbLf splits the caption so that the key name sits above the button
                            ' name.
                            .Text = mcntFPstrL_NAME(n) & vbLf & mcntFPstrB_NAME(n)
                            .BackColor = mcntFPcolBColor(n)
                            .ForeColor = mcntFPcolFColor(n)
                            ' Visibility is recomputed on every call, so turning element 0 off
                            ' hides all keys at the next mode 1 call.
                            .Visible = mcntFPintF_FUNC(0) AndAlso mcntFPintF_FUNC(n)
                        End With
                    Next
                Case 5
                    mlblMsg.Text = mcntFPstrMsg
                    ' Refresh repaints at once, so the message appears even while the calling code
                    ' keeps the UI thread busy.
                    mlblMsg.Refresh()
                Case 6
                    ' Maximum is kept at 1 or more and Value is clamped into 0..Maximum, because
                    ' ProgressBar throws on an out-of-range Value. For example, a maximum of 0
                    ' with current 5 gives Maximum 1 and Value 1.
                    mpbrBar.Maximum = Math.Max(1, mcntFPintPbar(0))
                    mpbrBar.Value = Math.Min(Math.Max(0, mcntFPintPbar(1)), mpbrBar.Maximum)
                    ' The bar shows only while the current value is above 0, so setting it back to
                    ' 0 hides the bar.
                    mpbrBar.Visible = mcntFPintPbar(1) > 0
                    mpbrBar.Refresh()
            End Select
        End Sub

        ''' <summary>キー n（1～24）が有効なら cntFkey_Down を発生</summary>
        Public Sub cntFkey_Down_Chk(ByVal n As Integer)
            ' Button clicks come through here too, so one rule covers both clicks and direct
            ' calls. Numbers outside 1 to 24 are ignored before the array is indexed.
            If n >= 1 AndAlso n <= 24 AndAlso mcntFPintF_FUNC(0) AndAlso mcntFPintF_FUNC(n) Then RaiseEvent cntFkey_Down(n)
        End Sub

        Private Sub btnKey_Click(sender As Object, e As EventArgs)
            ' The Tag holds the key number set in New, boxed as an Integer.
            cntFkey_Down_Chk(CInt(CType(sender, Button).Tag))
        End Sub

    End Class

End Namespace

Namespace cntFkeyPanel

    ''' <summary>同じパネルの別名（gcntFP）</summary>
    Public Class cntFkeyPanel
        Inherits cntFkeyPanel86.cntFkeyPanel86
    End Class

End Namespace
