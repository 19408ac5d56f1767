Public Class frmHistory

    ''' <summary>
    ''' Web server folder of the file ("Templates", "Scripts" or "Files").
    ''' </summary>
    Public Root As String
    Public Config As Config

    Public Sub New()
        InitializeComponent()
        ' Plain dots stand in for the state images: red beta, green final, none blank.
        Dim Keys() As String = {"red", "green", "none"}
        Dim Colors() As Color = {Color.Red, Color.Green, Color.Transparent}
        For i As Integer = 0 To 2
            Dim B As New Bitmap(16, 16)
            Using G As Graphics = Graphics.FromImage(B)
                G.FillEllipse(New SolidBrush(Colors(i)), 3, 3, 10, 10)
            End Using
            ImageList1.Images.Add(Keys(i), B)
        Next
    End Sub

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
