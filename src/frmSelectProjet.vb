Public Class frmSelectProjet

    Private Sub frmSelectProjet_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub

    ''' <summary>
    ''' OK stays disabled while no project is chosen.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        btnOK.Enabled = ListBox1.SelectedIndex <> -1
    End Sub
End Class
