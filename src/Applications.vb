Imports System.Xml
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.IO.Compression
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

''' <summary>
''' Tree plugin that lists applications with their modules, roles, databases and languages from the
''' configuration database, plus a replication branch of send and receive database files. Activate
''' rebuilds the shared list view and toolbar for the selected path. OnAction turns toolbar clicks,
''' check-box changes and background completions into the database, licence, replication and update
''' operations below. These work through the host configuration's SqlCommand or SqlConnection and
''' open and close the connection around each use.
''' </summary>
Public Class Applications
    Inherits Plugin

    ''' <summary>
    ''' Toolbar and context-menu buttons, in the order the constructor adds them: 0 update, 1 add
    ''' database, 2 shrink, 3 and 10 restore, 4 add data source, 5 load data, 6 create batch, 7 send
    ''' batch, 8 manual send, 9 save backup, 11 delete, 12 force insert, 13 properties, 14 update
    ''' database, 15 join batches, 16 reload. Activate and OnAction refer to them only by these
    ''' indexes, so inserting a button shifts every later index. An upper bound of 16 gives 17
    ''' slots.
    ''' </summary>
    Private pButtons(16) As ToolStripButton
    ''' <summary>
    ''' Four top separators (upper bound 3). Activate hides all of them first and then shows the
    ''' ones each view needs.
    ''' </summary>
    Private pSep(3) As ToolStripSeparator
    ''' <summary>
    ''' Context-menu separator between the per-database commands and the update-database command. It
    ''' is shown only in the plain database file list.
    ''' </summary>
    Private pContSep As ToolStripSeparator

    ''' <summary>
    ''' Sibling of the plugin's root node that holds the send and receive branches. Load creates it
    ''' once and Reload only empties it, so repeated reloads don't add a second branch.
    ''' </summary>
    Private ReplicationRootNode As TreeNode
    ''' <summary>
    ''' Creates, sends and confirms data batches and adds data sources for the replication views. It
    ''' is built after the first Load in the constructor.
    ''' </summary>
    Private DataBatchesManager As DataBatchesManager

    ''' <summary>
    ''' Applications keyed by ApplicationCode, because LoadApplications sets that column as the
    ''' primary key. Rows.Find with a code therefore returns the current application's version.
    ''' </summary>
    Public DalroriaApplications As DataTable
    ''' <summary>
    ''' Modules per application. Load attaches each one to the application node with the same
    ''' ApplicationCode.
    ''' </summary>
    Public DalroriaModules As DataTable
    ''' <summary>
    ''' Roles matched to module nodes by both application and module code. Disabled roles are
    ''' included only when Ctrl was held while loading.
    ''' </summary>
    Public DalroriaRoles As DataTable
    ''' <summary>
    ''' Logical database names per application. Each becomes a database node under its application.
    ''' </summary>
    Public DalroriaDatabases As DataTable
    ''' <summary>
    ''' Physical database files of this site from spGetDatabasesData, keyed by Id, with an added
    ''' SqlVersion column. They feed the replication branches, the database file lists and the
    ''' Updater.
    ''' </summary>
    Public DalroriaDatabaseFiles As DataTable
    ''' <summary>
    ''' Language rows per application with Enabled and IsDefault flags. SetLng reloads this table
    ''' after each change.
    ''' </summary>
    Public DalroriaLanguages As DataTable
    ''' <summary>
    ''' Application code of the last module list or database list shown. The update and
    ''' update-database commands act on it.
    ''' </summary>
    Dim pCurrentApp As String
    ''' <summary>
    ''' Version of pCurrentApp, read from the applications table when its module list is shown. The
    ''' update command passes it to Update.
    ''' </summary>
    Dim pCurrentVer As String
    ''' <summary>
    ''' Current database. It holds the logical name from a database path, or the file name of a
    ''' replication view. The replication buttons and the data-source check handler switch the
    ''' connection to it.
    ''' </summary>
    Dim pCurrentDB As String
    ''' <summary>
    ''' Schema part of a path written as name.schema, or empty for a plain database. When it is set,
    ''' check changes don't attach or detach anything, and updatedb passes it to Update.
    ''' </summary>
    Dim pCurrentSchema As String
    ''' <summary>
    ''' Path last passed to Activate. OnAction reactivates it after each command and splits it to
    ''' recover the database and file names of replication views.
    ''' </summary>
    Dim pCurrentPath As String

    ''' <summary>
    ''' Data sources of the current receive database, keyed by SiteID. LoadDataSources fills it and
    ''' ShowDataSources draws it.
    ''' </summary>
    Private pDS As DataTable
    ''' <summary>
    ''' Data batches of the current send database, newest first, keyed by BatchNumber.
    ''' </summary>
    Private pDB As DataTable

    ''' <summary>
    ''' Sets the node's title, icon and tag and attaches to the main form. It then creates every
    ''' button and separator in the index order the other methods rely on, builds the tree and
    ''' expands it.
    ''' </summary>
    Public Sub New(ByVal Parent As MainForm)

        MyBase.New()


        pName = My.Resources.Resource.AppNodeTitle
        pIcon = "applications"
        pTag = "apps"
        ConnectTo(Parent)

        pSep(0) = AddSeparator()
        pButtons(0) = AddButton("update", My.Resources.Resource.UpdateApp, "run2", MenuTypes.Top)
        pButtons(1) = AddButton("adddb", My.Resources.Resource.AddDb, "database", MenuTypes.Top)
        pButtons(2) = AddButton("shrinkdb", My.Resources.Resource.ShrinkDb, "database2", MenuTypes.Top)
        pButtons(3) = AddButton("restoredb", My.Resources.Resource.RestoreDb, "database_go", MenuTypes.Top)
        pButtons(4) = AddButton("adddatasource", My.Resources.Resource.AddDataSource, "server_add", MenuTypes.Top)
        pButtons(5) = AddButton("loaddata", My.Resources.Resource.LoadData, "run2", MenuTypes.Top)
        pButtons(6) = AddButton("createdatabatch", My.Resources.Resource.CreateDataBatch, "script", MenuTypes.Top)
        pButtons(7) = AddButton("senddatabatch", My.Resources.Resource.SendDataBatch, "mail_closed", MenuTypes.Top)
        pSep(1) = AddSeparator()
        pButtons(8) = AddButton("manualsend", My.Resources.Resource.ManualSend, "hand", MenuTypes.Top)
        pButtons(9) = AddButton("savedb", My.Resources.Resource.SaveDb, "doc_save", MenuTypes.Top)
        pButtons(10) = AddButton("restoredb", My.Resources.Resource.RestoreDb, "folder", MenuTypes.Top)
        pButtons(11) = AddButton("deletedb", My.Resources.Resource.DeleteDb, "delete", MenuTypes.Context)
        pButtons(12) = AddButton("forceinsert", My.Resources.Resource.ForceInsert, "user_edit", MenuTypes.Context)
        pButtons(13) = AddButton("renamedb", My.Resources.Resource.Properties, "doc_edit", MenuTypes.Context)
        pContSep = AddContextSeparator()
        pButtons(14) = AddButton("updatedb", My.Resources.Resource.UpdateDb, "run2", MenuTypes.Context)
        pSep(2) = AddSeparator()
        pButtons(15) = AddButton("joinbatch", My.Resources.Resource.JoinBatches, "doc_save", MenuTypes.Context)

        ' The reload button uses a literal caption instead of a resource string. Activate shows it
        ' only in the plain database file list.
        pButtons(16) = AddButton("reload", "Reload", "arrow_refresh", MenuTypes.Top)
        pSep(3) = AddSeparator()

        ' Load runs before the replication manager exists; nothing in Load touches it.
        Load()
        RootNode.Expand()

        ' The manager gets the host's config, log and form. Its Uploader results are read back
        ' when an uploadfiles background process completes.
        DataBatchesManager = New DataBatchesManager(Parent.Config, Parent.Log, Parent)

    End Sub


    ''' <summary>
    ''' Load only adds nodes, so both the application tree and the replication branch are emptied
    ''' first; without this, every reload would duplicate them. The replication root node itself
    ''' stays, and Load reuses it.
    ''' </summary>
    Public Sub Reload()
        RootNode.Nodes.Clear()
        ReplicationRootNode.Nodes.Clear()
        Load()
        RootNode.Expand()
    End Sub
    ''' <summary>
    ''' Reads all lookup tables and builds one node per application with module, role, database and
    ''' language children. It then fills the replication send and receive branches from the database
    ''' files table. A failing query is logged and ends the method before any node is added.
    ''' </summary>
    Sub Load()

        Dim AppNode As TreeNode
        Dim ModNode As TreeNode
        Dim DbNode As TreeNode

        Dim row As DataRow
        Dim drs As DataRow
        Dim LngCode

        Try
            ' The language code is wrapped in single quotes because the Load queries append it
            ' straight into their SQL text. A code X becomes 'X'.
            LngCode = "'" & Parent.Config.DefaultLanguage.ToString & "'"
            DalroriaApplications = LoadApplications(LngCode)
            DalroriaModules = LoadModules(LngCode)
            DalroriaRoles = LoadRoles(LngCode)
            DalroriaDatabases = LoadDatabases()
            DalroriaDatabaseFiles = LoadDatabaseFiles()
            DalroriaLanguages = LoadLanguages()

        Catch ex As Exception
            ' Any failing query ends Load here, so the tree is left as the caller left it; after
            ' Reload that means empty.
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
            Exit Sub
        End Try

        ' One node per application. Tag and Name both hold the code, so RootNode.Nodes.Item(code)
        ' in ConfirmUpdate and the update dialog finds the node by key.
        For Each row In DalroriaApplications.Rows
            'vytvori uzel
            AppNode = RootNode.Nodes.Add(row.Item("ApplicationName"))
            AppNode.Tag = row.Item("ApplicationCode")
            AppNode.Name = row.Item("ApplicationCode")
            AppNode.ImageKey = "application"
            AppNode.SelectedImageKey = "application"

            'vlozi moduly
            For Each drs In DalroriaModules.Rows
                ' A module row lands only under the application with the same code. Rows whose
                ' code matches no application are never shown.
                If drs("ApplicationCode") = AppNode.Tag Then

                    ModNode = AppNode.Nodes.Add(drs.Item("ModuleName"))
                    ModNode.Tag = drs.Item("ModuleCode")
                    ModNode.ImageKey = "module"
                    ModNode.SelectedImageKey = "module"

                    ' Roles need both codes to match, so a module code that also exists in another
                    ' application doesn't pick up that application's roles.
                    For Each tmp As DataRow In DalroriaRoles.Rows
                        If tmp("ApplicationCode") = AppNode.Tag AndAlso _
                           tmp("ModuleCode") = ModNode.Tag Then
                            Dim RoleNode As TreeNode
                            RoleNode = ModNode.Nodes.Add(tmp.Item("RoleName"))
                            RoleNode.Tag = tmp.Item("RoleCode")
                            RoleNode.ImageKey = "shield"
                            RoleNode.SelectedImageKey = "shield"
                        End If
                    Next

                End If
            Next

            'pripoji databaze pro app
            For Each drs In DalroriaDatabases.Rows
                ' The lowercase column name still resolves, because DataRow lookup by column name
                ' falls back to a case-insensitive match.
                If drs("applicationCode") = AppNode.Tag Then
                    DbNode = AppNode.Nodes.Add(drs("DatabaseName"))
                    ' The Database\ prefix marks these nodes, so a path made of the application,
                    ' 'Database' and the name reaches the database file branch in Activate.
                    DbNode.Tag = "Database\" & DbNode.Text
                    DbNode.ImageKey = "database"
                    DbNode.SelectedImageKey = "database"
                End If
            Next

            'vlozi jazyky
            AppNode.Nodes.Add("LNG", My.Resources.Resource.LngNodeTitle, "book_closed", "book_closed")

        Next

        Dim ReplicationNode As TreeNode
        Dim DatabaseNode As TreeNode
        ' The replication root is created only on the first Load and is added next to the plugin's
        ' root, not under it.
        If ReplicationRootNode Is Nothing Then
            ReplicationRootNode = RootNode.Parent.Nodes.Add("batches", My.Resources.Resource.ReplicationNodeTitle, "chain", "chain")
            ReplicationRootNode.Tag = "apps\replication"
        End If

        ' Send branch: files flagged as replication sources. Each child's Tag is just the file
        ' name, which Activate reads as the third path segment to load that database's batches.
        ReplicationNode = ReplicationRootNode.Nodes.Add("send", My.Resources.Resource.SendRepplicationNodeTitle, "arrow_right2", "arrow_right2")
        For Each row In DalroriaDatabaseFiles.Rows
            If CBool(row("IsReplicationSource")) Then
                ' When a description exists it is appended in brackets, so file F with description
                ' D shows as 'F (D)'. The node key stays the bare file name.
                If row("Description") = "" Then
                    DatabaseNode = ReplicationNode.Nodes.Add(row("FileName"), row("FileName"), "database2", "database2")
                Else
                    DatabaseNode = ReplicationNode.Nodes.Add(row("FileName"), row("FileName") & " (" & row("Description") & ")", "database2", "database2")
                End If
                DatabaseNode.Tag = row("FileName")
            End If
        Next
        ' Receive branch: files flagged as replication targets.
        ReplicationNode = ReplicationRootNode.Nodes.Add("receive", My.Resources.Resource.ReceiveReplicationNodeTitle, "arrow_left2", "arrow_left2")
        For Each row In DalroriaDatabaseFiles.Rows
            If CBool(row("IsReplicationTarget")) Then
                If row("Description") = "" Then
                    DatabaseNode = ReplicationNode.Nodes.Add(row("FileName"), row("FileName"), "database2", "database2")
                Else
                    DatabaseNode = ReplicationNode.Nodes.Add(row("FileName"), row("FileName") & " (" & row("Description") & ")", "database2", "database2")
                End If
                ' Receive tags carry the database name and the file name. A path under
                ' replication\receive therefore has four segments: the third is the database name
                ' and the fourth the file name, as Activate, adddatasource and loaddata read them.
                DatabaseNode.Tag = row("DatabaseName") & "\" & row("FileName")
            End If
        Next
        ReplicationRootNode.Expand()
    End Sub

    ''' <summary>
    ''' Selects applications with name and description translated into the given language when a
    ''' matching resource exists, and the base columns otherwise (isnull fallback). The resource
    ''' codes are the application code and the code plus _DESC.
    ''' </summary>
    Private Function LoadApplications(ByVal LngCode As String) As DataTable
        Dim Sql
        Sql = " SELECT" & _
              "    A.ApplicationCode," & _
              "    isnull(R1.ResValue, A.ApplicationName) ApplicationName," & _
              "    isnull(R2.ResValue, A.Description) Description," & _
              "    A.ApplicationVersion," & _
              "    A.Build" & _
              " FROM" & _
              "    Applications A" & _
              "    LEFT OUTER Join Resources R1 ON R1.ResCode = A.ApplicationCode AND R1.AppCode='Applications' AND R1.LngCode=" & LngCode & _
              "    LEFT OUTER Join Resources R2 ON R2.ResCode = A.ApplicationCode + '_DESC' AND R2.AppCode='Applications' AND R2.LngCode=" & LngCode

        ' Column order matters: the application list in Activate reads the code at index 0, name
        ' at 1, description at 2 and version at 3.
        Dim tbl As DataTable = LoadTable(Sql)
        ' Column 0 is ApplicationCode. Making it the primary key lets Activate and OnAction call
        ' Rows.Find with a code.
        tbl.PrimaryKey = New DataColumn() {tbl.Columns(0)}
        ' When this config flag is set, one hard-coded application row has its version value
        ' 2007.01 replaced by 2022. The change is made in memory only and is never written to the
        ' database. The replaced version is what pCurrentVer and the update download then use.
        If Parent.Config.ForcePigmatic22 Then
            Dim row As DataRow = tbl.Rows.Find("PIG")
            If Not row Is Nothing Then
                'zmeni version PIG na 2022
                If row(3) = "2007.01" Then row(3) = "2022"
            End If
        End If

        Return tbl

    End Function

    ''' <summary>
    ''' Uses the same translation scheme as applications, with resource codes built from the
    ''' application and module code. Application A with module M looks up A_M and A_M_DESC.
    ''' </summary>
    Private Function LoadModules(ByVal LngCode As String) As DataTable
        Dim Sql
        Sql = " SELECT" & _
              "    M.ApplicationCode," & _
              "    M.ModuleCode," & _
              "    isnull(R1.ResValue, M.ModuleName) ModuleName," & _
              "    isnull(R2.ResValue, M.Description) Description" & _
              " FROM " & _
              "    Modules M" & _
              "    LEFT OUTER Join Resources R1 ON R1.ResCode = M.ApplicationCode + '_' + M.ModuleCode AND R1.AppCode='Applications' AND R1.LngCode=" & LngCode & _
              "    LEFT OUTER Join Resources R2 ON R2.ResCode = M.ApplicationCode + '_' + M.ModuleCode + '_DESC' AND R2.AppCode='Applications' AND R2.LngCode=" & LngCode
        Return LoadTable(Sql)
    End Function

    ''' <summary>
    ''' Resource codes add the role code, e.g. A_M_R and A_M_R_DESC. Normally only enabled roles are
    ''' read.
    ''' </summary>
    Private Function LoadRoles(ByVal LngCode As String) As DataTable
        Dim Sql
        Sql = " SELECT" & _
              "    R.ApplicationCode," & _
              "    R.ModuleCode," & _
              "    R.RoleCode," & _
              "    isnull(R1.ResValue, R.RoleName) RoleName," & _
              "    isnull(R2.ResValue, R.Description) Description" & _
              " FROM" & _
              "    Roles R" & _
              "    LEFT OUTER Join Resources R1 ON R1.ResCode = R.ApplicationCode + '_' + R.ModuleCode + '_' + R.RoleCode AND R1.AppCode='Applications' AND R1.LngCode=" & LngCode & _
              "    LEFT OUTER Join Resources R2 ON R2.ResCode = R.ApplicationCode + '_' + R.ModuleCode + '_' + R.RoleCode + '_DESC' AND R2.AppCode='Applications' AND R2.LngCode=" & LngCode & _
              " WHERE R.Enabled=1"
        ' The OR is appended after the WHERE clause, giving 'Enabled=1 OR Enabled=0'. Disabled
        ' roles then appear too, while rows with a NULL Enabled still stay out.
        If IsCtlrPressed() Then
            Sql = Sql & " OR R.Enabled=0"
        End If
        Return LoadTable(Sql)
    End Function

    ''' <summary>
    ''' True while the Control key is held. The state is read from the current keyboard, not from an
    ''' event.
    ''' </summary>
    Function IsCtlrPressed() As Boolean
        Return ((Control.ModifierKeys And Keys.Control) = Keys.Control)
    End Function

    Private Function LoadDatabases() As DataTable
        Dim Sql
        ' The list is unfiltered; Load attaches each row to the application with the same code.
        Sql = "SELECT ApplicationCode,DatabaseName FROM Databases"
        Return LoadTable(Sql)
    End Function

    ''' <summary>
    ''' Runs spGetDatabasesData for the configured site and sets Id as the primary key. It then adds
    ''' a SqlVersion column computed from each row's CompatibilityLevel; rows with a null level keep
    ''' SqlVersion null. The table is returned through the function's own name.
    ''' </summary>
    Private Function LoadDatabaseFiles() As DataTable
        Dim Sql
        Sql = String.Format("EXEC spGetDatabasesData {0}", Parent.Config.SiteId)
        LoadDatabaseFiles = LoadTable(Sql)
        Dim pk(0) As DataColumn
        pk(0) = LoadDatabaseFiles.Columns("Id")
        LoadDatabaseFiles.PrimaryKey = pk
        ' The column is added after filling, so it is not part of the procedure's result. The
        ' database file lists show it at sub-item 4, where updatedb reads it.
        LoadDatabaseFiles.Columns.Add("SqlVersion", GetType(Int32))
        For Each drow As DataRow In LoadDatabaseFiles.Rows
            If Not drow.IsNull("CompatibilityLevel") Then
                drow("SqlVersion") = Tools.GetSqlVersion(CInt(drow("CompatibilityLevel")))
            End If
        Next


    End Function

    Private Function LoadLanguages() As DataTable
        Dim Sql
        ' Languages of all applications; the language view filters them by the application code
        ' from the path.
        Sql = "SELECT AppCode,LngCode,Enabled,IsDefault FROM Languages"
        Return LoadTable(Sql)
    End Function

    ''' <summary>
    ''' Runs a query through a new adapter on the configured connection. Fill opens the connection
    ''' itself when it is closed and restores its prior state, so callers need no Open or Close.
    ''' </summary>
    Private Function LoadTable(ByVal Sql As String) As DataTable
        Dim da As SqlDataAdapter = New SqlDataAdapter(Sql, Parent.Config.SqlConnection)
        Dim tbl As New DataTable
        da.Fill(tbl)
        Return tbl
    End Function


    ''' <summary>
    ''' Rebuilds the toolbar and list view for a tree path. Everything is hidden and the list
    ''' cleared first. The branch is chosen by the path's prefix and by how many backslash-separated
    ''' segments it has, and that branch shows its own buttons, columns and rows. Errors go to a
    ''' message box, and Finally closes the shared connection and clears StopEvents whichever branch
    ''' ran.
    ''' </summary>
    Public Overrides Sub Activate(ByVal Path As String)
        Dim row As DataRow
        Dim DbRow As DataRow
        Dim LngRow As DataRow
        Dim strs() As String
        Dim i As Integer

        Try
            ' Hiding all 17 buttons and 4 separators first means each branch below only turns on
            ' what it needs.
            For i = 0 To 16
                pButtons(i).Visible = False
            Next

            For i = 0 To 3
                pSep(i).Visible = False
            Next

            pContSep.Visible = False
            Parent.ListView.Clear()

            ' Stored before any branch runs, so OnAction can later reactivate the same view or
            ' split the path for database names.
            pCurrentPath = Path
            strs = Path.Split("\")


            ' Replication paths are tested first; every other path is treated as an application
            ' path.
            If Path.StartsWith("replication") Then

                'replication
                If Path = "replication" Then
                    ' The replication root shows a static help page with the toolbar hidden.
                    Parent.StatusLabel.Text = My.Resources.Resource.ReplicationNodeTitle
                    Parent.WebBrowser.Visible = True
                    Parent.WebBrowser.DocumentText = Tools.GetHtml(My.Resources.Resource.Replication)
                    Parent.pnlToolbar.Visible = False
                    Parent.pnlGap.Visible = False
                End If


                If Path = "replication\send" Then
                    ' Send folder with no database chosen: the batch buttons are shown but
                    ' disabled until a specific database below it is selected.
                    Parent.StatusLabel.Text = My.Resources.Resource.SendRepplicationNodeTitle
                    Parent.pnlToolbar.Visible = True
                    Parent.pnlGap.Visible = True

                    pSep(0).Visible = True
                    pSep(1).Visible = True

                    pButtons(6).Enabled = False
                    pButtons(7).Enabled = False

                    pButtons(6).Visible = True
                    pButtons(7).Visible = True

                    Parent.WebBrowser.Visible = True
                    Parent.WebBrowser.DocumentText = Tools.GetHtml(My.Resources.Resource.Send)

                    ' Manual send appears only when the config's DownloadFiles option is on.
                    If Parent.Config.DownloadFiles Then
                        pButtons(8).Visible = True
                        pSep(2).Visible = True
                    End If
                End If

                'pravy panel
                If Path.StartsWith("replication\send\") Then
                    ' A specific send database: the batch buttons are enabled and the list shows
                    ' its batches.
                    Parent.StatusLabel.Text = My.Resources.Resource.SendRepplicationNodeTitle
                    Parent.pnlToolbar.Visible = True
                    Parent.pnlGap.Visible = True
                    pSep(0).Visible = True
                    pSep(1).Visible = True
                    pButtons(6).Enabled = True
                    pButtons(7).Enabled = True

                    pButtons(6).Visible = True
                    pButtons(7).Visible = True
                    With Parent.ListView
                        ' Column order matches the sub-items ShowDataBatches adds: number, last
                        ' event, last row, size, compressed size, send date.
                        .Columns.Add("", 25, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnBatch, 60, HorizontalAlignment.Center)
                        .Columns.Add(My.Resources.Resource.ColumnLastEvent, 100, HorizontalAlignment.Center)
                        .Columns.Add(My.Resources.Resource.ColumnLastRow, 100, HorizontalAlignment.Center)
                        .Columns.Add(My.Resources.Resource.ColumnSize, 80, HorizontalAlignment.Right)
                        .Columns.Add(My.Resources.Resource.ColumnCompressed, 80, HorizontalAlignment.Right)
                        .Columns.Add(My.Resources.Resource.ColumnSent, 120, HorizontalAlignment.Center)

                        .Visible = True
                    End With
                    ' strs(2) is the file name from the node tag. LoadDataBatches also stores it
                    ' in pCurrentDB for the batch buttons.
                    LoadDataBatches(strs(2))
                    ShowDataBatches()
                End If

                If Path = "replication\receive" Then
                    ' Receive folder: the data source and load buttons are shown disabled, and
                    ' join-batches is shown.
                    Parent.pnlToolbar.Visible = True
                    Parent.StatusLabel.Text = My.Resources.Resource.ReceiveReplicationNodeTitle
                    Parent.pnlGap.Visible = True

                    pSep(0).Visible = True
                    pSep(1).Visible = True

                    pButtons(4).Enabled = False
                    pButtons(5).Enabled = False

                    pButtons(4).Visible = True
                    pButtons(5).Visible = True
                    pButtons(15).Visible = True

                    Parent.WebBrowser.Visible = True
                    Parent.WebBrowser.DocumentText = Tools.GetHtml(My.Resources.Resource.Receive)
                End If

                If Path.StartsWith("replication\receive\") Then
                    ' A specific receive database: strs(3) is the file name. Its data sources are
                    ' listed with check boxes, which OnAction turns into updates of their Active
                    ' flag.
                    Parent.StatusLabel.Text = My.Resources.Resource.ReceiveReplicationNodeTitle
                    Parent.pnlToolbar.Visible = True
                    Parent.pnlGap.Visible = True
                    pSep(0).Visible = True
                    pSep(1).Visible = True
                    pButtons(4).Enabled = True
                    pButtons(5).Enabled = True
                    pButtons(4).Visible = True
                    pButtons(5).Visible = True
                    pButtons(15).Visible = True

                    With Parent.ListView
                        .Columns.Add("", 25, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnId, 30, HorizontalAlignment.Center)
                        .Columns.Add(My.Resources.Resource.ColumnClient, 150, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnSite, 150, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnLastBatch, 100, HorizontalAlignment.Center)
                        .Columns.Add(My.Resources.Resource.ColumnLastEvent, 100, HorizontalAlignment.Center)
                        .Columns.Add(My.Resources.Resource.ColumnDateReceived, 100, HorizontalAlignment.Center)

                        ' Check boxes are switched on before the rows are added, so
                        ' ShowDataSources can set Checked from the Active column.
                        .CheckBoxes = True
                        LoadDataSources(strs(3))
                        ShowDataSources()
                        .Visible = True
                    End With
                End If

            Else
                'seznam aplikaci
                If Path = "" Then
                    ' Empty path: the plugin root lists every application in the column order of
                    ' the LoadApplications query.
                    Parent.pnlToolbar.Visible = False
                    Parent.pnlGap.Visible = False
                    Parent.WebBrowser.Visible = False
                    With Parent.ListView
                        .Columns.Add("", 25, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnCode, 50, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnName2, 120, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnVersion, 80, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnDescription, 250, HorizontalAlignment.Left)

                        .Visible = True
                    End With

                    For Each row In DalroriaApplications.Rows
                        Dim lvi As ListViewItem
                        lvi = Parent.ListView.Items.Add("")
                        lvi.ImageKey = "application"
                        lvi.SubItems.Add(row(0))
                        lvi.SubItems.Add(row(1))
                        lvi.SubItems.Add(row(3))
                        lvi.SubItems.Add(row(2))
                        lvi = Nothing
                    Next

                ElseIf strs.Length = 1 Then
                    'seznam modulu
                    Parent.StatusLabel.Text = My.Resources.Resource.AppListNodeTitle & Parent.TreeView.SelectedNode.Text

                    ' One segment means an application code. Its modules are listed and the update
                    ' button is enabled. The code and its version are remembered for the update
                    ' command.
                    Parent.pnlToolbar.Visible = True
                    Parent.pnlGap.Visible = True
                    pSep(0).Visible = True
                    pButtons(0).Visible = True
                    pButtons(0).Enabled = True
                    pSep(1).Visible = True
                    pCurrentApp = Path
                    ' Rows.Find uses the ApplicationCode primary key set in LoadApplications.
                    pCurrentVer = DalroriaApplications.Rows.Find(pCurrentApp).Item("ApplicationVersion").ToString
                    With Parent.ListView
                        .Columns.Add("", 20, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnCode, 50, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnName2, 100, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnDescription, 250, HorizontalAlignment.Left)
                        .CheckBoxes = False
                        For Each row In DalroriaModules.Rows
                            If row("ApplicationCode") = Path Then

                                ' Module rows show code, name and description; they get no tag, so
                                ' checking them is not possible here (CheckBoxes is off).
                                With .Items.Add("", "module")
                                    .SubItems.Add(row.Item("ModuleCode"))
                                    .SubItems.Add(row.Item("ModuleName"))
                                    .SubItems.Add(row.Item("Description"))
                                End With
                            End If
                        Next
                        .Visible = True
                    End With

                ElseIf strs.Length = 2 AndAlso strs(1) = "LNG" Then
                    'seznam jazyku pro app
                    Parent.StatusLabel.Text = My.Resources.Resource.LngListOfApp & " " & _
                        Parent.TreeView.SelectedNode.Parent.Text
                    ' Path APP\LNG lists the application's languages: checked when enabled, with 1
                    ' in the last column when default. This test must stay ahead of the generic
                    ' two-segment branch, or the language node would be treated as a module.
                    Parent.pnlToolbar.Visible = False
                    Parent.pnlGap.Visible = False

                    With Parent.ListView
                        .Columns.Add("", 20, HorizontalAlignment.Left)
                        .Columns.Add("Jazyk", 50, HorizontalAlignment.Left)
                        .Columns.Add("Výchozí", 120, HorizontalAlignment.Center)

                        .CheckBoxes = True
                        For Each LngRow In DalroriaLanguages.Rows
                            If LngRow("AppCode") = strs(0) Then

                                With .Items.Add("", "module")
                                    .SubItems.Add(LngRow("LngCode"))
                                    ' The tag is apps\lng\application\language. OnAction's check
                                    ' handler matches it as lng, application, language and calls
                                    ' SetLng.
                                    .Tag = "apps\lng\" & strs(0) & "\" & LngRow("LngCode")
                                    If LngRow("Enabled") = True Then
                                        ' Checked is set from data with StopEvents raised, as is
                                        ' done around each programmatic check in this class.
                                        Parent.StopEvents = True
                                        .Checked = True
                                        Parent.StopEvents = False
                                    End If
                                    ' The IsDefault flag shows as 1 and is blank otherwise.
                                    If LngRow("IsDefault") = True Then
                                        .SubItems.Add("1")
                                    Else
                                        .SubItems.Add("")
                                    End If

                                End With
                            End If
                        Next
                        .Visible = True
                    End With

                ElseIf strs.Length = 3 AndAlso strs(1) = "Database" Then

                    ' Path APP\Database\name lists that database's physical files. This test must
                    ' stay ahead of the generic three-segment role branch, which would otherwise
                    ' take it.
                    Parent.StatusLabel.Text = My.Resources.Resource.DbListOfApp & " " & Parent.TreeView.SelectedNode.Text

                    Parent.pnlToolbar.Visible = True
                    Parent.pnlGap.Visible = True
                    pCurrentApp = strs(0)
                    pCurrentDB = strs(2)

                    ' A name containing a dot is read as database.schema, so D.S gives database D
                    ' and schema S. In that case only the update-database command is offered.
                    If pCurrentDB.Contains(".") Then
                        Dim db As String() = pCurrentDB.Split(".")
                        pCurrentDB = db(0)
                        pCurrentSchema = db(1)

                        pSep(0).Visible = False
                        pSep(1).Visible = False
                        pSep(2).Visible = False

                        pButtons(0).Visible = False
                        pButtons(1).Visible = False
                        pButtons(1).Enabled = False
                        pButtons(2).Visible = False
                        pButtons(2).Enabled = False
                        pButtons(4).Visible = False
                        pButtons(5).Visible = False
                        pButtons(9).Visible = False
                        pButtons(10).Visible = False
                        pButtons(11).Visible = False
                        pButtons(12).Visible = False
                        pContSep.Visible = False
                        pButtons(13).Visible = False
                        pButtons(14).Visible = True

                        pButtons(9).Enabled = False
                        pButtons(10).Enabled = False
                        pButtons(11).Enabled = False
                        pButtons(12).Enabled = False
                        pButtons(13).Enabled = False
                        pButtons(14).Enabled = True
                        With Parent.ListView
                            ' The schema layout keeps the file name at sub-item 1 and the SQL
                            ' version at sub-item 4, the positions updatedb reads.
                            .Columns.Add(My.Resources.Resource.Schema, 100, HorizontalAlignment.Left)
                            .Columns.Add(My.Resources.Resource.ColumnName2, 100, HorizontalAlignment.Left)
                            .Columns.Add(My.Resources.Resource.ColumnDescription, 150, HorizontalAlignment.Left)
                            .Columns.Add(My.Resources.Resource.ColumnVersion, 70, HorizontalAlignment.Center)
                            .Columns.Add("SQL", 55, HorizontalAlignment.Left)
                            .CheckBoxes = False

                            For Each DbRow In DalroriaDatabaseFiles.Rows
                                ' Files are matched on DatabaseName ignoring case. The comparison
                                ' uses the full third segment, including any schema part.
                                If LCase(DbRow("DatabaseName")) = LCase(strs(2)) Then
                                    Dim lv As ListViewItem
                                    lv = .Items.Add(pCurrentSchema)
                                    ' The item tag ends with the file name. OnAction treats such
                                    ' four-segment tags as this file list, but with a schema set
                                    ' its check handler returns without attaching or detaching.
                                    lv.Tag = Tag & "\" & Path & "\" & DbRow("FileName")
                                    ' The database icon marks files whose Exists flag is set; the
                                    ' others get no icon.
                                    lv.ImageKey = IIf(CBool(DbRow("Exists")), "database2", "")
                                    Parent.StopEvents = True
                                    Parent.StopEvents = False
                                    lv.SubItems.Add(DbRow("FileName"))
                                    lv.SubItems.Add(DbRow("Description"))
                                    lv.SubItems.Add(DbRow("Version"))
                                    lv.SubItems.Add(DbRow("SqlVersion"))
                                End If
                            Next

                            .Visible = True
                        End With

                    Else
                        ' Plain database: the full command set is shown. The per-database buttons
                        ' start disabled, and ListViewSelectionChanged enables them only while the
                        ' selected file is checked.
                        pCurrentSchema = ""

                        pSep(0).Visible = True
                        pSep(1).Visible = True
                        pSep(2).Visible = True
                        pSep(3).Visible = True

                        pButtons(0).Visible = False

                        pButtons(1).Visible = True
                        pButtons(1).Enabled = True
                        pButtons(2).Visible = True
                        pButtons(2).Enabled = False
                        pButtons(4).Visible = False
                        pButtons(5).Visible = False
                        pButtons(9).Visible = True
                        pButtons(10).Visible = True
                        pButtons(11).Visible = True
                        pButtons(12).Visible = True
                        pContSep.Visible = True
                        pButtons(13).Visible = True
                        pButtons(14).Visible = True

                        pButtons(16).Visible = True

                        pButtons(9).Enabled = False
                        pButtons(10).Enabled = False
                        pButtons(11).Enabled = False
                        pButtons(12).Enabled = False
                        pButtons(13).Enabled = False
                        pButtons(14).Enabled = False
                        With Parent.ListView
                            ' This layout also keeps the file name at 1 and the SQL version at 4,
                            ' so updatedb works for both database lists.
                            .Columns.Add("", 40, HorizontalAlignment.Left)
                            .Columns.Add(My.Resources.Resource.ColumnName2, 100, HorizontalAlignment.Left)
                            .Columns.Add(My.Resources.Resource.ColumnDescription, 120, HorizontalAlignment.Left)
                            .Columns.Add(My.Resources.Resource.ColumnVersion, 55, HorizontalAlignment.Center)
                            .Columns.Add("Sql", 55, HorizontalAlignment.Left)
                            .Columns.Add("Collation", 90, HorizontalAlignment.Left)
                            .Columns.Add(My.Resources.Resource.ColumnData, 70, HorizontalAlignment.Right)
                            .Columns.Add(My.Resources.Resource.ColumnLog, 70, HorizontalAlignment.Right)
                            .Columns.Add(My.Resources.Resource.ColumnSiteID, 50, HorizontalAlignment.Center)
                            .Columns.Add(My.Resources.Resource.ColumnRecipient, 65, HorizontalAlignment.Center)
                            .Columns.Add(My.Resources.Resource.ColumnSender, 65, HorizontalAlignment.Center)

                            .CheckBoxes = True

                            For Each DbRow In DalroriaDatabaseFiles.Rows


                                If LCase(DbRow("DatabaseName")) = LCase(strs(2)) Then
                                    Dim lv As ListViewItem
                                    lv = .Items.Add("")
                                    lv.Tag = Tag & "\" & Path & "\" & DbRow("FileName")
                                    ' The icon marks files in force-insert mode, which
                                    ' ForceInsertMode toggles.
                                    lv.ImageKey = IIf(CBool(DbRow("ForceInsertMode")), "user_edit", "")
                                    Parent.StopEvents = True
                                    ' Checked mirrors whether the file exists. A user click on it
                                    ' attaches or detaches the file in OnAction, so setting it
                                    ' from data happens under StopEvents.
                                    lv.Checked = CBool(DbRow("Exists"))
                                    Parent.StopEvents = False
                                    lv.SubItems.Add(DbRow("FileName"))
                                    lv.SubItems.Add(DbRow("Description"))
                                    lv.SubItems.Add(DbRow("Version"))
                                    lv.SubItems.Add(DbRow("SqlVersion"))
                                    lv.SubItems.Add(DbRow("Collation"))
                                    ' Sizes are shown in megabytes with a space as the thousands
                                    ' separator, so 12345 shows as '12 345 MB'.
                                    lv.SubItems.Add(Format(DbRow("DataSize"), "# ##0 MB"))
                                    lv.SubItems.Add(Format(DbRow("LogSize"), "# ##0 MB"))
                                    lv.SubItems.Add(DbRow("SiteID"))
                                    ' The target and source flags are shown as the yes and no
                                    ' resource strings.
                                    lv.SubItems.Add(IIf(CBool(DbRow("IsReplicationTarget")), My.Resources.Resource.ValueYes, My.Resources.Resource.ValueNo))
                                    lv.SubItems.Add(IIf(CBool(DbRow("IsReplicationSource")), My.Resources.Resource.ValueYes, My.Resources.Resource.ValueNo))
                                End If
                            Next

                            .Visible = True

                        End With

                    End If


                ElseIf strs.Length = 2 Then
                    ' Two segments (APP\MODULE) list the computers at this site with their
                    ' installation state from spInstalations. Checking a computer installs the
                    ' module there, and unchecking uninstalls it.
                    Parent.StatusLabel.Text = String.Format(My.Resources.Resource.ModuleListOfApp, Parent.TreeView.SelectedNode.Text, Parent.TreeView.SelectedNode.Parent.Text)
                    Parent.pnlToolbar.Visible = False
                    Parent.pnlGap.Visible = False

                    For i = 1 To 5
                        pButtons(i).Visible = False
                    Next

                    ' StopEvents stays raised through the reader loop and is cleared in Activate's
                    ' Finally, so rows checked from data fire no install or uninstall.
                    Parent.StopEvents = True
                    With Parent.ListView
                        .Columns.Add("", 40, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnComputer, 100, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnDescription, 250, HorizontalAlignment.Left)
                        .CheckBoxes = True
                        With Parent.Config.SqlCommand
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "spInstalations"

                            ' Reader columns: 0 computer name, 1 installed flag (1 means checked),
                            ' 2 description.
                            .Parameters.Add("@SiteID", SqlDbType.SmallInt).Value = Parent.Config.SiteId
                            .Parameters.Add("@App", SqlDbType.VarChar, 3).Value = strs(0)
                            .Parameters.Add("@Mod", SqlDbType.VarChar, 3).Value = strs(1)
                            .Connection.Open()
                            Dim dr As SqlDataReader
                            dr = .ExecuteReader
                            Do While dr.Read
                                With Parent.ListView.Items.Add("", "computer")
                                    .SubItems.Add(dr.GetString(0))
                                    .SubItems.Add(dr.GetString(2))
                                    .Checked = dr.GetValue(1) = 1
                                    ' The tag ends in the computer name. OnAction's three-segment
                                    ' case passes the application, module and computer to
                                    ' InstallApp or UninstallApp.
                                    .Tag = Tag & "\" & Path & "\" & dr.GetString(0)
                                End With
                            Loop
                            dr.Close()
                        End With
                        .Visible = True
                    End With

                ElseIf strs.Length = 3 Then
                    'seznam uzivatelu
                    Parent.StatusLabel.Text = String.Format(My.Resources.Resource.UserListOfModule, Parent.TreeView.SelectedNode.Parent.Text, Parent.TreeView.SelectedNode.Parent.Parent.Text, Parent.TreeView.SelectedNode.Text)
                    ' Three segments (APP\MODULE\ROLE) list the users and whether each holds that
                    ' role, from spAuthorizations.
                    Parent.pnlToolbar.Visible = False
                    Parent.pnlGap.Visible = False
                    pButtons(0).Enabled = False
                    For i = 1 To 5
                        pButtons(i).Visible = False
                    Next

                    Parent.StopEvents = True
                    With Parent.ListView
                        .Columns.Add("", 40, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnCode, 50, HorizontalAlignment.Left)
                        .Columns.Add(My.Resources.Resource.ColumnUser, 100, HorizontalAlignment.Left)

                        .CheckBoxes = True
                        With Parent.Config.SqlCommand
                            .CommandType = CommandType.StoredProcedure
                            .CommandText = "spAuthorizations"

                            ' Reader columns: 0 user name, 1 authorized flag, 2 site ID, 3 code.
                            .Parameters.Add("@SiteId", SqlDbType.SmallInt).Value = Parent.Config.SiteId
                            .Parameters.Add("@App", SqlDbType.VarChar, 3).Value = strs(0)
                            .Parameters.Add("@Mod", SqlDbType.VarChar, 3).Value = strs(1)
                            .Parameters.Add("@Rol", SqlDbType.VarChar, 3).Value = strs(2)
                            .Connection.Open()
                            Dim dr As SqlDataReader
                            dr = .ExecuteReader
                            Do While dr.Read
                                With Parent.ListView.Items.Add("", "user_green")
                                    .SubItems.Add(dr.GetString(3))
                                    .SubItems.Add(dr.GetString(0))
                                    .Checked = dr.GetValue(1) = 1
                                    ' The tag adds the site ID and code, giving five segments.
                                    ' OnAction hands them to AddRole or RemoveRole as application,
                                    ' module, role, site and login.
                                    .Tag = Tag & "\" & Path & "\" & dr.GetValue(2) & "\" & dr.GetString(3)
                                End With
                            Loop
                            dr.Close()
                        End With
                        .Visible = True
                    End With

                End If

            End If

        Catch ex As Exception
            ' Any failure while building a view is shown in a message box, and the view may be
            ' left partly drawn.
            MsgBox(ex.Message)
        Finally
            ' Closes the shared connection even when a reader branch above failed while it was
            ' open.
            Parent.Config.SqlConnection.Close()
            Parent.StopEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Nothing needs undoing when the node is left, because the next Activate resets the toolbar
    ''' itself.
    ''' </summary>
    Public Overrides Sub DeActivate()
    End Sub

    ''' <summary>
    ''' Single entry point for host events: toolbar clicks by button tag, list selection and check
    ''' changes, and background process start and finish. Each branch returns True once it has
    ''' handled the event. Any exception is logged and answered with True as well.
    ''' </summary>
    Public Overrides Function OnAction(ByVal Action As ActionTypes, ByVal Tag As String) As Boolean

        Try

            Select Case Action

                Case ActionTypes.StripButtonClick

                    ' The log is cleared before every toolbar command, so each command's output
                    ' starts fresh.
                    Parent.Log.Clear()

                    Select Case Tag
                        Case "reload"
                            ' Reload rereads every table, and then the current view is redrawn
                            ' from pCurrentPath.
                            Reload()
                            Activate(pCurrentPath)
                            Return True

                        Case "update"
                            ' With Ctrl held, a dialog lets the user choose which parts to update:
                            ' templates, files, databases or languages. Without Ctrl, a yes/no
                            ' confirmation updates all four. Both paths pass an empty database and
                            ' schema.
                            If (Control.ModifierKeys And Keys.Control) = Keys.Control Then
                                Dim dlg As New frmUpdateApp
                                dlg.Text = String.Format("Aktualizace aplikace {0}", RootNode.Nodes.Item(pCurrentApp).Text)
                                If dlg.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                                    ' NextCommand "Update" makes the completion handler below run
                                    ' CustomScript, Reload and Activate when the background update
                                    ' ends.
                                    Update(pCurrentApp, pCurrentVer, "", "", Parent.Config.DefaultCompatibilityLevelYear, "Update", dlg.chbTemplates.Checked, dlg.chbFiles.Checked, dlg.chbDatabases.Checked, dlg.chbLanguages.Checked)
                                Else
                                    Return True
                                End If
                                dlg = Nothing
                            Else
                                If ConfirmUpdate(pCurrentApp) Then
                                    Update(pCurrentApp, pCurrentVer, "", "", Parent.Config.DefaultCompatibilityLevelYear, "Update", True, True, True, True)
                                End If
                            End If


                            Return True

                        Case "updatedb"
                            Dim AppCode As String = pCurrentApp
                            ' Updates one database file. Its name and SQL version come from
                            ' sub-items 1 and 4 of the selected row, which both database list
                            ' layouts keep in place. The schema is passed only when the path named
                            ' one.
                            Dim AppVersion As String = DalroriaApplications.Rows.Find(AppCode).Item("ApplicationVersion").ToString
                            Dim DbFileName As String = Parent.ListView.SelectedItems(0).SubItems(1).Text
                            Dim SqlVersion As String = Parent.ListView.SelectedItems(0).SubItems(4).Text
                            If String.IsNullOrEmpty(pCurrentSchema) Then
                                Update(AppCode, AppVersion, DbFileName, "", SqlVersion, "Update", True, True, True, True)
                            Else
                                Update(AppCode, AppVersion, DbFileName, pCurrentSchema, SqlVersion, "Update", True, True, True, True)
                            End If
                            Return True

                        Case "adddb"
                            ' pCurrentDB holds the logical database name from the path; AddDB
                            ' creates the next numbered file for it.
                            AddDB(pCurrentDB)
                            Reload()
                            Activate(pCurrentPath)
                            Return True

                        Case "renamedb"
                            ' Sub-item 1 is the file name, which is also the database name.
                            ' Cancelling the dialog throws, and the catch below logs it, so the
                            ' reload is skipped.
                            ChangeDatabaseDesc(Parent.ListView.SelectedItems(0).SubItems(1).Text)
                            Reload()
                            Activate(pCurrentPath)
                            Return True

                        Case "shrinkdb"
                            ShrinkDB()
                            Reload()
                            Activate(pCurrentPath)
                            Return True

                        Case "savedb"
                            SaveDB()
                            Return True

                        Case "restoredb"
                            ' Both restore buttons (indexes 3 and 10) carry this tag and end up
                            ' here.
                            RestoreDB()
                            Reload()
                            Activate(pCurrentPath)
                            Return True

                        Case "deletedb"
                            ' DeleteDB asks twice before dropping; the view is then rebuilt.
                            DeleteDB()
                            Reload()
                            Activate(pCurrentPath)
                            Return True

                        Case "forceinsert"
                            ForceInsertMode()
                            Reload()
                            Activate(pCurrentPath)
                            Return True
                        Case "adddatasource"
                            ' pCurrentPath is replication\receive\database\file here. The new
                            ' source is added for that database and file, then its data sources
                            ' are reloaded and redrawn.
                            Dim str() As String = pCurrentPath.Split("\")
                            DataBatchesManager.AddDataSource(str(2), str(3), pDS)
                            ShowDataSources()
                            LoadDataSources(str(3))
                            ShowDataSources()
                            Return True
                        Case "loaddata"
                            Dim str() As String = pCurrentPath.Split("\")
                            ' Passes the database and file names from the receive path. ImportData
                            ' starts a background import whose completion comes back as
                            ' ImportData.
                            ImportData(str(2), str(3))
                            Return True
                        Case "createdatabatch"
                            Dim PhysicalDbName As String = DalroriaDatabaseFiles.Rows.Find(pCurrentDB)("DatabaseName")
                            DataBatchesManager.CreateDataBatch(PhysicalDbName, pCurrentDB)
                            ' After a batch is created, the list is reloaded; because the query
                            ' orders newest first, the new batch appears at the top.
                            LoadDataBatches(pCurrentDB)
                            ShowDataBatches()
                            Return True

                        Case "senddatabatch"
                            Dim PhysicalDbName As String = DalroriaDatabaseFiles.Rows.Find(pCurrentDB)("DatabaseName")
                            DataBatchesManager.SendDataBatches(PhysicalDbName, pCurrentDB, False, Me)
                            Return True

                        Case "manualsend"
                            ' Manual send names no database: it passes an empty name, zero and the
                            ' manual flag.
                            DataBatchesManager.SendDataBatches("", 0, True, Me)
                            Return True

                        Case "joinbatch"
                            ' Joins the stored batches of the selected data source row; see
                            ' JoinData.
                            JoinData(pCurrentDB)
                            Return True
                    End Select

                Case ActionTypes.ListViewSelectionChanged
                    ' Only the database file list reacts here. With a schema, every per-database
                    ' button except update stays off. Otherwise each one follows the selected
                    ' row's check state, so a file that doesn't exist offers no backup, shrink,
                    ' delete or property commands.
                    Dim strs() As String = pCurrentPath.Split("\")
                    If strs.Length = 3 AndAlso strs(1) = "Database" Then
                        If strs(2).Contains(".") Then
                            pButtons(2).Enabled = False
                            pButtons(9).Enabled = False
                            pButtons(10).Enabled = False
                            pButtons(11).Enabled = False
                            pButtons(12).Enabled = False
                            pButtons(13).Enabled = False
                            pButtons(14).Enabled = True
                        Else
                            pButtons(2).Enabled = Parent.ListView.SelectedItems(0).Checked
                            pButtons(9).Enabled = Parent.ListView.SelectedItems(0).Checked
                            pButtons(10).Enabled = Parent.ListView.SelectedItems(0).Checked
                            pButtons(11).Enabled = Parent.ListView.SelectedItems(0).Checked
                            pButtons(12).Enabled = Parent.ListView.SelectedItems(0).Checked
                            pButtons(13).Enabled = Parent.ListView.SelectedItems(0).Checked
                            pButtons(14).Enabled = Parent.ListView.SelectedItems(0).Checked
                        End If
                    End If

                Case ActionTypes.ListViewItemUnChecked, ActionTypes.ListViewItemChecked

                    ' Items without a tag, such as batch rows, have nothing to save, so the change
                    ' is ignored.
                    If Tag = "" Then
                        Return True
                    End If

                    ' The tag's segment count tells which list the item came from: one segment is
                    ' a data source, three a language or installation, four a database file, five
                    ' an authorization.
                    Dim strs() As String = Tag.Split("\")
                    Select Case strs.Length
                        Case 1

                            ' One segment is a site ID from the data source list. Its Active flag
                            ' is written in the replication database named by pCurrentDB, and
                            ' errors are only logged.
                            Dim Active As Integer
                            If Action = ActionTypes.ListViewItemChecked Then
                                Active = 1
                            Else
                                Active = 0
                            End If

                            With Parent.Config.SqlCommand
                                Try
                                    .Connection.Open()
                                    .Connection.ChangeDatabase(pCurrentDB)
                                    ' Active goes into the SQL text as 0 or 1, while the site ID
                                    ' is passed as a parameter.
                                    .CommandText = String.Format("UPDATE rep.DataSources SET Active={0} WHERE SiteID=@SiteID", Active)
                                    .Parameters.AddWithValue("@SiteID", strs(0))
                                    .ExecuteNonQuery()
                                Catch ex As Exception
                                    Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
                                Finally
                                    .Connection.Close()
                                End Try

                            End With

                        Case 3
                            ' Language tags start with lng; every other three-segment tag holds
                            ' application, module and computer.
                            If strs(0) = "lng" Then
                                SetLng(strs(1), strs(2), (Action = ActionTypes.ListViewItemChecked))
                            Else
                                If Action = ActionTypes.ListViewItemChecked Then

                                    ' InstallApp's result is returned, so an install refused for
                                    ' lack of a free licence reports False to the host.
                                    Return InstallApp(strs(0), strs(1), strs(2))
                                Else
                                    Return UninstallApp(strs(0), strs(1), strs(2))
                                End If
                            End If

                        Case 4
                            ' In a schema view, the files' check boxes don't attach or detach
                            ' anything.
                            If Not String.IsNullOrEmpty(pCurrentSchema) Then Return True

                            If Action = ActionTypes.ListViewItemChecked Then
                                ' strs(3) is the file name from the item tag. Checking attaches
                                ' that file and unchecking detaches it.
                                AttachDB(strs(3))
                            Else
                                DetachDB(strs(3))
                            End If

                            ' The list is reloaded once the check event is over: Mono's ListViewItem.Checked
                            ' goes on with the item after the event.
                            Parent.BeginInvoke(New MethodInvoker(Sub()
                                                                     Parent.StopEvents = True
                                                                     ' Reload re-reads the database files so the Exists
                                                                     ' flags behind the check boxes match the server
                                                                     ' before Activate redraws.
                                                                     Reload()
                                                                     Activate(pCurrentPath)
                                                                     Parent.StopEvents = False
                                                                 End Sub))

                            Return True


                        Case 5
                            If Action = ActionTypes.ListViewItemChecked Then
                                ' strs(3) is the site ID, converted to Integer by the call, and
                                ' strs(4) is the login.
                                Return AddRole(strs(0), strs(1), strs(2), strs(3), strs(4))
                            Else
                                Return RemoveRole(strs(0), strs(1), strs(2), strs(3), strs(4))
                            End If
                    End Select

                    ' Check changes with any other segment count are accepted without action.
                    Return True

                Case ActionTypes.BackgroundProcessCompleted
                    Select Case Tag
                        Case "ImportData"
                            ' When a background import finishes, the current file's data sources
                            ' are reloaded so they show the new last batch and dates.
                            Dim str() As String = pCurrentPath.Split("\")
                            LoadDataSources(str(3))
                            ShowDataSources()
                        Case "Update"
                            ' When an update finishes, the site's custom script is offered, then
                            ' the tree and view are rebuilt so the new versions show.
                            CustomScript()
                            Reload()
                            Activate(pCurrentPath)
                        Case "uploadfiles"
                            Dim str() As String = pCurrentPath.Split("\")
                            ' Each file the uploader reports as uploaded is confirmed against the
                            ' current database. The batch list is then redrawn so the send dates
                            ' appear.
                            For Each UploadedFile As Dalroria.UploadInfo In DataBatchesManager.Uploader.UploadInfos
                                If UploadedFile.Uploaded Then
                                    DataBatchesManager.ConfirmBatch(UploadedFile.FileName, pCurrentDB)
                                End If
                            Next
                            LoadDataBatches(str(2))
                            ShowDataBatches()
                        Case "manualupload"
                        ' When a licence update finishes, the same custom script step and reload
                        ' run, then the host's licence view refreshes.
                        Case "UpdateLicences"
                            CustomScript()
                            Reload()
                            Parent.Licences.Update()
                    End Select
                    Return True

                Case ActionTypes.BackgroundProcessStarted
                    Return True
            End Select

        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Registers a computer's installation of an application module against a licence with a free
    ''' seat. The first query picks a licence of this site, application and module whose
    ''' ComputersCount exceeds its existing installations: a licence for 5 computers with 4
    ''' installations qualifies, one with 5 doesn't. With no such licence the user is told and False
    ''' is returned; otherwise the installation row is inserted with that licence ID.
    ''' </summary>
    Function InstallApp(ByVal AppCode As String, ByVal ModuleCode As String, ByVal CompName As String) As Boolean

        Dim Sql
        Sql = "SELECT L.LicenceID FROM vwLicenceDetails L" & _
              " WHERE" & _
              " L.ComputersCount> (SELECT Count(*) FROM Instalations I WHERE I.LicenceID=L.LicenceID AND I.ApplicationCode=L.ApplicationCode AND I.ModuleCode=L.ModuleCode)" & _
              " AND L.SiteID=@SiteID AND L.ApplicationCode=@App AND L.ModuleCode=@Mod"

        Dim Sql2

        Sql2 = "INSERT INTO Instalations(SiteID, ApplicationCode, ModuleCode, ComputerName, LicenceID)" & _
                "VALUES(@SiteID,@App,@Mod,@Comp,@Lic)"
        Try


            With Parent.Config.SqlCommand
                .CommandText = Sql
                .Parameters.Add("@SiteID", SqlDbType.Int).Value = Parent.Config.SiteId
                .Parameters.Add("@App", SqlDbType.VarChar, 3).Value = AppCode
                .Parameters.Add("@Mod", SqlDbType.VarChar, 3).Value = ModuleCode
                .Connection.Open()
                Dim LicenceID As Object = .ExecuteScalar()
                ' ExecuteScalar returns Nothing when no licence row matched, which is the case
                ' where every seat is taken.
                If LicenceID Is Nothing Then
                    MsgBox(My.Resources.Resource.LicenceCountErrror)
                    InstallApp = False
                Else
                    InstallApp = True
                    .CommandText = Sql2
                    .Parameters.Add("@Comp", SqlDbType.VarChar, 30).Value = CompName
                    ' The licence ID found above goes into the insert, which runs on the same
                    ' command, so the site, application and module parameters are still bound.
                    .Parameters.Add("@Lic", SqlDbType.SmallInt).Value = LicenceID
                    .ExecuteNonQuery()
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Applications.InstallApp")
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Deletes the installation row for this site, application, module and computer, which lowers
    ''' the count InstallApp checks against. Returns True after the delete, or False after showing
    ''' the error.
    ''' </summary>
    Function UninstallApp(ByVal AppCode As String, ByVal ModuleCode As String, ByVal CompName As String) As Boolean

        Dim Sql
        Sql = "DELETE Instalations WHERE SiteID=@SiteID AND ApplicationCode=@App AND ModuleCode=@Mod AND ComputerName=@Comp"

        Try

            With Parent.Config.SqlCommand
                .CommandText = Sql

                .Parameters.Add("@SiteID", SqlDbType.Int).Value = Parent.Config.SiteId
                .Parameters.Add("@App", SqlDbType.VarChar, 3).Value = AppCode
                .Parameters.Add("@Mod", SqlDbType.VarChar, 3).Value = ModuleCode
                .Parameters.Add("@Comp", SqlDbType.VarChar, 30).Value = CompName
                .Connection.Open()
                .ExecuteNonQuery()
                Return True
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Applications.InstallApp")
            Return False
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Grants a login one role in an application module at the given site by inserting an
    ''' Authorizations row. Returns True on success, or False after showing the error.
    ''' </summary>
    Function AddRole(ByVal AppCode As String, ByVal ModuleCode As String, ByVal RoleCode As String, ByVal SiteID As Integer, ByVal Login As String) As Boolean

        Dim Sql
        Sql = "INSERT INTO Authorizations(SiteID,LoginName,ApplicationCode,ModuleCode,RoleCode) " & _
             "VALUES(@SiteID,@Login,@App,@Mod,@Rol)"

        Try

            With Parent.Config.SqlCommand
                .CommandText = Sql

                .Parameters.Add("@SiteID", SqlDbType.SmallInt).Value = SiteID
                .Parameters.Add("@Login", SqlDbType.VarChar, 15).Value = Login
                .Parameters.Add("@App", SqlDbType.VarChar, 3).Value = AppCode
                .Parameters.Add("@Mod", SqlDbType.VarChar, 3).Value = ModuleCode
                .Parameters.Add("@Rol", SqlDbType.VarChar, 3).Value = RoleCode
                .Connection.Open()
                .ExecuteNonQuery()
                Return True
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Applications.InstallApp")
            Return False
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Removes the matching Authorizations row; all five keys must match.
    ''' </summary>
    Function RemoveRole(ByVal AppCode As String, ByVal ModuleCode As String, ByVal RoleCode As String, ByVal SiteID As Integer, ByVal Login As String) As Boolean

        Dim Sql
        Sql = "DELETE Authorizations WHERE SiteID=@SiteID AND LoginName=@Login AND ApplicationCode=@App AND ModuleCode=@Mod AND RoleCode=@Rol"

        Try

            With Parent.Config.SqlCommand
                .CommandText = Sql

                .Parameters.Add("@SiteID", SqlDbType.SmallInt).Value = SiteID
                .Parameters.Add("@Login", SqlDbType.VarChar, 15).Value = Login
                .Parameters.Add("@App", SqlDbType.VarChar, 3).Value = AppCode
                .Parameters.Add("@Mod", SqlDbType.VarChar, 3).Value = ModuleCode
                .Parameters.Add("@Rol", SqlDbType.VarChar, 3).Value = RoleCode
                .Connection.Open()
                .ExecuteNonQuery()
                Return True
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Applications.InstallApp")
            Return False
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Enables or disables a language for the given application and for KRN together, since the IN
    ''' list covers both codes. The language table is then re-read so the next language view shows
    ''' the new state.
    ''' </summary>
    Function SetLng(ByVal AppCode As String, ByVal LngCode As String, ByVal Value As Boolean) As Boolean

        Dim Sql
        Sql = "UPDATE Languages SET Enabled=@Enabled WHERE AppCode IN ('KRN',@AppCode) AND LngCode=@LngCode"

        Try

            With Parent.Config.SqlCommand
                .CommandText = Sql
                .Parameters.Add("@AppCode", SqlDbType.VarChar, 30).Value = AppCode
                .Parameters.Add("@LngCode", SqlDbType.VarChar, 3).Value = LngCode
                .Parameters.Add("@Enabled", SqlDbType.Bit).Value = Value
                .Connection.Open()
                .ExecuteNonQuery()
                ' The reload runs only after a successful update, while the connection is still
                ' open.
                DalroriaLanguages = LoadLanguages()
                Return True
            End With
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Applications.InstallApp")
            Return False
        Finally
            Parent.Config.SqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Asks whether to update the application, naming it by its tree node, which is found by code
    ''' through the node's Name. Any answer other than No counts as yes.
    ''' </summary>
    Function ConfirmUpdate(ByVal AppCode As String) As Boolean

        Dim AppName As String = RootNode.Nodes.Item(AppCode).Text
        Dim Title As String = "Aktualizace aplikace"
        Dim msg As String = String.Format("Přejete si aktualizovat aplikaci {0}?", AppName)
        Dim dr As DialogResult = MessageBox.Show(Parent, msg, Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If dr = Windows.Forms.DialogResult.No Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Starts a background update of an application. Parent.OpenXmlDoc fills Path by reference with
    ''' the chosen source; the value #save# means the build should be stored for offline use, which
    ''' SaveUpdate does instead. Otherwise the Updater gets the source, the target paths, the
    ''' database files table and the optional database or schema restriction. The host then runs it
    ''' and raises NextCommand on completion.
    ''' </summary>
    Public Sub Update(ByVal AppCode As String, ByVal AppVersion As String, ByVal UpdateOnlyDatabase As String, ByVal UpdateOnlySchema As String, ByVal SqlVersion As String, ByVal NextCommand As String, Optional ByVal UpdateTemplates As Boolean = True, Optional ByVal UpdateFiles As Boolean = True, Optional ByVal UpdateDatabases As Boolean = True, Optional ByVal UpdateLanguages As Boolean = True)


        Dim ObjBgProc As New Updater(Me, UpdateTemplates, UpdateFiles, UpdateDatabases, UpdateLanguages)
        Dim Path As String = ""

        Try

            With ObjBgProc

                .XmlDoc = Parent.OpenXmlDoc(Path, MainForm.DocTypes.ApplicationUpdate, AppCode, AppVersion, SqlVersion)
                ' #save# is a marker value returned by OpenXmlDoc, not a real path.
                If Path = "#save#" Then
                    SaveUpdate(AppCode, AppVersion)
                    Exit Sub
                Else
                    .SourcePath = Path
                End If
                .AppCode = AppCode
                ' The configured paths are lower-cased before %appcode% is replaced, so the
                ' placeholder matches whatever its letter case. C:\Apps\%AppCode% with code ABC
                ' gives c:\apps\ABC.
                .TemplatePath = Parent.Config.TemplatePath.ToLower.Replace("%appcode%", AppCode)
                .ApplicationPath = Parent.Config.ApplicationPath.ToLower.Replace("%appcode%", AppCode)

                ' The Updater gets the cached files table itself, so it sees the state from the
                ' last Load.
                .Databases = DalroriaDatabaseFiles
                .UpdateOnlyDatabase = UpdateOnlyDatabase
                .UpdateOnlySchema = UpdateOnlySchema
                .SqlVersion = SqlVersion
            End With

            ' The host raises NextCommand back into OnAction as BackgroundProcessCompleted when
            ' the Updater ends.
            Parent.RunBackgroundProces(ObjBgProc, Me, NextCommand)

        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        End Try
    End Sub


    ''' <summary>
    ''' Downloads an application build for offline installation. After the user picks a folder and
    ''' whether to use the beta channel, it fetches update.xml for the application and version and
    ''' saves it as '&lt;app&gt; &lt;ver&gt;.install'. It then downloads each template, file,
    ''' language and script zip named in the manifest into the Files subfolder. Zips already present
    ''' are skipped, so a rerun into the same folder only fetches what is missing.
    ''' </summary>
    Public Sub SaveUpdate(ByVal App As String, ByVal Ver As String)

        Dim dlg As frmSaveUpdates
        Dim SiteID As String
        Dim Path As String

        Dim tmp As String
        Dim doc As XmlDocument
        Dim node1 As XmlNode

        Dim TmpName As String
        Dim TmpPath As String
        Dim TmpUID As String

        Dim FileName As String
        Dim FilePath As String
        Dim FileUID As String

        Dim LngApp As String
        Dim LngCode As String
        Dim FileNam As String

        Dim ScriptDbName As String
        Dim ScriptName As String
        Dim ScriptUID As String

        Dim Err As String
        Dim url As String

        Try

            dlg = New frmSaveUpdates
            dlg.txtApp.Text = App & " " & Ver
            dlg.txtPath.Text = Parent.Config.OfflineFiles
            dlg.chbBeta.Text = "Beta"
            If dlg.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                If dlg.chbBeta.Checked Then
                    ' Beta requests site ID -99 and the regular channel 0. SiteID is a String, so
                    ' the value goes into the URL as text.
                    SiteID = -99
                Else
                    SiteID = 0
                End If

                Path = dlg.txtPath.Text
            Else
                Parent.Log.Clear()
                Exit Sub
            End If
            dlg = Nothing

            ' Repaints the form so the area of the closed dialog is redrawn before the long
            ' synchronous downloads start.
            Parent.Refresh()

            ' Creates the target folder and its Files subfolder; CreateDirectory does nothing when
            ' they already exist.
            Directory.CreateDirectory(Path)
            Directory.CreateDirectory(System.IO.Path.Combine(Path, "Files"))

            Parent.Log.Clear()
            Parent.Log.WriteLine(My.Resources.Resource.LogSaveInstalation, ILogWriter.LineStyle.Title, -1, False, False)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)
            Parent.Log.WriteLine(My.Resources.Resource.LogDownloadUpdateFile, ILogWriter.LineStyle.Description, -1, False, False)

            'stahne update.xml
            With Parent.Config
                ' The query string carries application, version and the site ID chosen above, e.g.
                ' app=ABC&ver=1.2&siteid=0, sent to the configured web server.
                url = "http://" & .WebServer & "/xml/update.aspx?app=" & App & "&ver=" & Ver & "&siteid=" & SiteID
                tmp = My.Resources.Resource.MsgConnectingWith & " " & .WebServer
            End With
            Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -1, False, False)
            doc = New XmlDocument()
            ' Clearing XmlResolver stops the load from resolving external entities or DTDs
            ' referenced in the document.
            doc.XmlResolver = Nothing
            doc.Load(url)
            Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True, False)
            ' The server reports problems through an Err attribute on the root element. A
            ' non-empty value is logged and nothing is saved.
            Err = doc.DocumentElement.Attributes("Err").Value

            If Err <> "" Then
                Parent.Log.WriteLine(Err, ILogWriter.LineStyle.Err, -1, False, False)
                Exit Sub
            End If


            ' The manifest is saved in the chosen folder as application, space, version plus
            ' .install, e.g. 'ABC 1.2.install'.
            url = Path & "\" & App & " " & Ver & ".install"
            Parent.Log.WriteLine(My.Resources.Resource.LogSaving & " " & url, ILogWriter.LineStyle.Proggress, -1, False, False)
            doc.Save(url)
            Parent.Log.WriteLine(My.Resources.Resource.LogSaving & " " & url & vbTab & "hotovo", ILogWriter.LineStyle.Proggress, -2, True, False)


            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)


            'templates
            Parent.Log.WriteLine(My.Resources.Resource.LogTemplateDownloading, ILogWriter.LineStyle.Description, -1, False, False)
            ' Each template is stored as Files\<FileUID>.zip and is fetched from /files/templates/
            ' only when that file isn't there yet.
            For Each node1 In doc.SelectNodes("/Build/Templates/Template")

                TmpName = node1.Attributes("FileName").Value
                TmpPath = node1.Attributes("FilePath").Value
                TmpUID = node1.Attributes("FileUID").Value

                tmp = My.Resources.Resource.LogDownloading & " " & IIf(TmpPath = "", "", TmpPath & "\") & TmpName
                Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -1, False, False)

                If File.Exists(Path & "\Files\" & TmpUID & ".zip") Then
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogAlreadyExists, ILogWriter.LineStyle.Proggress, -2, True, False)
                Else
                    Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -2, True, False)
                    My.Computer.Network.DownloadFile("http://" & Parent.Config.WebServer & "/files/templates/" & TmpUID & ".zip", Path & "\Files\" & TmpUID & ".zip")
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True, False)
                End If

            Next
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)
            '/templates
            'files
            Parent.Log.WriteLine(My.Resources.Resource.LogAppFilesDownload, ILogWriter.LineStyle.Description, -1, False, False)
            ' Application files use the same UID naming but come from /files/files/.
            For Each node1 In doc.SelectNodes("/Build/Files/File")
                FileName = node1.Attributes("FileName").Value
                FilePath = node1.Attributes("FilePath").Value
                FileUID = node1.Attributes("FileUID").Value

                tmp = My.Resources.Resource.LogDownloading & " " & IIf(FilePath = "", "", FilePath & "\") & FileName
                Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -1, False, False)

                If File.Exists(Path & "\Files\" & FileUID & ".zip") Then
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogAlreadyExists, ILogWriter.LineStyle.Proggress, -2, True, False)
                Else
                    Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -2, True, False)
                    My.Computer.Network.DownloadFile("http://" & Parent.Config.WebServer & "/files/files/" & FileUID & ".zip", Path & "\Files\" & FileUID & ".zip")
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True, False)
                End If

            Next
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)
            'lng
            Parent.Log.WriteLine(My.Resources.Resource.LogLngFilesDownload, ILogWriter.LineStyle.Description, -1, False, False)
            ' Language packs are also named by FileUID and also come from /files/files/.
            For Each node1 In doc.SelectNodes("/Build/Languages/Language")

                LngApp = node1.Attributes("AppCode").Value
                LngCode = node1.Attributes("LngCode").Value
                FileNam = node1.Attributes("FileUID").Value

                tmp = My.Resources.Resource.LogDownloading & " " & LngApp & " " & LngCode
                Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -1, False, False)

                If File.Exists(Path & "\Files\" & FileNam & ".zip") Then
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogAlreadyExists, ILogWriter.LineStyle.Proggress, -2, True, False)
                Else
                    Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -2, True, False)
                    My.Computer.Network.DownloadFile("http://" & Parent.Config.WebServer & "/files/files/" & FileNam & ".zip", Path & "\Files\" & FileNam & ".zip")
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True, False)
                End If

            Next
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)
            'lng
            'script
            Parent.Log.WriteLine(My.Resources.Resource.LogDbScriptsDownload, ILogWriter.LineStyle.Description, -1, False, False)
            ' Database scripts come from /files/scripts/; the database name only labels the log
            ' line.
            For Each node1 In doc.SelectNodes("/Build/Scripts/Script")
                ScriptDbName = node1.Attributes("DatabaseName").Value
                ScriptName = node1.Attributes("ScriptName").Value
                ScriptUID = node1.Attributes("FileUID").Value


                tmp = My.Resources.Resource.LogDownloading & " " & IIf(ScriptDbName = "", "", ScriptDbName & " - ") & ScriptName
                Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -1, False, False)

                If File.Exists(Path & "\Files\" & ScriptUID & ".zip") Then
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogAlreadyExists, ILogWriter.LineStyle.Proggress, -2, True, False)
                Else
                    Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -2, True, False)
                    My.Computer.Network.DownloadFile("http://" & Parent.Config.WebServer & "/files/scripts/" & ScriptUID & ".zip", Path & "\Files\" & ScriptUID & ".zip")
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True, False)
                End If
            Next
            Parent.Log.WriteLine(My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Title, -1, False, False)
            'script


        Catch ex As Exception
            ' Any failure stops the remaining downloads and is logged. Zips already finished stay
            ' and are skipped on the next run.
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        End Try

    End Sub

    ''' <summary>
    ''' Joins the stored batches of the selected receive data source. It loads '&lt;client&gt; -
    ''' &lt;site&gt;.data' from the offline folder, the name SaveBatches writes when saving there.
    ''' Each DataFile's Source and Batch go to a BatchJoiner rooted at the offline Data folder,
    ''' which is then told to finish.
    ''' </summary>
    Public Sub JoinData(ByVal DatabaseName As String)
        Dim lvi As ListViewItem = Parent.ListView.SelectedItems(0)
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        ' Sub-items 2 and 3 of the selected row are the client and site columns of the data source
        ' list.
        doc.Load(Path.Combine(Parent.Config.OfflineFiles, lvi.SubItems.Item(2).Text & " - " & lvi.SubItems.Item(3).Text & ".data"))
        Dim Joiner As New BatchJoiner(Parent, lvi.SubItems.Item(2).Text & " - " & lvi.SubItems.Item(3).Text)
        For Each node As XmlNode In doc.SelectNodes("//DataFile")
            ' Source already starts with the Site_#### folder that SaveBatches prefixed, so it
            ' resolves under the Data folder.
            Joiner.Add(Parent.Config.OfflineFiles & "\Data", "", node.Attributes("Source").Value, node.Attributes("Batch").Value)
        Next
        Joiner.Finish()

    End Sub

    ''' <summary>
    ''' Loads replication data for the checked data sources into the receive database.
    ''' Parent.OpenXmlDoc returns the batch list and fills Path by reference. With no document there
    ''' is nothing to import; with #save#, each checked source's batches are saved for offline use
    ''' through SaveBatches; otherwise every checked source is added to a Replicator that runs in
    ''' the background.
    ''' </summary>
    Public Sub ImportData(ByVal DatabaseName As String, ByVal FileName As String)
        Dim LoadData As Replicator

        ' At least one data source must be checked, or nothing happens beyond the warning.
        If Parent.ListView.CheckedItems.Count = 0 Then
            MsgBox(My.Resources.Resource.MsgNoDataSourceSelected, MsgBoxStyle.Exclamation)
            Exit Sub
        Else
            ' The Replicator asks how many batches to import through ConfirmBatchesCount.
            LoadData = New Replicator(Parent.Config, AddressOf ConfirmBatchesCount, Nothing)
        End If

        Dim Path As String

        Try

            With LoadData
                Path = ""
                ' pCurrentDB follows the file being imported into.
                pCurrentDB = FileName
                .XmlDoc = Parent.OpenXmlDoc(Path, MainForm.DocTypes.DataFiles, DatabaseName, "", "")
                ' A missing batch list means there is nothing to import, so the method returns
                ' quietly.
                If .XmlDoc Is Nothing Then
                    'Chyba - neni batches.xml, takze neni nic k importu
                    Exit Sub
                Else
                    .SourcePath = Path
                End If
                .DbLogicalName = DatabaseName
                .DbPhysicalName = FileName
                For Each i As ListViewItem In Parent.ListView.CheckedItems
                    If Path = "#save#" Then
                        ' Sub-items are 1 site ID, 2 client, 3 site and 4 last batch. SaveBatches
                        ' gets the site name as 'client - site'.
                        SaveBatches(LoadData.XmlDoc, CInt(i.SubItems(1).Text), i.SubItems(2).Text & " - " & i.SubItems(3).Text, DatabaseName)
                    Else
                        ' For an import, the site ID, client, site and last batch number are
                        ' passed, with 0 as the last argument.
                        .AddSite(CInt(i.SubItems(1).Text), i.SubItems(2).Text, i.SubItems(3).Text, i.SubItems(4).Text, 0)
                    End If
                Next

            End With

            ' Saving offline ends here; only a real import starts the background process, whose
            ' completion arrives as ImportData.
            If Path = "#save#" Then
                Exit Sub
            End If

            Parent.RunBackgroundProces(LoadData, Me, "ImportData")
        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Saves one site's part of the batch list for offline loading. A clone of the shared document
    ''' is cut down to that site's DataFile nodes, their Source paths are moved under a Site_####
    ''' folder and the root's identifying attributes are rewritten. The result is saved as '&lt;site
    ''' name&gt;.data', and each batch zip is downloaded into Data\Site_####, skipping any that
    ''' already exist.
    ''' </summary>
    Public Sub SaveBatches(ByVal Doc As XmlDocument, ByVal SiteID As Integer, ByVal SiteName As String, ByVal DatabaseName As String)
        ' Static, so the value survives between calls. Once the user ticks the skip option, later
        ' sites are saved straight to the offline folder without the dialog.
        Static SaveToSource As Boolean

        Try
            ' Four-digit site folder name: site 12 gives Site_0012.
            Dim TempPath As String = "Site_" & Format(SiteID, "0000")

            Dim node As XmlNode
            Dim SiteDoc As XmlDocument
            SiteDoc = New XmlDocument
            ' Clone gives each site its own copy. ImportData passes the same document for every
            ' checked source, so editing it in place would strip other sites' nodes before their
            ' turn.
            SiteDoc = CType(Doc.Clone, XmlDocument)
            Dim Path As String
            Dim dlg As frmSaveUpdates

            Dim tmp As String
            Dim root As XmlElement

            Dim Batch As String
            Dim Err As String

            Dim TmpList As ArrayList

            If SaveToSource Then
                Path = Parent.Config.OfflineFiles
            Else

                dlg = New frmSaveUpdates
                dlg.Text = My.Resources.Resource.ReceiveReplicationNodeTitle
                dlg.txtApp.Text = SiteName
                dlg.lblApp.Text = My.Resources.Resource.ColumnSite
                dlg.chbBeta.Text = My.Resources.Resource.SkipSiteConfirmation
                dlg.txtPath.Text = Parent.Config.OfflineFiles
                If dlg.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                    Path = dlg.txtPath.Text
                    If dlg.chbBeta.Checked Then SaveToSource = True
                Else
                    Exit Sub
                End If
                dlg = Nothing
            End If


            Parent.Refresh()


            ' Creates the chosen folder and the Data\Site_#### folder under it.
            Directory.CreateDirectory(Path)
            Directory.CreateDirectory(System.IO.Path.Combine(Path, "Data", TempPath))

            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)
            Parent.Log.WriteLine(My.Resources.Resource.LogSavaBatchesList, ILogWriter.LineStyle.Description, -1, False, False)

            root = SiteDoc.DocumentElement()
            ' A non-empty Err attribute on the root is logged and nothing is saved.
            Err = root.Attributes("Err").Value

            If Err <> "" Then
                Parent.Log.WriteLine(Err, ILogWriter.LineStyle.Err, -1, False, False)
                Exit Sub
            End If

            TmpList = New ArrayList
            ' Nodes of other sites are collected first and removed after the loop, because
            ' removing children while enumerating ChildNodes would disturb the enumeration. Kept
            ' nodes get the site folder prefixed: Source b01 becomes Site_0012\b01.
            For Each node In root.ChildNodes
                ' CDbl compares the Site attribute as a number, so a padded value such as 012
                ' still matches site 12.
                If CDbl(node.Attributes("Site").Value) <> SiteID Then
                    TmpList.Add(node)
                Else
                    node.Attributes("Source").Value = TempPath & "\" & node.Attributes("Source").Value
                End If
            Next
            For Each node In TmpList
                root.RemoveChild(node)
            Next

            ' ClientID is dropped and SiteID, Client and Site are set for this site. Client and
            ' Site both take the first space-separated word of the site name, so 'C1 - Main' gives
            ' C1.
            SiteDoc.DocumentElement.Attributes.RemoveNamedItem("ClientID")
            SiteDoc.DocumentElement.Attributes("SiteID").Value = CStr(SiteID)
            SiteDoc.DocumentElement.Attributes("Client").Value = SiteName.Split(" ")(0)
            SiteDoc.DocumentElement.Attributes("Site").Value = SiteName.Split(" ")(0)

            ' Saved as '<site name>.data' in the chosen folder; JoinData later opens this name
            ' from the offline folder.
            tmp = Path & "\" & SiteName & ".data"

            Parent.Log.WriteLine(My.Resources.Resource.LogSaving & " " & tmp, ILogWriter.LineStyle.Proggress, -1, False, False)
            SiteDoc.Save(tmp)
            Parent.Log.WriteLine(My.Resources.Resource.LogSaving & " " & tmp & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True, False)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)

            root = Nothing
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)

            'files
            Parent.Log.WriteLine(My.Resources.Resource.LogBatchFilesDownload, ILogWriter.LineStyle.Description, -1, False, False)
            For Each node1 As XmlNode In SiteDoc.SelectNodes("/DataFiles/DataFile")

                'nactou se atributy

                Batch = node1.Attributes("Batch").Value
                ' After the prefix above, segment 1 of Source is the original batch file name.
                Dim FileNameBatch As String = node1.Attributes("Source").Value.Split("\")(1)

                tmp = My.Resources.Resource.BatchDownloading & " " & Batch
                Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -1, False, False)

                ' An existing zip is kept, so an interrupted save can be rerun and only fetches
                ' the missing batches.
                If File.Exists(Path & "\Data\" & TempPath & "\" & FileNameBatch & ".zip") Then
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogAlreadyExists, ILogWriter.LineStyle.Proggress, -2, True, False)
                Else
                    Parent.Log.WriteLine(tmp, ILogWriter.LineStyle.Proggress, -2, True, False)
                    ' Batch zips come from /files/data/<database>/ on the configured web server.
                    My.Computer.Network.DownloadFile("http://" & Parent.Config.WebServer & "/files/data/" & DatabaseName & "/" & FileNameBatch & ".zip", Path & "\Data\" & TempPath & "\" & FileNameBatch & ".zip")
                    Parent.Log.WriteLine(tmp & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2, True, False)
                    Parent.Refresh()
                End If

            Next
            Parent.Log.WriteLine(Tools.FirstUpper(My.Resources.Resource.LogCompleted), ILogWriter.LineStyle.Title, -1, False, False)
            'files


        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        End Try
    End Sub



    ''' <summary>
    ''' Reads rep.datasources of the given receive database into pDS, keyed by SiteID, and makes
    ''' that database current. The shared command is pointed at the configured connection and
    ''' switched to the database with ChangeDatabase; the connection is closed again at the end.
    ''' </summary>
    Public Sub LoadDataSources(ByVal DbName)
        pCurrentDB = DbName
        Dim cmd As SqlCommand = Parent.Config.SqlCommand
        cmd.Connection = Parent.Config.SqlConnection

        With cmd
            .Connection.Open()
            .Connection.ChangeDatabase(DbName)
            ' Reads the columns ShowDataSources draws, plus the Active flag that the check boxes
            ' mirror.
            .CommandText = "select SiteID,ClientName,SiteName,LastBatchNumber,LastRowNumber,LastEventDate,ExecutedDate,DatabaseName,Active from rep.datasources"

            pDS = New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(pDS)
            pDS.PrimaryKey = New DataColumn() {pDS.Columns("SiteID")}
            .Connection.Close()

        End With
    End Sub

    ''' <summary>
    ''' Redraws the list from pDS, with Checked set from the Active column under StopEvents. Tags
    ''' are apps\&lt;site ID&gt;. Site IDs show as three digits (7 as 007) and dates as yyyy-MM-dd
    ''' HH:mm, or blank when null.
    ''' </summary>
    Public Sub ShowDataSources()
        Parent.ListView.Items.Clear()
        Parent.StopEvents = True
        For Each row As DataRow In pDS.Rows
            With Parent.ListView.Items.Add("")
                .Tag = "apps\" & row("SiteID")
                .Checked = CBool(row("Active"))
                .SubItems.Add(Format(row("SiteID"), "000"))
                .SubItems.Add(row("ClientName"))
                .SubItems.Add(row("SiteName"))
                .SubItems.Add(Tools.IsNull(row("LastBatchNumber"), 0))
                If IsDBNull(row("LastEventDate")) Then
                    .SubItems.Add("")
                Else
                    .SubItems.Add(Format(row("LastEventDate"), "yyyy-MM-dd HH:mm"))
                End If

                If IsDBNull(row("ExecutedDate")) Then
                    .SubItems.Add("")
                Else
                    .SubItems.Add(Format(row("ExecutedDate"), "yyyy-MM-dd HH:mm"))
                End If
            End With

        Next
        Parent.StopEvents = False

    End Sub

    ''' <summary>
    ''' Reads rep.databatches of the given send database, newest batch first, into pDB keyed by
    ''' BatchNumber, and makes that database current for the batch buttons.
    ''' </summary>
    Public Sub LoadDataBatches(ByVal DbName As String)
        pCurrentDB = DbName
        Dim cmd As SqlCommand = Parent.Config.SqlCommand
        cmd.Connection = Parent.Config.SqlConnection

        With cmd
            .Connection.Open()
            .Connection.ChangeDatabase(DbName)
            .CommandText = "select BatchNumber,LastRowNumber,LastEventDate,Size,CompressedSize,SendDate from rep.databatches ORDER BY BatchNumber DESC"

            pDB = New DataTable
            Dim da As New SqlDataAdapter(cmd)
            da.Fill(pDB)
            .Connection.Close()
            pDB.PrimaryKey = New DataColumn() {pDB.Columns("BatchNumber")}
        End With

    End Sub

    ''' <summary>
    ''' Draws one row per batch: the number as four digits (42 as 0042), the last event date, the
    ''' last row number grouped by spaces (1234567 as 1 234 567), size and compressed size divided
    ''' by 1024 as kB (2048000 bytes as 2 000 kB), and the send date, which stays blank until the
    ''' batch is sent.
    ''' </summary>
    Public Sub ShowDataBatches()
        Parent.ListView.Items.Clear()
        Parent.StopEvents = True
        For Each row As DataRow In pDB.Rows
            With Parent.ListView.Items.Add("")
                .SubItems.Add(Format(row("BatchNumber"), "0000"))
                If IsDBNull(row("LastEventDate")) Then
                    .SubItems.Add("")
                Else
                    .SubItems.Add(Format(row("LastEventDate"), "yyyy-MM-dd"))
                End If
                .SubItems.Add(Format(row("LastRowNumber"), "### ### ##0"))
                .SubItems.Add(Format(row("Size") / 1024, "# ##0 kB"))
                .SubItems.Add(Format(row("CompressedSize") / 1024, "# ##0 kB"))
                If IsDBNull(row("SendDate")) Then
                    .SubItems.Add("")
                Else
                    .SubItems.Add(Format(row("SendDate"), "yyyy-MM-dd HH:mm"))
                End If
            End With

        Next
        Parent.StopEvents = False
    End Sub

    ''' <summary>
    ''' Callback handed to the Replicator. It runs the count dialog through Parent.Invoke, which
    ''' executes it on the form's UI thread and waits for the result, so the callback can be called
    ''' from a worker thread.
    ''' </summary>
    Private Function ConfirmBatchesCount(ByVal max As Integer, ByVal site As String, ByVal client As String) As Integer
        Return Parent.Invoke(New Replicator.CountDelegate(AddressOf ConfirmBatchesCountInternal), max, site, client)
    End Function

    ''' <summary>
    ''' Lets the user import between 1 and max batches, defaulting to all of them. Cancel throws
    ''' OperationCanceledException, which Invoke passes back to the calling thread.
    ''' </summary>
    Private Function ConfirmBatchesCountInternal(ByVal max As Integer, ByVal site As String, ByVal client As String) As Integer
        Dim dlg As New frmImportCount
        dlg.Label1.Text = String.Format(My.Resources.Resource.MsgBathesToImportCount, site, client)
        dlg.NumericUpDown1.Minimum = 1
        dlg.NumericUpDown1.Maximum = max
        dlg.NumericUpDown1.Value = max
        If dlg.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
            Return Convert.ToInt32(dlg.NumericUpDown1.Value)
        Else
            Throw New OperationCanceledException
        End If

    End Function

    ''' <summary>
    ''' Offers a site-specific SQL script after an update or licence update. The text of
    ''' Custom/Site_####.zip is fetched from the web server's files area, e.g. Site_0012.zip for
    ''' site 12. When the text is not empty and the user agrees, it runs as one command on the
    ''' shared connection, and any error is logged.
    ''' </summary>
    Public Sub CustomScript()

        Dim fileName As String = "Site_" & Format(Parent.Config.SiteId, "0000") & ".zip"

        Dim Script As String = Tools.DownloadText(String.Format("http://{0}/files", Parent.Config.WebServer), "Custom", fileName, 1250, True)

        If Script <> "" Then
            If MsgBox(My.Resources.Resource.CustomScriptQuestion, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Custom script") = MsgBoxResult.Yes Then
                Parent.Log.WriteLine("", ILogWriter.LineStyle.Title, -1, False, False)
                Parent.Log.WriteLine(My.Resources.Resource.CustomScriptTitle, ILogWriter.LineStyle.Title, -1, False, False)

                With Parent.Config.SqlCommand
                    Try
                        .Connection.Open()
                        .CommandText = Script
                        .ExecuteNonQuery()
                        Parent.Log.WriteLine(My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -1, False, False)

                    Catch ex As Exception
                        Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)

                    Finally
                        .Connection.Close()
                    End Try
                End With

            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the next physical database for a logical name. The user picks a description and an
    ''' optional collation and compatibility level; cancelling throws OperationCanceledException
    ''' before anything is created. The data and log files go to DatabasePath. The new database is
    ''' registered in DatabaseFiles and tagged with extended properties for site, version 0.0.0,
    ''' description and both replication flags.
    ''' </summary>
    Public Sub AddDB(ByVal DatabaseName As String)

        Dim DbNum As Integer
        Dim DbName As String
        Dim DbAlias As String
        Dim Description As String
        Dim Collation As String = ""
        Dim CompatibilityLevel As String = ""


        Dim Tmp As New frmDatabaseDescription
        Tmp.cbxCollation.SelectedIndex = 0
        Tmp.cbxSQL.SelectedIndex = 0
        If Tmp.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
            Description = Tmp.txtDescription.Text
            ' Index 0 of each combo means default: the collation and level stay empty and are not
            ' applied.
            If Tmp.cbxCollation.SelectedIndex > 0 Then
                Collation = CStr(Tmp.cbxCollation.SelectedItem)
            End If
            If Tmp.cbxSQL.SelectedIndex > 0 Then
                ' The combo index maps to a level through this array: 1 → 120, 2 → 140, 3 → 150, 4
                ' → 160. ChangeDatabaseDesc uses the same mapping in both directions.
                CompatibilityLevel = New String() {"", "120", "140", "150", "160"}(Tmp.cbxSQL.SelectedIndex)
            End If
        Else
            Throw New OperationCanceledException
        End If
        Tmp = Nothing

        Parent.Refresh()

        With Parent.Config.SqlCommand
            Try

                .Connection.Open()
                ' Suffixes are stored as text and cast to int for MAX. With none stored, ISNULL
                ' gives -1, so the first database gets 0; suffixes 0, 1 and 2 give 3.
                .CommandText = "SELECT ISNULL(MAX(cast(Suffix as int)),-1)+1 FROM DatabaseFiles WHERE DatabaseName = @DatabaseName"
                .Parameters.AddWithValue("@DatabaseName", DatabaseName)
                DbNum = .ExecuteScalar()
                ' Suffix 0 uses the bare name, 1 to 24 append _n (D_3), and 25 and up append a
                ' three-digit _nnn (D_025) and also store that name as Alias.
                If DbNum = 0 Then
                    DbName = DatabaseName
                    DbAlias = ""
                ElseIf DbNum < 25 Then
                    DbName = DatabaseName & "_" & DbNum.ToString("0")
                    DbAlias = ""
                Else
                    DbName = DatabaseName & "_" & DbNum.ToString("000")
                    DbAlias = DbName
                End If

                Dim mdffile As String = Parent.Config.DatabasePath & "\" & DbName & ".mdf"
                Dim ldffile As String = Parent.Config.DatabasePath & "\" & DbName & "_log.ldf"

                ' Rename existing mdf and ldf files if they exist.
                If Parent.Config.DatabaseExternalPath <> "" Then
                    Dim extMdfFile As String = Parent.Config.DatabaseExternalPath & "\" & DbName & ".mdf"
                    Dim extLdfFile As String = Parent.Config.DatabaseExternalPath & "\" & DbName & "_log.ldf"
                    If File.Exists(extMdfFile) Then
                        Dim oldIndex As Integer = 0
                        ' Finds the first free backup name: .old, then .old1, .old2 and so on.
                        ' With D.mdf.old already present, D.mdf moves to D.mdf.old1.
                        Do While File.Exists(extMdfFile & ".old" & IIf(oldIndex = 0, "", oldIndex))
                            oldIndex += 1
                        Loop
                        File.Move(extMdfFile, extMdfFile & ".old" & IIf(oldIndex = 0, "", oldIndex))
                    End If
                    If File.Exists(extLdfFile) Then
                        Dim oldIndex As Integer = 0
                        Do While File.Exists(extLdfFile & ".old" & IIf(oldIndex = 0, "", oldIndex))
                            oldIndex += 1
                        Loop
                        File.Move(extLdfFile, extLdfFile & ".old" & IIf(oldIndex = 0, "", oldIndex))
                    End If
                End If

                ' CREATE DATABASE runs from master. The logical file names use the base name and
                ' base_log, not the suffixed name, so every numbered copy shares them.
                .Connection.ChangeDatabase("master")
                .CommandText = String.Format("CREATE DATABASE {0} ON (NAME={1}, FILENAME='{2}') LOG ON (NAME={3}, FILENAME='{4}')", _
                                             DbName, DatabaseName, mdffile, DatabaseName & "_log", ldffile)

                ' COLLATE is appended only when a collation was picked.
                If Not String.IsNullOrEmpty(Collation) Then
                    .CommandText = .CommandText & " COLLATE " & Collation
                End If

                .ExecuteNonQuery()

                ' The compatibility level is applied after creation, in a separate statement.
                If Not String.IsNullOrEmpty(CompatibilityLevel) Then
                    .CommandText = String.Format("ALTER DATABASE {0} SET COMPATIBILITY_LEVEL = {1}", DbName, CompatibilityLevel)
                    .ExecuteNonQuery()
                End If


                ' Back in the configuration database to register the file. The Alias column is
                ' written only for suffixes of 25 and up.
                .Connection.ChangeDatabase(Parent.Config.DatabaseName)
                Dim SiteId As Integer = Parent.Config.SiteId
                'insert do DatabaseFiles
                If DbAlias = "" Then
                    .CommandText = String.Format("INSERT INTO DatabaseFiles(SiteId,DatabaseName,Suffix,Description) Values ({0},@DatabaseName,{1},@Description)", SiteId, DbNum)
                Else
                    .CommandText = String.Format("INSERT INTO DatabaseFiles(SiteId,DatabaseName,Suffix,Description,Alias) Values ({0},@DatabaseName,{1},@Description,@Alias)", SiteId, DbNum)
                    .Parameters.AddWithValue("@Alias", DbAlias)
                End If
                .Parameters.AddWithValue("@Description", Description)
                .ExecuteNonQuery()

                'extendedpropery v nove databazi
                .Connection.ChangeDatabase(DbName)
                ' The new database gets its own SiteID, Version 0.0.0, Description and both
                ' replication flags as database-level extended properties. @Description is still
                ' bound from the insert above.
                .CommandText = "EXEC sp_addextendedproperty 'SiteID', " & SiteId : .ExecuteNonQuery()
                .CommandText = "EXEC sp_addextendedproperty 'Version', '0.0.0'" : .ExecuteNonQuery()
                .CommandText = "EXEC sp_addextendedproperty 'Description', @Description" : .ExecuteNonQuery()
                .CommandText = "EXEC sp_addextendedproperty 'IsReplicationTarget', '1'" : .ExecuteNonQuery()
                .CommandText = "EXEC sp_addextendedproperty 'IsReplicationSource', '1'" : .ExecuteNonQuery()


            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
            Finally
                .Connection.Close()
            End Try

        End With

    End Sub

    ''' <summary>
    ''' Attaches a database from DatabasePath\&lt;name&gt;.mdf. When an external path is configured,
    ''' both the mdf and the _log.ldf must exist there first; with no external path the files are
    ''' taken as present. If the files are missing or the attach fails, the file's DatabaseFiles row
    ''' is deleted.
    ''' </summary>
    Public Sub AttachDB(ByVal DbName As String)

        Parent.Log.Clear()
        Parent.Log.WriteLine("Attaching DB " & DbName, ILogWriter.LineStyle.Proggress, -1, False, False)

        Dim mdffile As String = Parent.Config.DatabasePath & "\" & DbName & ".mdf"
        Dim ldffile As String = Parent.Config.DatabasePath & "\" & DbName & "_log.ldf"
        Dim filesexist As Boolean

        If Parent.Config.DatabaseExternalPath <> "" Then
            Dim extMdfFile As String = Parent.Config.DatabaseExternalPath & "\" & DbName & ".mdf"
            Dim extLdfFile As String = Parent.Config.DatabaseExternalPath & "\" & DbName & "_log.ldf"
            If File.Exists(extMdfFile) AndAlso File.Exists(extLdfFile) Then
                filesexist = True
            Else
                filesexist = False
            End If
        Else
            filesexist = True
        End If

        If filesexist Then
            With Parent.Config.SqlCommand
                Try

                    .Connection.Open()
                    ' Only the mdf file is named in the attach statement.
                    .CommandText = String.Format("CREATE DATABASE {0} ON (FILENAME = '{1}\{0}.mdf') FOR ATTACH", DbName, Parent.Config.DatabasePath)
                    .Connection.ChangeDatabase("master")
                    .ExecuteNonQuery()

                Catch ex As Exception
                    Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
                    ' On failure, the connection switches back to the configuration database
                    ' before the registration row is deleted.
                    .Connection.ChangeDatabase(Parent.Config.DatabaseName)
                    .CommandText = "DELETE DatabaseFiles WHERE FileName=@FileName"
                    .Parameters.AddWithValue("@FileName", DbName)
                    .ExecuteNonQuery()

                Finally
                    .Connection.Close()
                End Try
            End With
            Parent.Log.WriteLine("Attaching DB " & DbName & vbTab & "OK", ILogWriter.LineStyle.Proggress, -2, True, False)
        Else
            MsgBox(My.Resources.Resource.FilesNotFoundError, MsgBoxStyle.Critical)
            With Parent.Config.SqlCommand
                Try
                    .Connection.Open()
                    .CommandText = "DELETE DatabaseFiles WHERE FileName=@FileName"
                    .Parameters.AddWithValue("@FileName", DbName)
                    .ExecuteNonQuery()

                Catch ex As Exception
                    Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)

                Finally
                    .Connection.Close()
                End Try
            End With
        End If
    End Sub

    ''' <summary>
    ''' Detaches the database from master with sp_detach_db. The second argument, 'true', skips the
    ''' statistics update before detaching. The files stay on disk, so AttachDB can bring the
    ''' database back.
    ''' </summary>
    Public Sub DetachDB(ByVal DbName As String)
        Parent.Log.Clear()
        Parent.Log.WriteLine("Detaching DB " & DbName, ILogWriter.LineStyle.Proggress, -1, False, False)

        With Parent.Config.SqlCommand
            Try
                .Connection.Open()
                .CommandText = "EXEC sp_detach_db @DbName, 'true';"
                .Parameters.AddWithValue("@DbName", DbName)
                .Connection.ChangeDatabase("master")
                .ExecuteNonQuery()

            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)

            Finally
                .Connection.Close()
            End Try

        End With
        Parent.Log.WriteLine("Detaching DB " & DbName & vbTab & "OK", ILogWriter.LineStyle.Proggress, -2, True, False)
    End Sub

    ''' <summary>
    ''' Toggles the selected database's ForceInsertMode extended property. It adds the property as 1
    ''' when missing, otherwise flips 1 to 0 and any other value to 1. After the reload, the file
    ''' list shows the result as the user_edit icon.
    ''' </summary>
    Public Sub ForceInsertMode()
        Dim dbname As String = Parent.ListView.SelectedItems(0).SubItems.Item(1).Text
        With New SqlCommand
            Try
                .Connection = Parent.Config.SqlConnection
                .Connection.Open()
                .Connection.ChangeDatabase(dbname)

                .CommandText = "select value from sys.extended_properties where class=0 and name='ForceInsertMode'"
                Dim value As String = .ExecuteScalar
                ' ExecuteScalar gives Nothing when the property row doesn't exist yet.
                If value Is Nothing Then
                    .CommandText = "exec sp_addextendedproperty 'ForceInsertMode', '1'"
                Else
                    If CDbl(value) = 1 Then
                        .CommandText = "exec sp_updateextendedproperty 'ForceInsertMode', '0'"
                    Else
                        .CommandText = "exec sp_updateextendedproperty 'ForceInsertMode', '1'"
                    End If
                End If
                .ExecuteNonQuery()


            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
            Finally
                .Connection.Close()
            End Try
        End With

    End Sub

    ''' <summary>
    ''' After confirmation, shrinks the selected database from master, leaving 10 percent free
    ''' space, then runs spReindex inside it. Each step is timed with DateAndTime.Timer, which
    ''' counts seconds since midnight, and logged separately; a failed shrink doesn't stop the
    ''' reindex.
    ''' </summary>
    Public Sub ShrinkDB()
        Dim dbname As String = Parent.ListView.SelectedItems(0).SubItems.Item(1).Text
        Dim d As Double
        If MsgBox(String.Format(My.Resources.Resource.ShrinkDbQuestion, dbname), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then Exit Sub

        Parent.Log.WriteLine(My.Resources.Resource.ShrinkDbTitle & " " & dbname, ILogWriter.LineStyle.Title, -1, False, False)

        'shrink
        Parent.Log.WriteLine("shrink", ILogWriter.LineStyle.Proggress, -1, False, False)
        With Parent.Config.SqlCommand
            Try
                d = DateAndTime.Timer()
                .Connection.Open()
                .CommandTimeout = 2 * Parent.Config.SqlTimeOut
                .Connection.ChangeDatabase("Master")
                .CommandText = String.Format("DBCC SHRINKDATABASE ({0}, 10)", dbname)
                .CommandTimeout = 300
                .ExecuteNonQuery()
                .Connection.Close()
                d = DateAndTime.Timer() - d
                Parent.Log.WriteLine("shrink" & vbTab & "OK (" & Format(d, "0.0") & " s)", ILogWriter.LineStyle.Proggress, -2, True, False)
            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
            Finally
                .Connection.Close()
            End Try
        End With



        'reindex
        Parent.Log.WriteLine("reindexace", ILogWriter.LineStyle.Proggress, -1, False, False)
        With Parent.Config.SqlCommand
            Try
                d = DateAndTime.Timer()
                .Connection.Open()
                ' The reindex timeout is twice the configured SQL timeout.
                .CommandTimeout = 2 * Parent.Config.SqlTimeOut
                .Connection.ChangeDatabase(dbname)
                .CommandText = "EXEC spReindex"
                .ExecuteNonQuery()
                .Connection.Close()
                d = DateAndTime.Timer() - d
                Parent.Log.WriteLine("reindexace" & vbTab & "OK (" & Format(d, "0.0") & " s)", ILogWriter.LineStyle.Proggress, -2, True, False)
            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
            Finally
                .Connection.Close()
            End Try
        End With
        Parent.Log.WriteLine("hotovo", ILogWriter.LineStyle.Title, -1, False, False)

    End Sub

    ''' <summary>
    ''' Backs up the selected database and zips it. BACKUP writes Backup.bak into DatabasePath on
    ''' the server, and INIT overwrites any earlier one. The file is then looked for in the external
    ''' path, or in DatabasePath when none is set, so both settings must reach the same folder. The
    ''' zip holds the single entry Backup.bak, the name RestoreDB extracts, and the .bak is deleted
    ''' after zipping.
    ''' </summary>
    Public Sub SaveDB()
        Dim dbname As String = Parent.ListView.SelectedItems(0).SubItems.Item(1).Text

        Dim BackupPath As String = System.IO.Path.Combine(Parent.Config.DatabasePath, "Backup.bak")
        Dim sql As String = "BACKUP DATABASE [{0}] TO  DISK = N'{1}' WITH NOFORMAT, INIT,  NAME = N'LORMEVAN-Full',SKIP,NOREWIND,NOUNLOAD,STATS=10"
        Dim BackupCompleteTempPath As String
        Dim FileInfo As FileInfo = Nothing
        Dim ExternalPath As String = Parent.Config.DatabaseExternalPath
        If String.IsNullOrEmpty(ExternalPath) Then
            ExternalPath = Parent.Config.DatabasePath
        End If

        If MsgBox(String.Format(My.Resources.Resource.BackupQuestion, dbname), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
            Exit Sub
        End If

        Dim LogLine As Integer = Parent.Log.WriteLine(My.Resources.Resource.BackupLog, ILogWriter.LineStyle.Description, -1, False, False)
        Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)

        Dim TmpCommand As New SqlCommand
        Dim d As Double

        Try
            TmpCommand.CommandText = String.Format(sql, dbname, BackupPath)
            TmpCommand.Connection = Parent.Config.SqlConnection
            TmpCommand.Connection.Open()
            TmpCommand.CommandTimeout = 300
            ' With this flag, low-severity server errors arrive as InfoMessage events instead of
            ' exceptions. con_InfoMessage logs them together with the STATS progress messages.
            TmpCommand.Connection.FireInfoMessageEventOnUserErrors = True
            ' Assigning con hooks the WithEvents handler to this connection; Finally unhooks it.
            con = TmpCommand.Connection
            d = DateAndTime.Timer()
            TmpCommand.ExecuteNonQuery()
            d = DateAndTime.Timer() - d
            ' Writes OK onto the log line returned when the backup step was announced.
            Parent.Log.WriteLine(vbTab & "OK", ILogWriter.LineStyle.Description, LogLine, False, False)
            BackupCompleteTempPath = System.IO.Path.Combine(ExternalPath, "Backup.bak")


            If File.Exists(BackupCompleteTempPath) Then
                FileInfo = New FileInfo(BackupCompleteTempPath)
                Parent.Log.WriteLine(BackupPath & vbTab & Math.Round(FileInfo.Length / 1024 / 1024, 2).ToString("# ##0.0 MB") & " (" & Format(d, "0.0 s)"), ILogWriter.LineStyle.Proggress, -1, False, False)
            Else
                Parent.Log.WriteLine(BackupPath, ILogWriter.LineStyle.Proggress, -1, False, False)
            End If


        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        Finally
            con = Nothing
            TmpCommand.Connection.Close()
        End Try

        TmpCommand = Nothing


        Parent.Log.WriteLine(My.Resources.Resource.LogBackupSave, ILogWriter.LineStyle.Description, -1, False, False)

        ' FileInfo stays Nothing when the backup file wasn't found in the expected folder, so
        ' there is nothing to zip.
        If FileInfo Is Nothing Then
            Parent.Log.WriteLine(String.Format(My.Resources.Resource.UnableOpenFile, BackupPath), ILogWriter.LineStyle.Err, -1, False, False)
            Exit Sub
        End If

        Try

            Dim ZipPath As String
            With New SaveFileDialog
                .DefaultExt = "zip"
                .InitialDirectory = ExternalPath
                .FileName = dbname & ".zip"
                .Filter = "zip files|*.zip"
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ZipPath = .FileName
                Else
                    Parent.Log.WriteLine(My.Resources.Resource.LogInterupted, ILogWriter.LineStyle.Err, -1, False, False)
                    Exit Sub
                End If
            End With

            Dim fs As FileStream = File.Create(ZipPath)
            Dim zip As New ZipOutputStream(fs)
            Dim ze As New ZipEntry("Backup.bak")
            ze.DateTime = Now
            zip.PutNextEntry(ze)

            Dim bf As FileStream = FileInfo.OpenRead()

            Dim size As Int32

            ' An upper bound of 4096 gives a 4097-byte buffer.
            Dim buffer(4096) As Byte


            ' Read returns 0 at end of file; the last pass writes zero bytes and the loop ends.
            Do
                size = bf.Read(buffer, 0, buffer.Length)
                zip.Write(buffer, 0, size)
            Loop While size > 0

            bf.Close()
            zip.Close()

            Parent.Log.WriteLine(My.Resources.Resource.LogBackupSave & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True, False)
            ' Only the zip is kept, and its size is logged.
            FileInfo.Delete()
            FileInfo = New FileInfo(ZipPath)
            Parent.Log.WriteLine(ZipPath & vbTab & Math.Round(FileInfo.Length / 1024 / 1024, 2).ToString("# ##0.0 MB"), ILogWriter.LineStyle.Proggress, -1, False, False)

        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)

        End Try

    End Sub

    ''' <summary>
    ''' Restores the selected database from a zip made by SaveDB. The zip is extracted into the
    ''' external path (or DatabasePath) as Backup.bak, and the server reads the backup's logical
    ''' file names from DatabasePath. The target's current physical files are looked up. After the
    ''' user agrees, the database is set to single-user, restored over those files with MOVE and
    ''' REPLACE, and set back to multi-user, and then the description dialog opens.
    ''' </summary>
    Public Sub RestoreDB()

        Dim DbName As String = Parent.ListView.SelectedItems(0).SubItems.Item(1).Text
        Dim ZipPath As String = ""
        Dim ExternalPath As String = Parent.Config.DatabaseExternalPath
        If String.IsNullOrEmpty(ExternalPath) Then
            ExternalPath = Parent.Config.DatabasePath
        End If

        Dim BackupPhysicalName As String
        Dim BackupCompletePhysicalName As String
        Dim logicalname As String
        Dim logicalnamelog As String
        Dim physicalname As String
        Dim physicalnamelog As String

        ''Zvolit zazalnu

        Parent.Log.WriteLine(My.Resources.Resource.LogRestoreDb & " " & DbName, ILogWriter.LineStyle.Title, -1, False, False)
        Parent.Log.WriteLine(My.Resources.Resource.LogSelectBackupFile, ILogWriter.LineStyle.Description, -1, False, False)

        With New OpenFileDialog
            .InitialDirectory = ExternalPath
            .Filter = "zip files|*.zip"
            If .ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                ZipPath = .FileName
            End If
        End With

        ' An empty path means the file dialog was cancelled.
        If ZipPath = "" Then
            Parent.Log.WriteLine(My.Resources.Resource.LogInterupted, ILogWriter.LineStyle.Err, -1, False, False)
            Exit Sub
        Else
            Parent.Log.WriteLine(My.Resources.Resource.LogSelectBackupFile & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True, False)
            Parent.Log.WriteLine(ZipPath, ILogWriter.LineStyle.Proggress, -1, False, False)
        End If

        Parent.Log.WriteLine(My.Resources.Resource.LogUncompressingBackupFile, ILogWriter.LineStyle.Description, -1, False, False)

        Dim d As Double = DateAndTime.Timer()

        Dim BackupName As String = "Backup.bak"
        BackupPhysicalName = System.IO.Path.Combine(ExternalPath, BackupName)
        BackupCompletePhysicalName = System.IO.Path.Combine(Parent.Config.DatabasePath, BackupName)
        ' An old Backup.bak is deleted first, so the check after extraction only passes for a file
        ' that came out of this zip.
        If File.Exists(BackupPhysicalName) Then File.Delete(BackupPhysicalName)
        Dim Expand As New FastZip
        'za predpokladu, ze v zipu obsahuje jen jednu souboru
        Expand.ExtractZip(ZipPath, ExternalPath, FastZip.Overwrite.Always, Nothing, Nothing, Nothing, True)

        d = DateAndTime.Timer() - d

        If Not File.Exists(BackupPhysicalName) Then
            Parent.Log.WriteLine(My.Resources.Resource.LogBackupFileNotFound, ILogWriter.LineStyle.Err, -1, False, False)
            Exit Sub
        Else
            Parent.Log.WriteLine(My.Resources.Resource.LogUncompressingBackupFile & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True, False)
            Parent.Log.WriteLine(BackupPhysicalName & vbTab & Format(New FileInfo(BackupPhysicalName).Length / 1024 / 1024, "0.0 MB") & " (" & Format(d, "0.0 s)"), ILogWriter.LineStyle.Proggress, -1, False, False)
        End If

        logicalname = ""
        logicalnamelog = ""

        Parent.Log.WriteLine(My.Resources.Resource.LogCheckingBackupFile, ILogWriter.LineStyle.Description, -1, False, False)
        Dim TmpCom As New SqlCommand
        Dim dr As SqlDataReader

        'zjisteni logical name

        Try

            ' FILELISTONLY returns one row per file in the backup. The first row's logical name is
            ' taken as the data file and the second row's as the log.
            TmpCom.CommandText = String.Format("RESTORE FILELISTONLY FROM DISK = N'{0}'", BackupCompletePhysicalName)

            TmpCom.Connection = Parent.Config.SqlConnection

            TmpCom.Connection.Open()
            ' Connects to the target database itself; if it can't be opened this fails, and the
            ' check below then stops the restore.
            TmpCom.Connection.ChangeDatabase(DbName)

            dr = TmpCom.ExecuteReader()

            If dr.Read Then
                logicalname = dr.GetString(0)
            End If

            If dr.Read Then
                logicalnamelog = dr.GetString(0)
            End If

            dr.Close()


        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)

        Finally
            TmpCom.Connection.Close()
        End Try

        TmpCom = Nothing
        ' Both logical names are required; otherwise the extracted file is deleted and nothing is
        ' restored.
        If logicalname <> "" AndAlso logicalnamelog <> "" Then
            Parent.Log.WriteLine(My.Resources.Resource.LogCheckingBackupFile & vbTab & "OK", ILogWriter.LineStyle.Description, -2, True, False)
            Parent.Log.WriteLine(logicalname & ", " & logicalnamelog, ILogWriter.LineStyle.Proggress, -1, False, False)
        Else
            Parent.Log.WriteLine(My.Resources.Resource.LogUnexpectedBackupContent, ILogWriter.LineStyle.Err, -1, False, False)
            File.Delete(BackupPhysicalName)
            Exit Sub
        End If

        physicalname = ""
        physicalnamelog = ""


        TmpCom = New SqlCommand
        Try
            ' In sys.database_files, type 0 is the data file and type 1 the log. The restore moves
            ' the backup's files onto these paths and overwrites the current database in place.
            TmpCom.CommandText = "select physical_name from sys.database_files where type=0"
            TmpCom.Connection = Parent.Config.SqlConnection
            TmpCom.Connection.Open()
            TmpCom.Connection.ChangeDatabase(DbName)
            TmpCom.CommandTimeout = 300
            physicalname = CStr(TmpCom.ExecuteScalar())


            TmpCom.CommandText = "select physical_name from sys.database_files where type=1"
            physicalnamelog = CStr(TmpCom.ExecuteScalar())

        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        Finally
            TmpCom.Connection.Close()
        End Try

        TmpCom = Nothing

        ' Last chance to stop: the prompt lists the two files about to be overwritten, and No
        ' deletes the extracted backup.
        If MsgBox(My.Resources.Resource.FileOvewriteQuestion & vbCrLf & "     " & physicalname & vbCrLf & "     " & physicalnamelog, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
            Parent.Log.WriteLine(My.Resources.Resource.LogInterupted, ILogWriter.LineStyle.Err, -1, False, False)
            File.Delete(BackupPhysicalName)

            Exit Sub
        End If


        d = DateAndTime.Timer()

        'set single_user
        Dim NewSql1 As String = String.Format("ALTER DATABASE [{0}] SET SINGLE_USER WITH ROLLBACK IMMEDIATE", DbName)
        'restore 
        Dim NewSql2 As String = String.Format("RESTORE DATABASE [{0}] FROM DISK=N'{1}' WITH FILE=1,MOVE N'{2}' TO N'{3}',MOVE N'{4}' TO N'{5}',NOUNLOAD,REPLACE,STATS=10", _
                                         DbName, BackupCompletePhysicalName, logicalname, physicalname, logicalnamelog, physicalnamelog)
        'set multi_user
        Dim NewSql3 As String = String.Format("ALTER DATABASE [{0}] SET MULTI_USER", DbName)


        With New SqlCommand

            Try
                .Connection = Parent.Config.SqlConnection
                .Connection.Open()
                ' Runs from master, because the target database goes single-user and is then
                ' replaced.
                .Connection.ChangeDatabase("master")
                .Connection.FireInfoMessageEventOnUserErrors = True
                .CommandTimeout = 600
                ' con exposes this connection to con_InfoMessage, so restore progress reported
                ' every 10 percent (STATS=10) is logged.
                con = .Connection

                .CommandText = NewSql1
                Parent.Log.WriteLine("SET SINGLE_USER", ILogWriter.LineStyle.Description, -1, False, False)
                .ExecuteNonQuery()

                .CommandText = NewSql2
                Parent.Log.WriteLine("RESTORE DATABASE", ILogWriter.LineStyle.Description, -1, False, False)

                .ExecuteNonQuery()

                .CommandText = NewSql3
                Parent.Log.WriteLine("SET MULTI_USER", ILogWriter.LineStyle.Description, -1, False, False)
                Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)
                .ExecuteNonQuery()

                d = DateAndTime.Timer() - d
                File.Delete(BackupPhysicalName)
                Parent.Log.WriteLine(My.Resources.Resource.LogCompleted & vbTab & Format(d, "0.0 s"), ILogWriter.LineStyle.Proggress, -2, True, False)
            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
                ' A failed restore must not leave the database in single-user mode.
                If .CommandText = NewSql2 Then
                    .CommandText = NewSql3
                    .ExecuteNonQuery()
                End If
            Finally
                con = Nothing
                .Connection.Close()
            End Try
        End With

        ' After the restore, the description and compatibility dialog opens for the restored
        ' database. Cancelling it throws to the caller.
        ChangeDatabaseDesc(DbName)
    End Sub


    ''' <summary>
    ''' Shows and edits a database's description and compatibility level. It reads the Description
    ''' extended property and the level from sys.databases, and the level preselects the SQL combo
    ''' (120 → 1 through 160 → 4, anything else 0). On OK, the level is altered only when a
    ''' non-default choice differs, the property is updated, and the DatabaseFiles row with this
    ''' file name gets the same description. Cancel throws OperationCanceledException.
    ''' </summary>
    Public Sub ChangeDatabaseDesc(ByVal db As String)
        Dim desc As String = ""
        Dim scl As String = ""
        Dim newscl As String = ""

        With New SqlCommand
            Try
                .CommandText = "select value from sys.extended_properties where class=0 and name='description'"
                .Connection = Parent.Config.SqlConnection
                .Connection.Open()
                .Connection.ChangeDatabase(db)
                .Connection.FireInfoMessageEventOnUserErrors = True
                .CommandTimeout = 600
                con = .Connection
                desc = CStr(.ExecuteScalar)
                .CommandText = "SELECT compatibility_level FROM sys.databases where name=@Name"
                .Parameters.AddWithValue("@Name", db)
                scl = CStr(.ExecuteScalar)

            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)

            Finally
                con = Nothing
                .Connection.Close()
            End Try
        End With


        Dim Tmp As New frmDatabaseDescription
        Tmp.txtDescription.Text = desc
        Tmp.cbxCollation.SelectedIndex = 0
        ' The collation can't be changed here; the combo stays on its first entry and is disabled.
        Tmp.cbxCollation.Enabled = False
        Select Case scl
            Case "120"
                Tmp.cbxSQL.SelectedIndex = 1
            Case "140"
                Tmp.cbxSQL.SelectedIndex = 2
            Case "150"
                Tmp.cbxSQL.SelectedIndex = 3
            Case "160"
                Tmp.cbxSQL.SelectedIndex = 4
            Case Else
                Tmp.cbxSQL.SelectedIndex = 0
        End Select
        If Tmp.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
            desc = Tmp.txtDescription.Text
            If Tmp.cbxSQL.SelectedIndex > 0 Then
                newscl = New String() {"", "120", "140", "150", "160"}(Tmp.cbxSQL.SelectedIndex)
            End If
        Else
            Throw New OperationCanceledException
        End If
        Tmp = Nothing

        With New SqlCommand
            Try
                .Connection = Parent.Config.SqlConnection
                .Connection.Open()
                .Connection.ChangeDatabase(db)
                .Connection.FireInfoMessageEventOnUserErrors = True
                .CommandTimeout = 600
                con = .Connection
                ' The default entry never changes the level, and neither does picking the current
                ' level.
                If newscl <> "" AndAlso newscl <> scl Then
                    .CommandText = String.Format("ALTER DATABASE {0} SET COMPATIBILITY_LEVEL = {1}", db, newscl)
                    .ExecuteNonQuery()
                End If
                .CommandText = "EXEC sp_updateextendedproperty 'Description',@Desc"
                .Parameters.AddWithValue("@Desc", desc)
                .ExecuteNonQuery()


                'apply cahnges to Lormevan.DatabaseFiles
                .Connection.ChangeDatabase(Parent.Config.DatabaseName)
                .CommandText = "update DatabaseFiles set Description=@Desc where FileName=@FileName"
                .Parameters.AddWithValue("@FileName", db)
                .ExecuteNonQuery()


            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
            Finally
                con = Nothing
                .Connection.Close()
            End Try
        End With

    End Sub

    ''' <summary>
    ''' Drops the selected database after two prompts, deletes its DatabaseFiles row by file name
    ''' and takes the item out of the list. The caller then reloads the view.
    ''' </summary>
    Public Sub DeleteDB()
        Dim dbname As String = Parent.ListView.SelectedItems(0).SubItems.Item(1).Text
        Dim SavedContent As String = CStr(Parent.ListView.SelectedItems(0).Tag)
        Dim LogLine As Integer

        ' The returned log line number lets the success step append OK to this same line.
        LogLine = Parent.Log.WriteLine(My.Resources.Resource.DeletingDbTitle & " " & dbname, ILogWriter.LineStyle.Description, -1, False, False)

        'potvrzeni
        If MsgBox(String.Format(My.Resources.Resource.DeletingDbQuestion, dbname), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
            'vzdy, kdyz nepotvrdili mazani
            Parent.Log.WriteLine(My.Resources.Resource.LogInterupted, ILogWriter.LineStyle.Err, -1, False, False)

            Exit Sub
        End If

        If MsgBox(String.Format(My.Resources.Resource.DeleteDbWarning, dbname, vbCrLf & vbCrLf), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
            Parent.Log.WriteLine(My.Resources.Resource.LogInterupted, ILogWriter.LineStyle.Err, -1, False, False)
            Exit Sub
        End If


        Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, False)

        Dim TmpCommand As New SqlCommand

        Try

            ' Sub-item 1, the file name, is also the name of the database dropped here.
            TmpCommand.CommandText = "DROP DATABASE " & dbname
            TmpCommand.Connection = Parent.Config.SqlConnection
            TmpCommand.Connection.Open()
            TmpCommand.CommandTimeout = 300

            con = TmpCommand.Connection
            TmpCommand.ExecuteNonQuery()

            TmpCommand.CommandText = "DELETE DatabaseFiles WHERE FileName=@N"
            Dim NameAry() As String = SavedContent.Split("\")

            TmpCommand.Parameters.AddWithValue("@N", dbname)

            TmpCommand.ExecuteNonQuery()
            Parent.Log.WriteLine(vbTab & "OK", ILogWriter.LineStyle.Description, LogLine, False, False)

        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
        Finally
            con = Nothing
            TmpCommand.Connection.Close()
        End Try

        TmpCommand = Nothing

        Parent.ListView.Items.Remove(Parent.ListView.SelectedItems(0))
    End Sub


    ''' <summary>
    ''' Set to a connection during backup, restore, delete and description edits so that its
    ''' InfoMessage events reach the log. Each of those methods clears it again in Finally.
    ''' </summary>
    Private WithEvents con As SqlConnection

    ''' <summary>
    ''' Writes the event's message text to the log once for each error the event carries. Backup and
    ''' restore progress arrives this way.
    ''' </summary>
    Private Sub con_InfoMessage(ByVal sender As Object, ByVal e As System.Data.SqlClient.SqlInfoMessageEventArgs) Handles con.InfoMessage
        For Each er As SqlError In e.Errors
            Parent.Log.WriteLine(e.Message, ILogWriter.LineStyle.Proggress, -1, False, False)
        Next
    End Sub

End Class
