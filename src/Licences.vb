Imports System.Windows.Forms
Imports System.Xml
Imports BridaTia.Plugin
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

Public Class Licences
    Inherits Plugin

    ''' <summary>
    ''' Sets the tree name, icon key and tag before ConnectTo(Parent), then adds one top-menu button
    ''' between two separators.
    ''' </summary>
    Public Sub New(ByVal Parent As MainForm)
        pName = My.Resources.Resource.LicenceNodeTitle
        pIcon = "keys"
        pTag = "licences"

        ConnectTo(Parent)

        'add menu buttons
        AddSeparator()
        ' The tag "update" is the value OnAction matches for StripButtonClick. Changing it here
        ' means changing the Case in OnAction too.
        AddButton("update", My.Resources.Resource.BtnUpdateLicence, "run2", Plugin.MenuTypes.Top)
        AddSeparator()
    End Sub

    ''' <summary>
    ''' Makes the shared list view and toolbar visible, then refills the list through Load. The Path
    ''' argument is ignored, so Update can call Activate("") to refresh the view.
    ''' </summary>
    Public Overrides Sub Activate(ByVal Path As String)
        With Parent
            .ListView.Visible = True
            .pnlToolbar.Visible = True
            .pnlGap.Visible = True

            Load()

            .StatusLabel.Text = My.Resources.Resource.LblLicences
        End With
    End Sub

    Public Overrides Sub DeActivate()
    End Sub

    ''' <summary>
    ''' Only a StripButtonClick with tag "update" is handled, and that branch always returns True.
    ''' Any other action or tag falls out of the Select, so the function returns the Boolean default
    ''' False.
    ''' </summary>
    Public Overrides Function OnAction(ByVal Action As Plugin.ActionTypes, ByVal Tag As String) As Boolean
        Select Case Action
            Case Plugin.ActionTypes.StripButtonClick
                Select Case Tag
                    Case "update"
                        ' Steps run in a fixed order, and each can stop the chain. First it checks
                        ' for a newer licence, then runs the update application. Next, if that
                        ' application node is present, the user confirms its update. Only then is
                        ' the licence data written through Update.
                        If Not ExistNewLicence() Then
                            Parent.Log.WriteLine(My.Resources.Resource.NewLicenceNotFound)
                            Return True
                        Else
                            Parent.Log.WriteLine(My.Resources.Resource.NewLicenceFound, ILogWriter.LineStyle.Proggress)
                        End If

                        If Not Parent.RunUpdateApp(False) Then
                            Return True
                        End If

                        If ContainsPigmatic() Then
                            If Not UpdatePigmaticApplication() Then
                                Return True
                            End If
                        End If

                        ' Update already calls Activate, which calls Load. This Load refreshes the
                        ' list a second time after a successful update.
                        If Update() Then
                            Load()
                        End If

                        Return True
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Rebuilds the list view from scratch: it clears it, defines seven columns and adds one row
    ''' per licence detail of the configured site. The first column is empty and carries only the
    ''' key icon.
    ''' </summary>
    Private Sub Load()
        With Parent.ListView
            .Clear()
            .Columns.Add("", 20, HorizontalAlignment.Left)
            .Columns.Add(My.Resources.Resource.ColApplication, 100, HorizontalAlignment.Left)
            .Columns.Add(My.Resources.Resource.ColModule, 100, HorizontalAlignment.Left)
            .Columns.Add(My.Resources.Resource.ColCount, 50, HorizontalAlignment.Left)
            .Columns.Add(My.Resources.Resource.ColUsedCount, 50, HorizontalAlignment.Left)
            .Columns.Add(My.Resources.Resource.ColExpirationDate, 100, HorizontalAlignment.Left)
            .Columns.Add(My.Resources.Resource.QuantitativeLimit, 95, HorizontalAlignment.Right)

            With Parent.Config.SqlCommand
                Try
                    Dim ImageIndex As Integer = IconIndex("key")
                    ' The query runs on the shared Parent.Config.SqlCommand. CommandText and
                    ' parameters set here stay on that command object for later use.
                    .CommandText = "SELECT ApplicationName,ModuleName,ComputersCount,UsedCount,ExpirationDate,Limit FROM vwLicenceDetails WHERE SiteID=@i"
                    .Parameters.Add(New SqlClient.SqlParameter("@i", Parent.Config.SiteId))
                    .Connection.Open()

                    Dim reader As SqlDataReader = .ExecuteReader
                    While reader.Read
                        With Parent.ListView.Items.Add("", ImageIndex)
                            .SubItems.Add(reader.GetString(0))
                            .SubItems.Add(reader.GetString(1))
                            ' Columns 2 to 4 are added with GetValue, so each value goes through
                            ' Visual Basic's implicit conversion to String when it becomes a
                            ' subitem.
                            .SubItems.Add(reader.GetValue(2))
                            .SubItems.Add(reader.GetValue(3))
                            .SubItems.Add(reader.GetValue(4))
                            ' A NULL limit shows as an empty cell. Otherwise the custom format
                            ' puts a literal space before the last three digits, so 12345 shows as
                            ' "12 345".
                            If reader.IsDBNull(5) Then
                                .SubItems.Add("")
                            Else
                                .SubItems.Add(String.Format("{0:# ##0}", reader.GetInt32(5)))
                            End If
                        End With
                    End While
                    reader.Close()
                Catch ex As Exception
                    Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                Finally
                    .Connection.Close()

                End Try
            End With
        End With

    End Sub

    Private Function ContainsPigmatic() As Boolean
        ' Holding the Control key while this runs makes it report False. This skips both the
        ' application update in OnAction and the statistics upload in Update. It also returns
        ' False when no application tree is loaded.
        If (Control.ModifierKeys And Keys.Control) = Keys.Control OrElse Parent.Applications Is Nothing Then Return False

        ' Only the direct children of the root node are checked, and the text must match exactly,
        ' with case.
        For Each Node As TreeNode In Parent.Applications.RootNode.Nodes
            If Node.Text = "Pigmatic" Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Returns False only when the user answers No, which stops OnAction before any licence data is
    ''' written. On Yes, the Config flag ForcePigmatic22 picks which version string goes to
    ''' Applications.Update, and the function returns True whatever that call does.
    ''' </summary>
    Private Function UpdatePigmaticApplication() As Boolean

        Dim Msg As String = My.Resources.Resource.PigmaticUpdate1
        Dim Msg1 As String = My.Resources.Resource.PigmaticUpdate2
        Dim Msg2 As String = My.Resources.Resource.PigmaticUpdate3

        If MessageBox.Show(Parent, Msg1 + vbCrLf + vbCrLf + Msg2, Msg, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
            Return False
        Else
            If Parent.Config.ForcePigmatic22 = True Then
                Parent.Applications.Update("PIG", "2022", "", "", Parent.Config.DefaultCompatibilityLevelYear, "UpdateLicences", True, True, True, True)
            Else
                Parent.Applications.Update("PIG", "2007.01", "", "", Parent.Config.DefaultCompatibilityLevelYear, "UpdateLicences", True, True, True, True)
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Walks the database list and picks the rows that belong to the configured site and whose name
    ''' starts with the prefix, ignoring case. It returns the first non-empty statistics result, or
    ''' "" if none gives one.
    ''' </summary>
    Private Function RunStatistics() As String
        Dim siteid As Integer = Parent.Config.SiteId

        For Each row As DataRow In Parent.Applications.DalroriaDatabaseFiles.Rows
            Dim database As String = row("DatabaseName")
            If row("SiteID") = siteid AndAlso database.StartsWith("Pigmatic", StringComparison.InvariantCultureIgnoreCase) Then
                Dim statistics As String = RunStatistics(database, siteid)
                If Not String.IsNullOrEmpty(statistics) Then
                    Return statistics
                End If
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Opens the shared connection, switches it to the named database and runs the statistics
    ''' procedure. Any failure is logged and leaves result as "". The caller then tries the next
    ''' matching database.
    ''' </summary>
    Private Function RunStatistics(ByVal database As String, ByVal siteid As Integer) As String
        Dim result As String = ""

        With Parent.Config.SqlCommand
            Try
                .Connection.Open()
                .Connection.ChangeDatabase(database)
                .CommandText = "EXEC spStatistics @id"
                .Parameters.AddWithValue("@Id", siteid)
                result = .ExecuteScalar()

            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Finally
                .Connection.Close()

            End Try
        End With

        Return result
    End Function

    ''' <summary>
    ''' Compares the licence data stored locally with the licence identity returned by
    ''' Parent.OpenXmlDoc. It reports True when either the remote detail ID is higher or the
    ''' expiration dates differ.
    ''' </summary>
    Function ExistNewLicence() As Boolean
        Dim XMLDocID As String = ""
        Dim eLICENCEID As Integer = 0
        ' If the query returns NULLs, the local values stay at ID 0 and today's date. Any positive
        ' remote ID, or any other remote expiration date, then counts as new.
        Dim eLICENCEEXPIRATION As DateTime = Today
        Dim lDETAILSID As Integer = 0
        Dim lDETAILSEXPIRATION As DateTime = Today

        With Parent.Config.SqlCommand
            Try
                .Connection.Open()

                .CommandTimeout = Parent.Config.SqlTimeOut
                .CommandType = CommandType.Text
                .CommandText = "select max(L.ExpirationDate),max(D.RowID) " & _
                        "from Licences L " & _
                        "inner join LicenceDetails D on D.LicenceID=L.LicenceID " & _
                        "where L.SiteId=@SiteId"
                .Parameters.AddWithValue("@SiteId", Parent.Config.SiteId)

                Dim reader As SqlDataReader = .ExecuteReader()

                If reader.Read Then
                    If Not reader.IsDBNull(0) Then eLICENCEEXPIRATION = reader.GetDateTime(0)
                    If Not reader.IsDBNull(1) Then eLICENCEID = reader.GetInt32(1)
                End If
                reader.Close()

            Catch ex As Exception
                ' A database error is treated as "no new licence". OnAction then logs the
                ' not-found message and stops.
                Return False
            Finally
                .Connection.Close()

            End Try
        End With

        Dim xmlEntry As XmlElement = Parent.OpenXmlDoc(XMLDocID, MainForm.DocTypes.LicenceId, "", "", "").DocumentElement
        ' A non-empty Err attribute, or an ID or Expiration that fails to parse, makes the
        ' function return False.
        Dim Err As String = xmlEntry.Attributes("Err").Value
        If Err <> "" Then
            Parent.Log.WriteLine(Err, ILogWriter.LineStyle.Err)
            Return False
        Else
            If Not Integer.TryParse(xmlEntry.Attributes("ID").Value, lDETAILSID) Then Return False
            If Not Date.TryParse(xmlEntry.Attributes("Expiration").Value, lDETAILSEXPIRATION) Then Return False
        End If
        ' Example: the local maximum RowID is 41 and the remote ID is 42, which gives True. With
        ' equal IDs, True still follows if the expiration dates differ at all, even when the
        ' remote one is earlier.
        Return (lDETAILSID > eLICENCEID) OrElse ((lDETAILSEXPIRATION <> eLICENCEEXPIRATION))
    End Function

    Public Function Update() As Boolean
        Dim AppCount As Integer
        Dim Err As String = ""

        Try
            Dim Data As String = ""
            ' Statistics are gathered only when the application node is found. They are turned
            ' into UTF-8 bytes, then into Base64 with "+" replaced by "-" and "/" by "_". A Base64
            ' text "ab+/" becomes "ab-_". Padding "=" is kept.
            If ContainsPigmatic() Then
                Dim Stats As String = RunStatistics()
                Dim Plain As Byte() = (New UTF8Encoding).GetBytes(Stats)
                Data = Convert.ToBase64String(Plain).Replace("+", "-").Replace("/", "_")


            End If
            Parent.Log.WriteLine(My.Resources.Resource.LogUpdateLicence, ILogWriter.LineStyle.Title)

            Dim xmlRequest As XmlDocument = Parent.OpenXmlDoc(Err, MainForm.DocTypes.Licences, Data, "", "")
            ' The "#save#" value in Err switches to the offline path. The user downloads a licence
            ' file through SaveFile, the database is not touched, and the function reports
            ' success.
            If Err = "#save#" Then
                SaveFile()
                Return True
            End If

            With Parent.Config.SqlCommand
                Try
                    .Connection.Open()
                    .CommandTimeout = Parent.Config.SqlTimeOut
                    .CommandType = CommandType.StoredProcedure
                    ' The whole request document goes to spUpdateApp as one Xml-typed parameter
                    ' named XML.
                    .Parameters.Add("XML", SqlDbType.Xml).Value = xmlRequest.OuterXml
                    .CommandText = "spUpdateApp"
                    .ExecuteNonQuery()

                    Parent.Log.WriteLine(My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Description, AppCount)
                    Parent.Log.WriteLine(My.Resources.Resource.LogLicenceUpdateSucceeded, ILogWriter.LineStyle.Title)

                Catch ex As Exception
                    If Not .Transaction Is Nothing Then .Transaction.Rollback()
                    Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                    Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
                    Parent.Log.WriteLine(My.Resources.Resource.LogLicenceUpdateFailed, ILogWriter.LineStyle.Title)
                    Return False
                Finally
                    .Connection.Close()
                End Try
            End With

            ' After a successful write, this asks the plugin registered as "apps" to reload. It
            ' then reactivates this view so the list shows the new licence rows.
            Parent.GetPlugin("apps").OnAction(Plugin.ActionTypes.StripButtonClick, "Reload")

            Activate("")

        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Exit Function
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Asks for a licence ID, password and target folder, downloads the licence XML from the
    ''' configured web server, and saves it as "&lt;site description&gt;.licence" in that folder.
    ''' Cancelling the dialog leaves without any change.
    ''' </summary>
    Public Sub SaveFile()
        Try
            Dim fra As New frmSaveLicence
            fra.txtPath.Text = Parent.Config.OfflineFiles

            Dim ID As Integer
            Dim Password As String
            Dim Path As String
            Select Case fra.ShowDialog(Parent)
                Case DialogResult.OK
                    ' The ID text is converted implicitly to Integer. Non-numeric input throws,
                    ' and the outer Catch logs it.
                    ID = fra.TxtID.Text
                    Password = fra.txtPassword.Text
                    Path = fra.txtPath.Text
                Case Else
                    Exit Sub
            End Select
            fra = Nothing

            Parent.Refresh()

            ' The target folder is created before the download, so it exists even if the download
            ' later fails.
            IO.Directory.CreateDirectory(Path)

            Parent.Log.Clear()
            Parent.Log.WriteLine(My.Resources.Resource.LogLicenceFileDownloading, ILogWriter.LineStyle.Title)

            Dim myConfig As Config = Parent.Config
            Dim Uri As String = "http://" & myConfig.WebServer & "/xml/install.aspx?id=" & ID & "&pwd=" & System.Uri.EscapeDataString(Password) & "&PM=" & myConfig.ApiVersion
            Dim ConnectingWith As String = My.Resources.Resource.MsgConnectingWith & " " & myConfig.WebServer
            myConfig = Nothing
            Parent.Log.WriteLine(ConnectingWith, ILogWriter.LineStyle.Proggress)

            Dim Doc As New XmlDocument
            ' With no resolver, Load does not fetch external resources that the downloaded
            ' document refers to.
            Doc.XmlResolver = Nothing
            Doc.Load(Uri)
            Parent.Log.WriteLine(ConnectingWith & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True)

            Dim xmlDoc As XmlElement = Doc.DocumentElement
            Dim Err As String = xmlDoc.Attributes("Err").Value
            If Err <> "" Then
                Parent.Log.WriteLine(Err, ILogWriter.LineStyle.Err)
                Exit Sub
            End If

            Dim site As String
            ' The file name comes from the site description, so the response must hold exactly one
            ' Sites/Site. Zero or several give the bad-format message and nothing is saved.
            If xmlDoc.SelectNodes("Sites/Site").Count = 1 Then
                site = xmlDoc.SelectSingleNode("Sites/Site").Attributes("Description").Value
            Else
                Parent.Log.WriteLine(My.Resources.Resource.LogLicenceFileBadFormat, ILogWriter.LineStyle.Err)
                Exit Sub
            End If

            Uri = Path & "\" & site & ".licence"
            ' The site description could contain path parts. The full path of the target file must
            ' start with the chosen folder plus a trailing separator, compared without case. For
            ' example, a description of "..\x" resolves to the parent folder and is rejected.
            Dim BaseFolder As String = IO.Path.GetFullPath(Path).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            If Not IO.Path.GetFullPath(Uri).StartsWith(BaseFolder, StringComparison.OrdinalIgnoreCase) Then
                Parent.Log.WriteLine(My.Resources.Resource.LogLicenceFileBadFormat, ILogWriter.LineStyle.Err)
                Exit Sub
            End If
            Parent.Log.WriteLine(My.Resources.Resource.LogSaving & " " & Uri, ILogWriter.LineStyle.Proggress)
            Doc.Save(Uri)
            Parent.Log.WriteLine(My.Resources.Resource.LogSaving & " " & Uri & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            xmlDoc = Nothing

        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
            Exit Sub
        End Try
    End Sub

End Class
