Imports BridaTia.Plugin.ActionTypes

''' <summary>
''' Plugin that lists the users of the configured site and lets the operator add, rename, disable,
''' delete or re-password them, or toggle their design mode; each list row keeps "SiteID\LoginName"
''' in its Tag, and every edit action reads its target back from that Tag.
''' </summary>
Public Class Users
    Inherits Plugin


    ''' <summary>
    ''' Only "add" goes on the top toolbar alone, since it needs no selected row; the row actions
    ''' appear in both the toolbar and the context menu, and "design" appears only in the context
    ''' menu.
    ''' </summary>
    Public Sub New(ByVal Parent As MainForm)
        pName = My.Resources.Resource.UsersNodeTitle
        pIcon = "users"
        pTag = "users"
        ConnectTo(Parent)

        AddSeparator()
        AddButton("add", My.Resources.Resource.BtnAdd, "add", MenuTypes.Top)
        AddButton("rename", My.Resources.Resource.BtnRename, "doc_edit", MenuTypes.TopAndContext)
        AddButton("reset", My.Resources.Resource.BtnChangePassword, "lock", MenuTypes.TopAndContext)
        AddButton("disable", My.Resources.Resource.BtnDisable, "disable", MenuTypes.TopAndContext)
        AddSeparator()
        AddButton("delete", My.Resources.Resource.BtnDelete, "delete", MenuTypes.TopAndContext)

        AddContextSeparator()
        AddButton("design", "Enable design mode", "user_edit", MenuTypes.Context)
    End Sub

    ''' <summary>
    ''' Path is not used: every activation shows the shared list view and toolbar panels and reloads
    ''' the whole list from the database.
    ''' </summary>
    Public Overrides Sub Activate(ByVal Path As String)
        Parent.ListView.Visible = True
        Parent.pnlToolbar.Visible = True
        Parent.pnlGap.Visible = True
        Load()
        Parent.StatusLabel.Text = My.Resources.Resource.LblUsersList
    End Sub

    ''' <summary>
    ''' Does nothing, so the list view and toolbar stay visible until another plugin changes them.
    ''' </summary>
    Public Overrides Sub DeActivate()
    End Sub

    ''' <summary>
    ''' Each button tag calls its helper and reloads the list only when the helper reports a
    ''' database change. Handled tags return True. Any other action or tag reaches End Function and
    ''' returns False, the default value of a Boolean function.
    ''' </summary>
    Public Overrides Function OnAction(ByVal Action As ActionTypes, ByVal Tag As String) As Boolean
        Select Case Action
            Case ActionTypes.StripButtonClick
                Select Case Tag
                    Case "add"
                        If AddUser() Then Load()
                        Return True
                    Case "rename"
                        If RenameUser() Then Load()
                        Return True
                    Case "reset"
                        If ResetUser() Then Load()
                        Return True
                    Case "disable"
                        If DisableUser() Then Load()
                        Return True
                    Case "delete"
                        If RemoveUser() Then Load()
                        Return True
                    Case "design"
                        If SetDesignMode() Then Load()
                        Return True
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the shared list view for the current site only. Column 0 shows the icon, then
    ''' login, display name and the prohibition marker. Any failure is written to the parent's log
    ''' rather than shown in a dialog.
    ''' </summary>
    Private Sub Load()
        Try
            Dim st As New DataTable
            Dim da As New SqlClient.SqlDataAdapter("SELECT SiteID,LoginName,DisplayName,Enabled,EnableDesignMode FROM Users WHERE SiteId=@S", Parent.Config.SqlConnection)
            da.SelectCommand.Parameters.Add("@S", SqlDbType.SmallInt).Value = Parent.Config.SiteId
            da.Fill(st)
            With Parent.ListView
                .Clear()
                .Columns.Add("", 20, HorizontalAlignment.Left)
                .Columns.Add(My.Resources.Resource.ColumnCode, 50, HorizontalAlignment.Left)
                .Columns.Add(My.Resources.Resource.ColumnName, 200, HorizontalAlignment.Left)
                .Columns.Add(My.Resources.Resource.ColumnProhibition, 50, HorizontalAlignment.Left)
                Dim itm As ListViewItem
                For Each r As DataRow In st.Rows
                    ' The item's own text is SubItems(0), so the login and display name become
                    ' SubItems(1) and (2), which RenameUser and RemoveUser read back.
                    itm = .Items.Add("")
                    With itm.SubItems
                        .Add(r("LoginName"))
                        .Add(r("DisplayName"))
                    End With
                    ' For example, SiteID 3 and login "jdoe" give the Tag "3\jdoe", which the edit
                    ' methods split into {"3", "jdoe"}.
                    itm.Tag = r("SiteID") & "\" & r("LoginName")
                    ' An enabled user gets an empty prohibition cell and the user_edit icon when
                    ' design mode is on, otherwise the plain user icon. A disabled user gets "ano"
                    ' in that cell, the user_delete icon, and grey text in its first three cells.
                    If r("enabled") Then
                        itm.SubItems.Add("")
                        If r("EnableDesignMode") Then
                            itm.ImageIndex = IconIndex("user_edit")
                        Else
                            itm.ImageIndex = IconIndex("user")
                        End If
                    Else
                        itm.SubItems.Add("ano")
                        itm.ImageIndex = IconIndex("user_delete")
                        itm.SubItems(0).ForeColor = System.Drawing.Color.Gray
                        itm.SubItems(1).ForeColor = System.Drawing.Color.Gray
                        itm.SubItems(2).ForeColor = System.Drawing.Color.Gray
                    End If
                Next
            End With
        Catch vEx As Exception
            Parent.Log.WriteLine(vEx.Message, ILogWriter.LineStyle.Err, -1, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the Users row was inserted and, if the operator chose role
    ''' assignment, that insert also succeeded. Cancelling either dialog throws
    ''' OperationCanceledException instead of returning False.
    ''' </summary>
    Private Function AddUser() As Boolean
        Dim vLoginName As String
        Dim vDisplayName As String
        Dim vPassword As String

        With New frmAddUser
            .IsUserDialog = True
            ' The 15- and 50-character limits match the VarChar sizes of the @L and @D parameters
            ' below.
            .txtLoginName.MaxLength = 15
            .txtLoginName.Width = CInt(.txtDisplayName.Width / 3)
            .txtDisplayName.MaxLength = 50
            If .ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                vLoginName = .txtLoginName.Text
                vDisplayName = .txtDisplayName.Text
            Else
                Throw New System.OperationCanceledException
            End If
        End With

        With New frmSetPass
            If .ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                ' Only the first password box is read here; the plain text is then hashed before
                ' it reaches the database.
                vPassword = .txtPass1.Text
            Else
                Throw New System.OperationCanceledException
            End If
        End With

        Try
            With Parent.Config.SqlCommand
                .CommandText = "INSERT INTO Users(SiteID,LoginName,DisplayName,Password) VALUES (@S,@L,@D,@P)"
                .Parameters.Add("@S", SqlDbType.SmallInt).Value = Parent.Config.SiteId
                .Parameters.Add("@L", SqlDbType.VarChar, 15).Value = vLoginName
                .Parameters.Add("@D", SqlDbType.VarChar, 50).Value = vDisplayName
                ' The hash is always 32 hex characters, so it exactly fills the VarChar(32)
                ' column.
                .Parameters.Add("@P", SqlDbType.VarChar, 32).Value = HashPasword(vPassword)
                .Connection.Open()
                .ExecuteNonQuery()
                AddUser = True
            End With
        Catch vEx As Exception
            MsgBox(vEx.ToString, MsgBoxStyle.Critical, "Users.AddUser")
        Finally
            ' Runs whether or not the insert succeeded, so the role step below opens the
            ' connection again from a closed state.
            Parent.Config.SqlConnection.Close()
        End Try

        ' uživatele zařadíme do všech rolí
        If AddUser AndAlso MsgBox(String.Format(My.Resources.Resource.AddUserToAllRolesQuestion, vDisplayName), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.Resource.AddUserToAllRolesTitle) = MsgBoxResult.Yes Then
            Try
                With Parent.Config.SqlCommand
                    ' Copies every enabled role into Authorizations for the new login; for
                    ' example, four enabled roles give four rows.
                    .CommandText = "INSERT INTO Authorizations(SiteID,LoginName,ApplicationCode,ModuleCode,RoleCode) SELECT @S,@L,ApplicationCode,ModuleCode,RoleCode FROM Roles WHERE Enabled=1"
                    ' The parameters from the user insert are removed first, so @S and @L are
                    ' added to an empty collection.
                    .Parameters.Clear()
                    .Parameters.Add("@S", SqlDbType.SmallInt).Value = Parent.Config.SiteId
                    .Parameters.Add("@L", SqlDbType.VarChar, 15).Value = vLoginName
                    .Connection.Open()
                    .ExecuteNonQuery()
                End With
            Catch vEx As Exception
                ' The Users row already exists at this point, but the False result means OnAction
                ' does not reload the list.
                AddUser = False
                MsgBox(vEx.ToString, MsgBoxStyle.Critical, "Users.AddUser")
            Finally
                Parent.Config.SqlConnection.Close()
            End Try
        End If
    End Function

    ''' <summary>
    ''' Returns False when nothing is selected or the operator declines. On success it returns True,
    ''' and OnAction reloads the list.
    ''' </summary>
    Private Function RemoveUser() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Exit Function
        If MsgBox(String.Format(My.Resources.Resource.DeleteUserQuestion, Parent.ListView.SelectedItems(0).SubItems(1).Text), MsgBoxStyle.YesNo + MsgBoxStyle.Question, My.Resources.Resource.DeleteUserTitle) = MsgBoxResult.Yes Then
            Dim vUser As String() = CStr(Parent.ListView.SelectedItems(0).Tag).Split("\"c)
            With Parent.Config.SqlCommand
                Try
                    .Parameters.Add("@S", SqlDbType.SmallInt).Value = vUser(0)
                    .Parameters.Add("@L", SqlDbType.VarChar, 15).Value = vUser(1)
                    .Connection.Open()
                    ' Both deletes share one transaction, so a user's authorizations and the user
                    ' row are removed together or not at all. Authorizations are deleted first.
                    .Transaction = .Connection.BeginTransaction()
                    .CommandText = "DELETE Authorizations WHERE SiteID=@S AND LoginName=@L"
                    .ExecuteNonQuery()
                    .CommandText = "DELETE Users WHERE SiteID=@S AND LoginName=@L"
                    .ExecuteNonQuery()
                    .Transaction.Commit()
                    Return True
                Catch vEx As Exception
                    If .Transaction IsNot Nothing Then .Transaction.Rollback()
                    MsgBox(vEx.ToString, MsgBoxStyle.Critical, "Users.RemoveUser")
                Finally
                    .Connection.Close()
                End Try
            End With
            ' Reached only after a failed delete, because success returns earlier. It reloads the
            ' list and leaves the function returning False.
            Activate("")
        End If
    End Function

    ''' <summary>
    ''' Toggles the Enabled flag, so the same button both disables and re-enables a user.
    ''' </summary>
    Public Function DisableUser() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Exit Function
        Dim vUser As String() = CStr(Parent.ListView.SelectedItems(0).Tag).Split("\"c)
        Try
            With Parent.Config.SqlCommand
                ' The CASE flips 0 to 1 and any non-zero value to 0, so stored 1 becomes 0.
                .CommandText = "UPDATE USERS SET Enabled = CASE Enabled WHEN 0 THEN 1 ELSE 0 END WHERE SiteID=@S AND LoginName=@L"
                .Parameters.Add("@S", SqlDbType.SmallInt).Value = vUser(0)
                .Parameters.Add("@L", SqlDbType.VarChar, 15).Value = vUser(1)
                .Connection.Open()
                .ExecuteNonQuery()
                Return True
            End With
        Catch vEx As Exception
            MsgBox(vEx.ToString, MsgBoxStyle.Critical, "Users.DisableUser")
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Toggles EnableDesignMode in the same way DisableUser toggles Enabled, although the button
    ''' caption reads "Enable design mode".
    ''' </summary>
    Public Function SetDesignMode() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Exit Function
        Dim vUser As String() = CStr(Parent.ListView.SelectedItems(0).Tag).Split("\"c)
        Try
            With Parent.Config.SqlCommand
                .CommandText = "UPDATE USERS SET EnableDesignMode = CASE EnableDesignMode WHEN 0 THEN 1 ELSE 0 END WHERE SiteID=@S AND LoginName=@L"
                .Parameters.Add("@S", SqlDbType.SmallInt).Value = vUser(0)
                .Parameters.Add("@L", SqlDbType.VarChar, 15).Value = vUser(1)
                .Connection.Open()
                .ExecuteNonQuery()
                Return True
            End With
        Catch vEx As Exception
            MsgBox(vEx.ToString, MsgBoxStyle.Critical, "Users.SetDesignMode")
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Replaces the stored hash of the selected user with the hash of a new password. Cancelling
    ''' the dialog or having no selection returns False without touching the database.
    ''' </summary>
    Private Function ResetUser() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Exit Function
        Dim vPass As String
        With New frmSetPass
            If .ShowDialog(Parent) = Windows.Forms.DialogResult.Cancel Then Exit Function
            vPass = HashPasword(.txtPass1.Text)
        End With
        Dim sCode As String() = CStr(Parent.ListView.SelectedItems(0).Tag).Split("\"c)
        Try
            With Parent.Config.SqlCommand
                .CommandText = "UPDATE USERS SET Password=@P WHERE SiteID=@S AND LoginName=@L"
                .Parameters.Add("@P", SqlDbType.VarChar, 32).Value = vPass
                .Parameters.Add("@S", SqlDbType.SmallInt).Value = sCode(0)
                .Parameters.Add("@L", SqlDbType.VarChar, 15).Value = sCode(1)
                .Connection.Open()
                .ExecuteNonQuery()
                Return True
            End With
        Catch vEx As Exception
            MsgBox(vEx.ToString, MsgBoxStyle.Critical, "Users.DisableUser")
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Changes only DisplayName: the login box is read-only and pre-filled, because the login is
    ''' part of the key taken from the Tag. Pressing OK with the name unchanged still runs the
    ''' update.
    ''' </summary>
    Private Function RenameUser() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Exit Function
        Dim vItem As ListViewItem = Parent.ListView.SelectedItems(0)
        Dim vDisplayName As String
        With New frmAddUser
            .IsUserDialog = True
            .txtLoginName.ReadOnly = True
            .txtLoginName.Width = CInt(.txtDisplayName.Width / 3)
            .txtLoginName.Text = vItem.SubItems(1).Text
            .txtDisplayName.Text = vItem.SubItems(2).Text
            .Text = My.Resources.Resource.UserRename
            If .ShowDialog(Parent) = Windows.Forms.DialogResult.Cancel Then Exit Function
            vDisplayName = .txtDisplayName.Text
        End With
        Dim vUser As String() = CStr(vItem.Tag).Split("\"c)
        Try
            With Parent.Config.SqlCommand
                .CommandText = "UPDATE USERS SET DisplayName=@D WHERE SiteID=@S AND LoginName=@L"
                .Parameters.Add("@D", SqlDbType.VarChar, 50).Value = vDisplayName
                .Parameters.Add("@S", SqlDbType.SmallInt).Value = vUser(0)
                .Parameters.Add("@L", SqlDbType.VarChar, 15).Value = vUser(1)
                .Connection.Open()
                .ExecuteNonQuery()
                Return True
            End With
        Catch vEx As Exception
            MsgBox(vEx.ToString, MsgBoxStyle.Critical, "Users.DisableUser")
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Wraps the password in "&lt;&lt;" and "&gt;&gt;", converts each character to one byte with
    ''' Asc, and returns the MD5 digest as lowercase hex. For example, "ab" is hashed as the six
    ''' bytes of "&lt;&lt;ab&gt;&gt;".
    ''' </summary>
    Private Function HashPasword(ByVal Password As String) As String
        Dim sReturn As String = ""
        Dim ByteVal As Byte

        Password = "<<" & Password & ">>"

        Dim Bytes(Password.Length - 1) As Byte
        For i As Integer = 0 To Password.Length - 1
            Bytes(i) = CByte(Asc(Password.Substring(i, 1)))
        Next

        Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
        Dim hash As Byte() = md5.ComputeHash(Bytes)

        For i As Integer = 0 To hash.Length - 1
            ByteVal = hash(i)
            ' Pads each byte to two hex digits: byte 10 gives "0a", and byte 255 gives "0ff",
            ' which Right trims to "ff". The 16 MD5 bytes therefore give 32 characters.
            sReturn += Right("0" & ByteVal.ToString("x"), 2)
        Next

        ' The digest is already exactly 32 characters, so Left keeps all of it.
        Return Left(sReturn, 32)
    End Function

End Class
