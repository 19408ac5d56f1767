''' <summary>
''' Keeps the loaded size as the minimum, lets the form grow only in width up to double, and focuses
''' the description box once shown.
''' </summary>
Public Class frmDatabaseDescription

    Private Sub frmDatabaseDescription_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        txtDescription.Focus()
    End Sub

    Private Sub frmDatabaseDescription_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
        Me.MinimumSize = Me.Size
        Me.MaximumSize = New System.Drawing.Size(Me.Size.Width * 2, Me.Size.Height)
    End Sub
End Class
