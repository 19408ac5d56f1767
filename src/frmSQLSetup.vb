' Collects a SQL Server address and credentials, builds a connection string from them, and
' test-connects by running xp_msver in master to show the server's version text. Choosing
' integrated security clears and locks the login fields, so ConnectionString leaves them out. Only
' a successful test enables the OK button; a failed one shows the error message instead.
Imports System.Data.SqlClient

Public Class frmSQLSetup

    ''' <summary>
    ''' One handler serves both radio buttons, so it runs on either change and decides only from
    ''' rbtIntegrated's state.
    ''' </summary>
    Private Sub rbtIntegrated_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtIntegrated.CheckedChanged, rbtSQL.CheckedChanged

        If rbtIntegrated.Checked Then
            txtSQLLogin.ReadOnly = True
            txtSQLLogin.Text = ""
            txtSQLPassword.ReadOnly = True
            txtSQLPassword.Text = ""
        Else
            txtSQLLogin.ReadOnly = False
            txtSQLPassword.ReadOnly = False
        End If

    End Sub

    Private Sub btnTestSQL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTestSQL.Click
        Dim objComm As SqlCommand
        Dim objRecs As SqlDataReader
        ' Cleared first so a failed test never leaves a version from an earlier server on screen.
        txtSQLVersion.Text = ""

        Try
            'vytvořím připojení na server
            objComm = New SqlCommand()
            objComm.Connection = New SqlConnection(ConnectionString)

            objComm.CommandType = CommandType.StoredProcedure
            objComm.CommandText = "xp_msver"
            ' A five-second limit keeps a test against a slow server short.
            objComm.CommandTimeout = 5

            objComm.Connection.Open()
            objComm.Connection.ChangeDatabase("master")

            'získám verzi serveru...
            objRecs = objComm.ExecuteReader(CommandBehavior.CloseConnection)
            ' The first Read lands on the first row and the second on the next; column index 3 of
            ' that row becomes the version text.
            objRecs.Read()
            objRecs.Read()

            txtSQLVersion.Text = objRecs.GetString(3)
            objRecs.Close()
            btnOK.Enabled = True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Ověření se nezdařilo")
        Finally
            If objComm.Connection IsNot Nothing Then objComm.Connection.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilt from the current control values on every call, so edits made after a test apply to
    ''' the next connection.
    ''' </summary>
    Protected Function ConnectionString() As String
        Dim builder As New SqlConnectionStringBuilder()
        builder.DataSource = txtSQLServer.Text
        If rbtIntegrated.Checked Then
            builder.IntegratedSecurity = True
        Else
            builder.UserID = txtSQLLogin.Text
            builder.Password = txtSQLPassword.Text
        End If
        Return builder.ConnectionString

    End Function

    Private Sub frmSQLSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me
            ' Locks the height and lets the width range from the opening width to double it, e.g.
            ' 400 wide gives 400 to 800.
            MinimumSize = Size
            MaximumSize = New Size(Size.Width * 2, Size.Height)
        End With
    End Sub
End Class
