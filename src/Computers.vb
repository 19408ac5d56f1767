' Shows and manages the computers registered for the current site in the main form's list view.
' The constructor registers toolbar and context buttons, and Activate shows the list and loads it.
' OnAction sends the button tags to the add, delete and edit routines, and reloads the list when
' they return True. All database work goes through the parent configuration's shared SqlCommand
' and its connection, which each routine opens and closes around its own statements. Adding a
' computer also obtains a signed hash for it and can install free licences on it.
Imports System.Data.SqlClient

Public Class Computers
    Inherits Plugin

    Sub New(ByVal Parent As MainForm)

        ' pName, pIcon and pTag are set before ConnectTo, so the plugin is registered with them.
        pName = My.Resources.Resource.ComputerManagementNodeTitle
        pIcon = "computers"
        pTag = "computers"

        ConnectTo(Parent)

        AddSeparator()
        AddButton("add", My.Resources.Resource.BtnAdd, "add", MenuTypes.Top)
        AddButton("edit", My.Resources.Resource.BtnEditDescription, "doc_edit", MenuTypes.TopAndContext)
        AddSeparator()
        AddContextSeparator()
        AddButton("delete", My.Resources.Resource.BtnDelete, "delete", MenuTypes.TopAndContext)

    End Sub

    Public Overrides Sub Activate(ByVal Path As String)

        Parent.ListView.Visible = True
        Parent.pnlToolbar.Visible = True
        Parent.pnlGap.Visible = True
        Load()
        Parent.StatusLabel.Text = My.Resources.Resource.ComputerList

    End Sub

    Public Overrides Sub DeActivate()

        ' nezobrazovat
    End Sub


    Public Overrides Function OnAction(ByVal Action As Plugin.ActionTypes, ByVal Tag As String) As Boolean

        ' Returns True for the three known button tags, so the caller knows the action was
        ' handled; any other action or tag returns False.
        Select Case Action
            Case Plugin.ActionTypes.StripButtonClick
                Select Case Tag

                    Case "add"
                        If AddPC() Then Load()
                        Return True
                    Case "delete"
                        If RemovePC() Then Load()
                        Return True
                    Case "edit"
                        If EditPC() Then Load()
                        Return True

                End Select

        End Select


        '-- výchozí akce
        Return False


    End Function


    ''' <summary>
    ''' Rebuilds the list from scratch. A failure anywhere is written to the log instead of being
    ''' raised.
    ''' </summary>
    Private Sub Load()

        Try
            Dim table As New DataTable
            Dim apt As New SqlDataAdapter("SELECT ComputerName,Enabled,Description,LastLoginName,LastLoginTime FROM Computers where SiteId=@I", Parent.Config.SqlConnection)
            apt.SelectCommand.Parameters.Add("@I", SqlDbType.SmallInt).Value = Parent.Config.SiteId
            apt.Fill(table)

            With Parent.ListView
                .Clear()

                ' The first column is a narrow icon-only column, so the computer name sits in
                ' SubItems(1) and the description in SubItems(2), which is where RemovePC and
                ' EditPC read them.
                .Columns.Add("", 20, HorizontalAlignment.Left)
                .Columns.Add(My.Resources.Resource.ColumnComputer, 150, HorizontalAlignment.Left)
                .Columns.Add(My.Resources.Resource.ColumnDescription, 150, HorizontalAlignment.Left)
                .Columns.Add(My.Resources.Resource.ColumnLastLogin, 100, HorizontalAlignment.Left)
                .Columns.Add(My.Resources.Resource.ColumnLastUser, 100, HorizontalAlignment.Left)

                For Each row As DataRow In table.Rows
                    Dim descr As String = CStr(row("Description"))
                    Dim logTime = String.Format("{0:dd.MM.yy HH:mm}", row("LastLoginTime"))
                    Dim logName = String.Format("{0}", row("LastLoginName"))

                    ' A description stored as two single quotes and a formatted time of " - " are
                    ' both shown blank.
                    If descr = "''" Then descr = ""
                    If logTime = " - " Then logTime = ""

                    Dim lvIt As ListViewItem = .Items.Add("", IconIndex("computer"))
                    lvIt.SubItems.Add(row("ComputerName"))
                    lvIt.SubItems.Add(descr)
                    lvIt.SubItems.Add(logTime)
                    lvIt.SubItems.Add(logName)

                Next

            End With
        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the computer row was inserted, whether or not licences were installed
    ''' afterwards.
    ''' </summary>
    Private Function AddPC() As Boolean

        '-- přidání počítače, instalace licencí

        Dim serialNumber As String = Tools.GetSerialNumber
        Dim serverName As String = SystemInformation.ComputerName
        Dim userName As String = SystemInformation.UserName
        Dim domainName As String = SystemInformation.UserDomainName


        ' Each missing value is replaced with an empty string, so the message strings below can be
        ' built.
        If serialNumber Is Nothing Then serialNumber = ""
        If serverName Is Nothing Then serverName = ""
        If userName Is Nothing Then userName = ""
        If domainName Is Nothing Then domainName = ""

        Dim login As String
        Dim desc As String
        Dim dlg As New BridaTia.frmAddUser
        dlg.Text = My.Resources.Resource.AddComputer
        dlg.Label1.Text = My.Resources.Resource.ColumnName2
        dlg.Label2.Text = My.Resources.Resource.ColumnDescription
        dlg.txtLoginName.Text = serverName


        ' Cancelling throws OperationCanceledException out of this method rather than returning
        ' False.
        If dlg.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
            login = dlg.txtLoginName.Text
            desc = dlg.txtDisplayName.Text
        Else
            Throw New OperationCanceledException
        End If
        dlg = Nothing

        If login <> "" Then

            ' The serial number from Tools.GetSerialNumber belongs to the machine running this
            ' code. For any other name, the user is asked to type that computer's serial number.
            If login <> serverName Then
                serialNumber = InputBox(My.Resources.Resource.MsgAddComputerSerialNumber & " " & login & "'." & vbCrLf & vbCrLf & My.Resources.Resource.ComputerSerialNumberMsg1 & " '" & login & "' " & My.Resources.Resource.ComputerSerialNumberMsg2 & " 'ZobrazSerioveCislo.exe'", My.Resources.Resource.ComputerSerialNumber)
            End If
        Else
            Return False
        End If


        Dim msg = String.Format("SiteId='{0}' SerialNumber='{1}'", Parent.Config.SiteId, serialNumber)
        Dim data = String.Format("PcName='{0}' DomainName='{1}' ServerName='{2}' UserName='{3}'", login, domainName, serverName, userName)
        ' The site and serial number, plus the names, are passed to the parent's OpenXmlDoc as a
        ' SignedHash document. The SignedHash attribute of the returned root element is stored
        ' with the computer.
        Dim signedHash As String = Parent.OpenXmlDoc("", MainForm.DocTypes.SignedHash, msg, data, "").SelectSingleNode("/*").Attributes("SignedHash").Value

        ' Cut to 30 characters to fit the VarChar(30) ComputerName parameter; the hash above was
        ' built from the full name.
        login = Left(login, 30)

        With Parent.Config.SqlCommand

            Try
                .CommandText = "INSERT INTO Computers(SiteID,ComputerName,SignedHash,Description) VALUES(@I,@N,@SH,@D)"
                .Parameters.Add("@I", SqlDbType.SmallInt).Value = Parent.Config.SiteId
                .Parameters.Add("@N", SqlDbType.VarChar, 30).Value = login
                .Parameters.Add("@SH", SqlDbType.VarChar, 250).Value = signedHash
                .Parameters.Add("@D", SqlDbType.VarChar, 250).Value = desc

                .Connection.Open()
                .ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, My.Resources.Resource.AddComputer)
                Return False
            Finally
                .Connection.Close()
            End Try

        End With

        If MsgBox(String.Format(My.Resources.Resource.InstallLicencesQuestion, login), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Instalace licencí") = MsgBoxResult.Yes Then

            Try
                With Parent.Config.SqlCommand
                    ' Adds one enabled installation row for the new computer for each licence
                    ' detail of this site that still has room. For example, a licence with
                    ' UsedCount 3 and ComputersCount 5 is installed, while one at 5 and 5 is
                    ' skipped.
                    .CommandText = "INSERT INTO Instalations(SiteID,ComputerName,ApplicationCode,ModuleCode,LicenceID,Enabled) SELECT SiteID,@N,ApplicationCode,ModuleCode,LicenceID,1 FROM vwLicencedetails WHERE UsedCount<ComputersCount AND SiteID=@I"
                    ' The shared command still holds the parameters of the insert above, so they
                    ' are cleared before new ones are added.
                    .Parameters.Clear()
                    .Parameters.Add("@N", SqlDbType.VarChar, 30).Value = login
                    .Parameters.Add("@I", SqlDbType.SmallInt).Value = Parent.Config.SiteId
                    .Connection.Open()
                    .ExecuteNonQuery()
                End With
            Catch ex As Exception
                ' A licence failure is only reported; the computer stays added and True is still
                ' returned.
                MsgBox(ex.ToString, MsgBoxStyle.Critical, "Computers.Add")
            Finally
                Parent.Config.SqlConnection.Close()
            End Try

        End If
        Return True
    End Function

    ''' <summary>
    ''' With no selection, the function ends without a return value, so False comes back and nothing
    ''' is reloaded.
    ''' </summary>
    Function RemovePC() As Boolean
        'odstranění počítače
        If Parent.ListView.SelectedItems.Count = 0 Then
            Exit Function
        End If

        Dim compName As String = Parent.ListView.SelectedItems(0).SubItems(1).Text

        If MsgBox(String.Format(My.Resources.Resource.DeleteComputerQuestion, compName), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, My.Resources.Resource.DeleteComputerTitle) = MsgBoxResult.No Then
            Return False
        End If

        With Parent.Config.SqlCommand

            Try
                .CommandType = CommandType.Text
                .Parameters.Add("@N", SqlDbType.VarChar, 30).Value = compName
                .Connection.Open()
                ' Installations are deleted before the computer, both in one transaction, so a
                ' failure rolls back both deletes.
                .Transaction = .Connection.BeginTransaction

                .CommandText = "DELETE Instalations WHERE ComputerName=@N"
                .ExecuteNonQuery()

                .CommandText = "DELETE Computers WHERE ComputerName=@N"
                .ExecuteNonQuery()

                .Transaction.Commit()

            Catch ex As Exception
                If .Transaction IsNot Nothing Then .Transaction.Rollback()
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Computers.Delete")
            Finally
                .Connection.Close()
            End Try

        End With

        ' The list is reloaded here, and returning True also makes OnAction reload it.
        Activate("")
        Return True
    End Function

    ''' <summary>
    ''' Like RemovePC, returns False without a selection. Cancelling the dialog also returns False
    ''' and leaves the database unchanged.
    ''' </summary>
    Function EditPC() As Boolean
        'editace PC
        If Parent.ListView.SelectedItems.Count = 0 Then
            Exit Function
        End If

        Dim login As String
        Dim desc As String
        Dim dialog As New BridaTia.frmAddUser

        login = Parent.ListView.SelectedItems(0).SubItems(1).Text
        desc = Parent.ListView.SelectedItems(0).SubItems(2).Text


        dialog.Text = My.Resources.Resource.AddComputer
        dialog.Label1.Text = My.Resources.Resource.ColumnName2
        dialog.Label2.Text = My.Resources.Resource.ColumnDescription
        dialog.txtLoginName.Text = login
        dialog.txtDisplayName.Text = desc
        ' The name is read-only, so only the description can change; the name identifies the row
        ' to update.
        dialog.txtLoginName.ReadOnly = True

        If dialog.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
            desc = dialog.txtDisplayName.Text
        Else
            Return False
        End If

        dialog = Nothing

        With Parent.Config.SqlCommand
            Try
                .CommandType = CommandType.Text
                .CommandText = "UPDATE Computers SET Description=@D where ComputerName=@N"
                .Parameters.Add("@N", SqlDbType.VarChar, 30).Value = login
                .Parameters.Add("@D", SqlDbType.VarChar, 250).Value = desc
                .Connection.Open()
                .ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical, "Computers.Delete")
            Finally
                .Connection.Close()
            End Try

        End With

        Activate("")
        Return True
    End Function

End Class
