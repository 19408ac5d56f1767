Public Class frmSelectDB

    Private Sub frmSelectDB_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub

    ''' <summary>
    ''' OK stays disabled while nothing is chosen.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        btnOK.Enabled = ComboBox1.SelectedIndex <> -1
    End Sub
End Class
