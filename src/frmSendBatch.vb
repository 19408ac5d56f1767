Imports System.Xml

Public Class frmSendBatch

    ''' <summary>
    ''' Address of the site page: {0} is the site id, {1} the password.
    ''' </summary>
    Public UrlString As String

    Private Sub frmSendBatch_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        WindowHelper.SetCorners(Me)
    End Sub

    ''' <summary>
    ''' Fills client, site and databases from the page (root with Err, Sites/Site with Client
    ''' and Description, Database children with DatabaseName). OK is enabled only after a page
    ''' without Err; a non-empty Err or a failure is shown and OK stays disabled.
    ''' </summary>
    Private Sub btnLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoad.Click
        btnOK.Enabled = False
        txtClientName.Text = ""
        txtSiteName.Text = ""
        cbxDatabase.Items.Clear()
        lblErr.Text = ""
        Try
            Dim Doc As New XmlDocument
            Doc.XmlResolver = Nothing
            Doc.Load(String.Format(UrlString, Uri.EscapeDataString(TxtID.Text), Uri.EscapeDataString(txtPassword.Text)))
            lblErr.Text = Doc.DocumentElement.Attributes("Err").Value
            If lblErr.Text <> "" Then Exit Sub
            Dim Site As XmlNode = Doc.DocumentElement.SelectSingleNode("Sites/Site")
            txtClientName.Text = Site.Attributes("Client").Value
            txtSiteName.Text = Site.Attributes("Description").Value
            For Each Db As XmlNode In Site.SelectNodes("Database")
                cbxDatabase.Items.Add(Db.Attributes("DatabaseName").Value)
            Next
            If cbxDatabase.Items.Count > 0 Then cbxDatabase.SelectedIndex = 0
            btnOK.Enabled = cbxDatabase.SelectedIndex <> -1
        Catch ex As Exception
            lblErr.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' A changed id or password must be loaded again before OK.
    ''' </summary>
    Private Sub TxtID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtID.TextChanged, txtPassword.TextChanged
        btnOK.Enabled = False
    End Sub
End Class
