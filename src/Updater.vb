Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient

''' <summary>
''' Installs an application update from the /Build document of update.aspx: templates (then the
''' application's own unlisted ones deleted and the listed ones registered), files,
''' database scripts (then the database version) and languages, each downloaded from SourcePath.
''' </summary>
Public Class Updater
    Inherits BackgroundProcess

    Public XmlDoc As XmlDocument
    ''' <summary>
    ''' Filters the Templates rows that SyncTemplates reads and then replaces, so templates of other
    ''' application codes are left alone.
    ''' </summary>
    Public AppCode As String
    ''' <summary>
    ''' Base location passed to Tools.DownloadFile and Tools.DownloadText, together with the
    ''' subfolder "templates", "files" or "scripts" and the archive name FileUID.zip.
    ''' </summary>
    Public SourcePath As String
    ''' <summary>
    ''' Root for templates. The Folder stored in each Templates row is this path combined with the
    ''' node's FilePath, which is why SyncTemplates can rebuild full paths from the rows.
    ''' </summary>
    Public TemplatePath As String
    Public ApplicationPath As String
    ''' <summary>
    ''' Rows need DatabaseName, FileName and Exists columns. UpdateDatabases visits them in table
    ''' order.
    ''' </summary>
    Public Databases As DataTable
    ''' <summary>
    ''' Empty means no filter. Otherwise only the row whose FileName equals this, ignoring case, is
    ''' updated.
    ''' </summary>
    Public UpdateOnlyDatabase As String
    Public UpdateOnlySchema As String
    Public SqlVersion As String

    ''' <summary>
    ''' Supplies the SqlCommand and SqlConnection shared by every database step. Each step opens the
    ''' connection itself and closes it when done.
    ''' </summary>
    Private pConfig As Config
    Private pTemplates, pFiles, pDatabases, pLanguages As Boolean
    ''' <summary>
    ''' pNew and pUpdated are raised by InstallFiles for templates and files alike. pErrors is
    ''' raised only by Failure and decides whether Start logs the success line.
    ''' </summary>
    Private pNew, pUpdated, pErrors As Integer

    ''' <summary>
    ''' The four flags choose which stages Start runs. Config and log come from the owner's parent.
    ''' </summary>
    Public Sub New(ByVal Owner As Applications, ByVal UpdateTemplates As Boolean, ByVal UpdateFiles As Boolean, ByVal UpdateDatabases As Boolean, ByVal UpdateLanguages As Boolean)
        pConfig = Owner.Parent.Config
        pLog = Owner.Parent.Log
        pTemplates = UpdateTemplates
        pFiles = UpdateFiles
        pDatabases = UpdateDatabases
        pLanguages = UpdateLanguages
    End Sub

    ''' <summary>
    ''' Stages run in a fixed order: templates, template sync, files, databases, languages. A cancel
    ''' request ends only the current stage's loop, so later stages start but their loops stop at
    ''' the first check. The summary is always logged.
    ''' </summary>
    Public Overrides Sub Start(ByRef BW As System.ComponentModel.BackgroundWorker)
        MyBase.Start(BW)
        Dim Templates As Integer = 0, Files As Integer = 0, Dbs As Integer = 0, Deleted As Integer = 0
        If pTemplates Then
            Templates = InstallFiles("/Build/Templates/Template", "templates", TemplatePath, My.Resources.Resource.LogTemplatesUpdate, My.Resources.Resource.LogMissingTemplateFolder)
            ' Runs even when InstallFiles found no templates folder. It then returns 0 at once,
            ' because it tests the same folder.
            Deleted = SyncTemplates()
        End If
        If pFiles Then Files = InstallFiles("/Build/Files/File", "files", ApplicationPath, My.Resources.Resource.LogFilesUpdate, My.Resources.Resource.LogApplicationFolderMissing)
        If pDatabases Then Dbs = UpdateDatabases()
        If pLanguages Then UpdateLanguages()

        Progress("", ILogWriter.LineStyle.Description)
        Progress(My.Resources.Resource.LogSumarize, ILogWriter.LineStyle.Title)
        Progress(My.Resources.Resource.LogTemplatesCount & vbTab & Templates, ILogWriter.LineStyle.Description)
        Progress(My.Resources.Resource.LogDeletedCount & vbTab & Deleted, ILogWriter.LineStyle.Description)
        Progress(My.Resources.Resource.LogFilesCount & vbTab & Files, ILogWriter.LineStyle.Description)
        Progress(My.Resources.Resource.LogDbCount & vbTab & Dbs, ILogWriter.LineStyle.Description)
        Progress(My.Resources.Resource.LogNewCount & vbTab & pNew, ILogWriter.LineStyle.Description)
        Progress(My.Resources.Resource.LogUpdatedCount & vbTab & pUpdated, ILogWriter.LineStyle.Description)
        If pErrors = 0 Then Progress(My.Resources.Resource.LogAppUpdateSucceeded, ILogWriter.LineStyle.Title)
    End Sub

    ''' <summary>
    ''' Unzips each listed FileUID.zip from SourcePath/Folder into Root\FilePath. Returns how many
    ''' were installed; a missing Root folder installs none.
    ''' </summary>
    Private Function InstallFiles(ByVal XPath As String, ByVal Folder As String, ByVal Root As String, ByVal Title As String, ByVal MissingRoot As String) As Integer
        Dim Count As Integer = 0
        Progress(Title, ILogWriter.LineStyle.Title)
        ' A missing root counts as one error and installs nothing, so the summary shows no success
        ' line.
        If Not Directory.Exists(Root) Then
            Failure(MissingRoot & " " & Root)
            Return 0
        End If
        For Each Node As XmlNode In XmlDoc.SelectNodes(XPath)
            If CancellationPending Then Exit For
            ' Root, then FilePath, then FileName. For example "C:\App" + "Reports" + "a.dotx"
            ' gives "C:\App\Reports\a.dotx". As with Path.Combine, an absolute FilePath replaces
            ' Root.
            Dim Target As String = Path.Combine(Path.Combine(Root, Node.Attributes("FilePath").Value), Node.Attributes("FileName").Value)
            ' Tested before the download, because afterwards the file always exists. It decides
            ' the message and whether the item counts as updated or new.
            Dim Exists As Boolean = File.Exists(Target)
            Dim Msg As String = IIf(Exists, My.Resources.Resource.LogDownloadingNew, My.Resources.Resource.LogDownloadingMissing) & " " & Target
            Progress(Msg, ILogWriter.LineStyle.Proggress)
            Try
                Tools.DownloadFile(SourcePath, Folder, Node.Attributes("FileUID").Value & ".zip", Target, Nothing, False)
                Progress(Msg & vbTab & My.Resources.Resource.LogUpdated, ILogWriter.LineStyle.Proggress, -2)
                If Exists Then pUpdated += 1 Else pNew += 1
                Count += 1
            Catch ex As Exception
                ' A failed item is logged, and the loop goes on with the next node. It is counted
                ' neither in Count nor in pNew or pUpdated.
                Failure(ex.Message)
            End Try
        Next
        Return Count
    End Function

    ''' <summary>
    ''' Deletes the files of the application's own Templates rows that the update no longer lists
    ''' (other applications may share the templates folder: their files stay), then replaces those
    ''' rows with the listed templates. Returns how many files were deleted.
    ''' </summary>
    Private Function SyncTemplates() As Integer
        Dim Count As Integer = 0
        ' No error is logged here: InstallFiles has already logged the missing folder when
        ' templates are updated.
        If Not Directory.Exists(TemplatePath) Then Return 0
        Dim Listed As New List(Of String)
        For Each Node As XmlNode In XmlDoc.SelectNodes("/Build/Templates/Template")
            ' Built the same way as InstallFiles' targets and lowercased, so the match below
            ' ignores case. "C:\T\Letters\A.DOTX" matches a stored "c:\t\letters\a.dotx".
            Listed.Add(LCase(Path.Combine(Path.Combine(TemplatePath, Node.Attributes("FilePath").Value), Node.Attributes("FileName").Value)))
        Next
        With pConfig.SqlCommand
            Try
                .Connection.Open()
                .CommandText = "SELECT Folder,FileName FROM Templates WHERE ApplicationCode=@App"
                ' Added once and used by both the SELECT and the DELETE. The INSERT loop clears
                ' the parameters and adds @App again.
                .Parameters.AddWithValue("@App", AppCode)
                Dim Own As New DataTable
                ' All own rows are read into memory before the same command is reused for the
                ' DELETE and the INSERTs.
                Own.Load(.ExecuteReader())
                For Each Row As DataRow In Own.Rows
                    Dim F As String = Path.Combine(Row("Folder"), Row("FileName"))
                    ' Files still listed, and files already gone, are skipped. Neither is counted
                    ' as deleted.
                    If Listed.Contains(LCase(F)) OrElse Not File.Exists(F) Then Continue For
                    Dim Msg As String = My.Resources.Resource.LogTemplateDeleting & " " & F
                    Try
                        File.Delete(F)
                        Progress(Msg & vbTab & My.Resources.Resource.LodDeleted, ILogWriter.LineStyle.Proggress)
                        Count += 1
                    Catch ex As Exception
                        ' A file that cannot be deleted is logged and the loop goes on. Its row is
                        ' still removed by the DELETE below.
                        Failure(Msg & vbTab & My.Resources.Resource.LogUnableDeleted & " " & ex.Message)
                    End Try
                Next
                ' Every own row is removed and the manifest's templates are inserted again. An
                ' error in between is logged, leaving only the rows inserted so far.
                .CommandText = "DELETE Templates WHERE ApplicationCode=@App"
                .ExecuteNonQuery()
                ' Language is always 'CZ'. TemplateCode is the file name without its extension, so
                ' "Invoice.dotx" gives "Invoice". Version is the manifest's /Build/@Version.
                .CommandText = "INSERT INTO Templates(ApplicationCode,Folder,TemplateCode,Language,Version,FileName,FileNameUID) VALUES (@App,@Folder,@Code,'CZ',@Version,@FileName,@UID)"
                For Each Node As XmlNode In XmlDoc.SelectNodes("/Build/Templates/Template")
                    Dim FileName As String = Node.Attributes("FileName").Value
                    Progress(My.Resources.Resource.LogTemplateReristration & " " & FileName, ILogWriter.LineStyle.Proggress)
                    .Parameters.Clear()
                    .Parameters.AddWithValue("@App", AppCode)
                    .Parameters.AddWithValue("@Folder", Path.Combine(TemplatePath, Node.Attributes("FilePath").Value))
                    .Parameters.AddWithValue("@Code", Path.GetFileNameWithoutExtension(FileName))
                    .Parameters.AddWithValue("@Version", XmlDoc.DocumentElement.GetAttribute("Version"))
                    .Parameters.AddWithValue("@FileName", FileName)
                    .Parameters.AddWithValue("@UID", Node.Attributes("FileUID").Value)
                    .ExecuteNonQuery()
                Next
            Catch ex As Exception
                Failure(ex.Message)
            Finally
                ' Runs on success and failure alike, so the shared connection is closed for the
                ' later stages.
                .Connection.Close()
            End Try
        End With
        Return Count
    End Function

    ''' <summary>
    ''' Runs the scripts, in the manifest's order, in each existing database file whose
    ''' DatabaseName ("Db" or "Db.Schema") they name, limited to UpdateOnlyDatabase (a file name)
    ''' and UpdateOnlySchema when set; then sets that database's (or schema's) version to
    ''' /Build/@Version, also in its DatabaseFiles row, which the list shows. A failed script stops
    ''' that database file. Returns the files updated.
    ''' </summary>
    Private Function UpdateDatabases() As Integer
        Dim Count As Integer = 0
        Dim Version As String = XmlDoc.DocumentElement.GetAttribute("Version")
        For Each Row As DataRow In Databases.Rows
            Dim DbName As String = Row("DatabaseName")
            Dim FileName As String = Row("FileName")
            ' The text after the first dot. "Sales.Crm" gives "Crm", "Sales" gives "" and "Db.A.B"
            ' gives "A.B".
            Dim Schema As String = IIf(DbName.Contains("."), DbName.Substring(DbName.IndexOf(".") + 1), "")
            ' Both filters compare against FileName and the schema, not DatabaseName.
            If UpdateOnlyDatabase <> "" AndAlso LCase(FileName) <> LCase(UpdateOnlyDatabase) Then Continue For
            If UpdateOnlySchema <> "" AndAlso LCase(Schema) <> LCase(UpdateOnlySchema) Then Continue For
            Dim Mine As New List(Of XmlNode)
            For Each Node As XmlNode In XmlDoc.SelectNodes("/Build/Scripts/Script")
                ' Scripts are matched to the row's DatabaseName ignoring case, and they keep the
                ' manifest's order.
                If LCase(Node.Attributes("DatabaseName").Value) = LCase(DbName) Then Mine.Add(Node)
            Next
            ' A row without scripts is skipped with no log line and is not counted. The cancel
            ' check comes only after that test.
            If Mine.Count = 0 Then Continue For
            If CancellationPending Then Exit For

            Progress("", ILogWriter.LineStyle.Description)
            Progress(My.Resources.Resource.LogDbUpdate & " " & FileName & IIf(Schema = "", "", " (" & Schema & ")"), ILogWriter.LineStyle.Title)
            ' A row whose Exists is false is logged as skipped, without an error, and is not
            ' counted.
            If Not CBool(Row("Exists")) Then
                Progress(FileName & vbTab & My.Resources.Resource.LogSkipped, ILogWriter.LineStyle.Description)
                Continue For
            End If
            Dim Failed As Boolean = False
            For Each Node As XmlNode In Mine
                Dim Msg As String = My.Resources.Resource.LogOpenening & " " & Node.Attributes("ScriptName").Value
                Progress(Msg, ILogWriter.LineStyle.Proggress)
                Try
                    Dim Script As String = Tools.DownloadText(SourcePath, "scripts", Node.Attributes("FileUID").Value & ".zip", 1250)
                    ' FileName is passed as the database argument, as it is to GetDbVersion, which
                    ' changes to that database.
                    Tools.ExecuteBatch(pConfig.SqlConnection, Script, FileName)
                    Progress(Msg & vbTab & My.Resources.Resource.LogCompleted, ILogWriter.LineStyle.Proggress, -2)
                Catch ex As Exception
                    Failure(ex.Message)
                    Failed = True
                    ' The first failing script stops the remaining scripts for this row and skips
                    ' its version update. Other rows go on.
                    Exit For
                End Try
            Next
            If Failed Then Continue For
            Try
                ' A missing property gives Nothing, so the property is added. Otherwise it is
                ' updated. For example, with no 'Version_Crm' yet, sp_addextendedproperty is
                ' called.
                SetDbVersion(pConfig, FileName, Schema, Version, GetDbVersion(pConfig, FileName, Schema) IsNot Nothing)
                With pConfig.SqlCommand
                    ' Keeps the DatabaseFiles row in step with the version just written into the
                    ' database itself.
                    .CommandText = "UPDATE DatabaseFiles SET Version=@Version WHERE DatabaseName=@DatabaseName AND FileName=@FileName"
                    .Parameters.AddWithValue("@Version", Version)
                    .Parameters.AddWithValue("@DatabaseName", DbName)
                    .Parameters.AddWithValue("@FileName", FileName)
                    .Connection.Open()
                    .ExecuteNonQuery()
                    .Connection.Close()
                End With
                Progress(FileName & vbTab & Version, ILogWriter.LineStyle.Description)
                Count += 1
            Catch ex As Exception
                Failure(ex.Message)
            End Try
        Next
        Return Count
    End Function

    ''' <summary>
    ''' A language file is a script of the application's texts, run in the program's database; the
    ''' language is then added to Languages (not enabled) when the application lacks it.
    ''' </summary>
    Private Sub UpdateLanguages()
        Progress("", ILogWriter.LineStyle.Description)
        Progress(My.Resources.Resource.LogLanguageUpdate, ILogWriter.LineStyle.Title)
        For Each Node As XmlNode In XmlDoc.SelectNodes("/Build/Languages/Language")
            If CancellationPending Then Exit For
            Dim App As String = Node.Attributes("AppCode").Value
            Dim Lng As String = Node.Attributes("LngCode").Value
            Try
                ' The script runs in pConfig.DatabaseName, the program's own database, and not in
                ' an application database.
                Tools.ExecuteBatch(pConfig.SqlConnection, Tools.DownloadText(SourcePath, "files", Node.Attributes("FileUID").Value & ".zip", 1250), pConfig.DatabaseName)
                With pConfig.SqlCommand
                    .Parameters.AddWithValue("@AppCode", App)
                    .Parameters.AddWithValue("@LngCode", Lng)
                    .CommandText = "SELECT COUNT(*) FROM Languages WHERE AppCode=@AppCode AND LngCode=@LngCode"
                    .Connection.Open()
                    ' A new row is inserted with Enabled 0 and IsDefault 0. An existing row is
                    ' left as it is and only logged.
                    If CInt(.ExecuteScalar()) = 0 Then
                        .CommandText = "INSERT INTO Languages (AppCode,LngCode,Enabled,IsDefault) VALUES (@AppCode,@LngCode,0,0)"
                        .ExecuteNonQuery()
                        Progress(My.Resources.Resource.LogAddLngToApp & " " & App & " " & Lng, ILogWriter.LineStyle.Description)
                    Else
                        Progress(My.Resources.Resource.LogLngOfAppUpdated & " " & App & " " & Lng, ILogWriter.LineStyle.Description)
                    End If
                    .Connection.Close()
                End With
            Catch ex As Exception
                ' An error skips the registration for this language only. The next language is
                ' still processed.
                Failure(ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' The version is the database's extended property 'Version' (class 0), or for a schema the
    ''' property 'Version_' + Schema. Nothing when the property is missing; 0.0.0 when it is empty.
    ''' </summary>
    Public Shared Function GetDbVersion(ByVal Config As Config, ByVal Db As String, ByVal Schema As String) As Version
        With Config.SqlCommand
            Try
                ' Class 0 selects properties of the database itself, which is where SetDbVersion
                ' writes them.
                .CommandText = "SELECT value FROM sys.extended_properties WHERE class=0 AND name=@name"
                .Parameters.AddWithValue("@name", VersionName(Schema))
                .Connection.Open()
                ' The database is changed after Open, so the query reads that database's catalog.
                .Connection.ChangeDatabase(Db)
                Dim Value As Object = .ExecuteScalar()
                ' ExecuteScalar gives Nothing when no row matches and DBNull when the value is
                ' NULL. Both mean "missing".
                If Value Is Nothing OrElse IsDBNull(Value) Then Return Nothing
                ' "1.2.3" gives 1.2.3, and an empty value gives 0.0.0. A text that is not a
                ' version throws from the Version constructor, and Finally still closes the
                ' connection.
                Return New Version(IIf(CStr(Value) = "", "0.0.0", CStr(Value)))
            Finally
                .Connection.Close()
            End Try
        End With
    End Function

    Public Shared Sub SetDbVersion(ByVal Config As Config, ByVal Db As String, ByVal Schema As String, ByVal Version As String, Optional ByVal Exists As Boolean = False)
        With Config.SqlCommand
            Try
                .CommandType = CommandType.StoredProcedure
                .CommandText = IIf(Exists, "sp_updateextendedproperty", "sp_addextendedproperty")
                .Parameters.AddWithValue("@name", VersionName(Schema))
                .Parameters.AddWithValue("@value", Version)
                .Connection.Open()
                .Connection.ChangeDatabase(Db)
                .ExecuteNonQuery()
            Finally
                .Connection.Close()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Every error of the update passes through here, so pErrors counts them all for Start's
    ''' summary.
    ''' </summary>
    Private Sub Failure(ByVal Text As String)
        Progress(Text, ILogWriter.LineStyle.Err)
        pErrors += 1
    End Sub

    ''' <summary>
    ''' Nothing or "" gives "Version", and "Crm" gives "Version_Crm".
    ''' </summary>
    Private Shared Function VersionName(ByVal Schema As String) As String
        Return IIf(String.IsNullOrEmpty(Schema), "Version", "Version_" & Schema)
    End Function

End Class
