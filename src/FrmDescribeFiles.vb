Public Class FrmDescribeFiles

    ''' <summary>
    ''' The files to describe; their Description is written in place.
    ''' </summary>
    Public UI As List(Of Dalroria.UploadInfo)

    Private Sub FrmDescribeFiles_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
        For Each U As Dalroria.UploadInfo In UI
            ListBox1.Items.Add(U.FileName)
        Next
        If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0
        ListBox1.Enabled = Not chbMultiComment.Checked
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedIndex <> -1 Then txtDescription.Text = UI(ListBox1.SelectedIndex).Description
    End Sub

    ''' <summary>
    ''' Without the one-for-all option the text is the chosen file's description.
    ''' </summary>
    Private Sub txtDescription_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged
        If Not chbMultiComment.Checked AndAlso ListBox1.SelectedIndex <> -1 Then UI(ListBox1.SelectedIndex).Description = txtDescription.Text
    End Sub

    Private Sub chbMultiComment_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbMultiComment.CheckedChanged
        ListBox1.Enabled = Not chbMultiComment.Checked
        txtDescription_TextChanged(sender, e)
    End Sub

    ''' <summary>
    ''' With the one-for-all option every file gets the text.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        If chbMultiComment.Checked Then
            For Each U As Dalroria.UploadInfo In UI
                U.Description = txtDescription.Text
            Next
        End If
    End Sub
End Class
