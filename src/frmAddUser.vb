Public Class frmAddUser

    ''' <summary>
    ''' Set by the user callers; it gives the form the user texts. Computer callers set the
    ''' texts themselves. A caller that sets Text afterwards keeps its own title.
    ''' </summary>
    Public WriteOnly Property IsUserDialog() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                Text = "Nový uživatel"
                Label1.Text = "Přihlašovací jméno"
                Label2.Text = "Zobrazované jméno"
            End If
        End Set
    End Property

    Private Sub frmAddUser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub
End Class
