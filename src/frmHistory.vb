Public Class frmHistory

    ''' <summary>
    ''' Web server folder of the file ("Templates", "Scripts" or "Files").
    ''' </summary>
    Public Root As String
    Public Config As Config

    Private Sub frmHistory_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        btnOK.Enabled = ListView1.SelectedItems.Count = 1
    End Sub

    ''' <summary>
    ''' Fetches the chosen version (its UID in the item's Tag) into the folder in txtPath. A
    ''' failure is shown and the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Tools.DownloadFile("http://" & Config.WebServer & "/files", Root, ListView1.SelectedItems(0).Tag & ".zip", IO.Path.Combine(txtPath.Text, Text), Nothing, False)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
            DialogResult = DialogResult.None
        End Try
    End Sub
End Class
