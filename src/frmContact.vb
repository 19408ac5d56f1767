''' <summary>
''' Dialog whose OK button becomes enabled once the Yes or No radio button changes. It can widen to
''' twice its starting width but cannot change height, and it provides a regex email check.
''' </summary>
Public Class frmContact

  Private Function IsValidEmail(ByVal value As String) As Boolean
    If String.IsNullOrEmpty(value) Then Return False
    Return System.Text.RegularExpressions.Regex.IsMatch(value, "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
  End Function

  Private Sub frmContact_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Me.MinimumSize = Me.Size
    Me.MaximumSize = New Size(Me.Size.Width * 2, Me.Size.Height)
  End Sub

  Private Sub rbtYes_CheckedChanged(sender As Object, e As EventArgs) Handles rbtYes.CheckedChanged
    btnOK.Enabled = True
  End Sub

  Private Sub rbtNo_CheckedChanged(sender As Object, e As EventArgs) Handles rbtNo.CheckedChanged
    btnOK.Enabled = True
  End Sub
End Class
