''' <summary>The password form: the number typed, on Enter, into mintPassWord; Esc leaves 0.</summary>
Public Class FrmPassWord
  Inherits Form

  ''' <summary>
  ''' Zero means Esc, closing without Enter, or text with no leading number. It is cleared each time
  ''' the form is shown.
  ''' </summary>
  Public mintPassWord As Integer

  Private mtxtPassWord As New TextBox

  Public Sub New()
    Text = "パスワード入力"
    StartPosition = FormStartPosition.CenterScreen
    KeyPreview = True
    ClientSize = New Size(260, 40)
    mtxtPassWord.SetBounds(10, 8, 240, 24)
    mtxtPassWord.PasswordChar = "*"c
    Controls.Add(mtxtPassWord)
  End Sub

  ''' <summary>
  ''' The reset runs on each showing rather than at Load, so the one shared instance starts empty
  ''' every time.
  ''' </summary>
  Private Sub FrmPassWord_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.VisibleChanged
    If Visible Then
      mintPassWord = 0
      mtxtPassWord.Text = ""
      mtxtPassWord.Focus()
    End If
  End Sub

  Private Sub FrmPassWord_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
    If e.KeyCode = Keys.Enter Then
      ' Val keeps leading digits: "123ab" gives 123 and "ab" gives 0, the same value Esc leaves.
      mintPassWord = Val(mtxtPassWord.Text)
      Close()
    ElseIf e.KeyCode = Keys.Escape Then
      Close()
    End If
  End Sub

End Class
