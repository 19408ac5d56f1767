Imports System.Data.SqlClient

''' <summary>
''' First run: frmSQLSetup's connection test plus the database name. OK creates the database from
''' SqlDalroriaCreate when the server lacks it, then writes the SQL settings and Install/Status
''' "Done" into Cfg and saves it. Cfg's connection string is not used here, so it is built only
''' later, from the values written.
''' </summary>
Public Class frmInstallWizard

    Public Cfg As Config

    Private Sub frmInstallWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WindowHelper.SetCorners(Me)
        rbtSQL.Checked = True
        If Cfg.SqlServer <> "" Then txtSQLServer.Text = Cfg.SqlServer
        txtSQLLogin.Text = Cfg.SqlUser
        txtDatabase.Text = Cfg.Doc.Item("SQL", "DatabaseName")
    End Sub

    ''' <summary>
    ''' Only an OK close does the work; a failure is shown and keeps the wizard open.
    ''' </summary>
    Private Sub frmInstallWizard_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub
        Dim Db As String = Trim(txtDatabase.Text)
        Try
            If Db = "" Then Throw New Exception(Label11.Text & "?")
            Dim con As New SqlConnection(ConnectionString())
            Dim cmd As New SqlCommand("SELECT COUNT(*) FROM sys.databases WHERE name=@name", con)
            cmd.Parameters.AddWithValue("@name", Db)
            Try
                con.Open()
                con.ChangeDatabase("master")
                If CInt(cmd.ExecuteScalar()) = 0 Then
                    ' The server places the new files itself.
                    cmd.CommandText = String.Format("CREATE DATABASE [{0}]", Db.Replace("]", "]]"))
                    cmd.ExecuteNonQuery()
                    con.Close()
                    Tools.ExecuteBatch(con, My.Resources.Resource.SqlDalroriaCreate, Db)
                End If
            Finally
                con.Close()
            End Try

            ' Written straight into the document: the SqlServer setter opens frmSQLSetup when a
            ' different server is already set.
            Cfg.Doc.Item("SQL", "ServerName") = txtSQLServer.Text
            Cfg.SqlUser = txtSQLLogin.Text
            Cfg.SqlPassword = txtSQLPassword.Text
            Cfg.SetDbName(Db)
            Cfg.InstallStatus = "Done"
            Cfg.Doc.Save()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
            e.Cancel = True
        End Try
    End Sub
End Class
