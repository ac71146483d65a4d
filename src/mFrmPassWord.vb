Namespace cls共通

    ''' <summary>
    ''' パスワード入力画面（gobjPassWord）：Shift+F5 のたびに ShowDialog で再利用
    ''' </summary>
    Public Class mFrmPassWord
        Inherits Form

        ''' <summary>
        ''' Stays 0 for a blank or non-numeric entry, and also when the dialog closes without OK,
        ''' because every show resets it.
        ''' </summary>
        Public mintPassWord As Integer              '入力値（空白・数値以外は0）

        Friend WithEvents txtPassWord As New TextBox With {.PasswordChar = "*"c}
        ''' <summary>
        ''' With DialogResult OK, ShowDialog returns OK once the Click handler has stored the value.
        ''' </summary>
        Friend WithEvents btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}

        Public Sub New()
            Text = "パスワード入力"
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterScreen
            ClientSize = New Size(240, 42)
            txtPassWord.SetBounds(10, 11, 140, 20)
            btnOK.SetBounds(160, 9, 70, 24)
            Controls.Add(txtPassWord)
            Controls.Add(btnOK)
            ' Pressing Enter in the text box clicks OK, so the value is read the same way as with
            ' a mouse click.
            AcceptButton = btnOK
        End Sub

        ' 表示のたびに入力をクリア
        Protected Overrides Sub OnVisibleChanged(e As EventArgs)
            ' The same instance is shown again each time, so the entry is reset here. Hiding also
            ' raises this event but skips the clearing.
            If Visible Then
                txtPassWord.Clear()
                mintPassWord = 0
                ActiveControl = txtPassWord
            End If
            MyBase.OnVisibleChanged(e)
        End Sub

        ' OK の時だけ入力値を取得（数値以外は0）
        Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
            ' TryParse's return value is ignored because it already writes 0 on failure; for
            ' example, "12a" gives 0. Trim drops surrounding spaces first.
            Integer.TryParse(Trim(txtPassWord.Text), mintPassWord)
        End Sub

    End Class

End Namespace
