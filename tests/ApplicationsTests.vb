Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' One site (id 93) for the Applications and Updater tests with the rows the licence would bring:
''' application APX (module MOD, role ROL, databases APXDB and APXUPD, languages) with a licence
''' for one computer of MOD, application APZ (databases APZDB, APZBIG), two computers and a user; and on
''' the web server the updates of APX 1.0 and APZ 1.0 and the site's custom script; application APN
''' has no update.
''' </summary>
Public Class AppsSite
    Implements IDisposable
    ''' <summary>
    ''' xUnit builds one AppsSite for the whole "apps" collection, so every test shares this site
    ''' and sees the files and rows that earlier tests left behind.
    ''' </summary>
    Public ReadOnly Site As TestSite

    Public Sub New()
        Site = New TestSite("apps")
        Site.Item("Paths", "DatabaseExternal") = Site.Item("Paths", "Database")
        ' Applications.Update lowercases these two paths: on this file system they must be lowercase
        Site.Item("Paths", "Templates") = Folder(Site.Name & "/templates")
        Site.Item("Paths", "Application") = Folder(Site.Name & "/application")
        ' Every row inserted below and every query in the tests uses SiteID 93, the id given here.
        Site.WithSite(93, "Apps")
        ' The licence row allows one computer for APX/MOD while two computers exist, which the
        ' computer-checking test relies on; KRN's EN row starts disabled so the language test can
        ' see it enabled; APN gets no files on the server.
        Sql(Site.Name, "INSERT INTO Applications(ApplicationCode,ApplicationName,Description,ApplicationVersion,Build) VALUES ('APX','Test','Test application','1.0',1),('APZ','Other','','1.0',1),('APN','No update','','1.0',1);" &
            "INSERT INTO Modules(ApplicationCode,ModuleCode,ModuleName,Description) VALUES ('APX','MOD','Module','First module');" &
            "INSERT INTO Roles(ApplicationCode,ModuleCode,RoleCode,RoleName) VALUES ('APX','MOD','ROL','Role');" &
            "INSERT INTO Databases(ApplicationCode,DatabaseName) VALUES ('APX','APXDB'),('APX','APXUPD'),('APZ','APZDB'),('APZ','APZBIG');" &
            "INSERT INTO Languages(AppCode,LngCode,Enabled,IsDefault) VALUES ('APX','CZ',1,1),('KRN','EN',0,0),('APX','EN',0,0);" &
            "INSERT INTO Licences(LicenceID,SiteID,ExpirationDate) VALUES (1,93,'2099-01-01');" &
            "INSERT INTO LicenceDetails(RowID,LicenceID,ApplicationCode,ModuleCode,ComputersCount) VALUES (1,1,'APX','MOD',1);" &
            "INSERT INTO Computers(SiteID,ComputerName,SignedHash,Description) VALUES (93,'PC1','-','First'),(93,'PC2','-','Second');" &
            "INSERT INTO Users(SiteID,LoginName,DisplayName,Password) VALUES (93,'user1','User One','-')")
        ' Update files lie under update/<application>/<ApplicationVersion>/<Build>/, here APX 1.0
        ' build 1, split into Templates, Files, Scripts/<database> and Languages folders; a
        ' database updated from them later reports version 1.0.1.
        Put("update/APX/1.0/1/Templates/sub/t1.txt", "template")
        Put("update/APX/1.0/1/Files/app.txt", "file")
        Put("update/APX/1.0/1/Scripts/APXUPD/01_table.sql", "CREATE TABLE Seq(Id int IDENTITY(1,1), Name varchar(10))")
        ' GO splits this script into two batches; the update test expects both rows, "second" then
        ' "third", in Seq.
        Put("update/APX/1.0/1/Scripts/APXUPD/02_row.sql", "INSERT INTO Seq(Name) VALUES ('second')" & vbCrLf & "GO" & vbCrLf & "INSERT INTO Seq(Name) VALUES ('third')")
        Put("update/APX/1.0/1/Languages/DE.sql", "INSERT INTO Resources(AppCode,ResCode,LngCode,ResValue) VALUES ('Applications','APX','DE','Test DE')")
        ' APZ has only a script for APZDB, which the UpdateDb test runs against one selected file.
        Put("update/APZ/1.0/1/Scripts/APZDB/01_table.sql", "CREATE TABLE Seq(Id int)")
        Directory.CreateDirectory(Path.Combine(WebData, "files", "Custom"))
        ' The archive name carries the site id 93 in four digits; its script writes "93" into
        ' Resources, which the update test reads back.
        Using z As New ZipOutputStream(File.Create(Path.Combine(WebData, "files", "Custom", "Site_0093.zip")))
            z.PutNextEntry(New ZipEntry("custom.sql"))
            Dim b() As Byte = Text.Encoding.ASCII.GetBytes("INSERT INTO Resources(AppCode,ResCode,LngCode,ResValue) VALUES ('Custom','Site','CZ','93')")
            z.Write(b, 0, b.Length)
        End Using
        ' The reload after the inserts above lets the tree and list show these rows.
        Site.Node("apps")
        Site.Click("apps", "reload")
    End Sub

    ''' <summary>Writes a file below the web server's data folder.</summary>
    Public Shared Sub Put(ByVal name As String, ByVal content As String)
        Dim f As String = Path.Combine(WebData, name)
        ' File.WriteAllText does not create missing folders, so the parent path is created first.
        Directory.CreateDirectory(Path.GetDirectoryName(f))
        File.WriteAllText(f, content)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs once, after the last test of the collection.
        Site.Close()
    End Sub
End Class

''' <summary>
''' Tests in one xUnit collection share its fixture and never run in parallel, which the shared site
''' and the UI state need.
''' </summary>
<CollectionDefinition("apps")>
Public Class AppsCollection
    Implements ICollectionFixture(Of AppsSite)
End Class

<Collection("apps")>
Public Class ApplicationsTests
    Private ReadOnly S As TestSite

    Public Sub New(ByVal fixture As AppsSite)
        S = fixture.Site
    End Sub

#Region " helpers "
    ''' <summary>Selects the node reached from the apps node through the given names or tags.</summary>
    Private Function Sel(ByVal ParamArray keys() As String) As TreeNode
        ' With no keys the apps node itself is selected; each key matches a child's Name or its
        ' Tag, e.g. "Database\APXDB", and First throws if none matches.
        Dim n As TreeNode = S.Node("apps")
        For Each k As String In keys
            n = n.Nodes.Cast(Of TreeNode).First(Function(x) x.Name = k OrElse CStr(x.Tag) = k)
        Next
        ' Selecting the node fills the list view; the pump lets the form process that before the
        ' caller reads Items.
        S.Form.TreeView.SelectedNode = n
        TestSite.Pump(50)
        Return n
    End Function

    Private ReadOnly Property Items As List(Of String)
        Get
            ' Each row becomes its subitem texts joined by "|"; column 0 shows no text, so rows
            ' read like "|APX|Test|1.0|Test application".
            Return S.Form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(x) x.Text))).ToList()
        End Get
    End Property

    ''' <summary>The list item whose column col shows text, selected.</summary>
    Private Function Item(ByVal text As String, Optional ByVal col As Integer = 1) As ListViewItem
        ' Column 1 is the default because column 0 is blank in these lists; First throws if no row
        ' shows the text.
        Dim i As ListViewItem = S.Form.ListView.Items.Cast(Of ListViewItem).First(Function(x) x.SubItems(col).Text = text)
        i.Selected = True
        TestSite.Pump(50)
        Return i
    End Function

    ''' <summary>Checks or unchecks an item as a click does; the database files reload after it.</summary>
    Private Sub Check(ByVal i As ListViewItem, ByVal value As Boolean)
        i.Checked = value
        ' A longer pump than selection, since the check is followed by the reload of the database
        ' files.
        TestSite.Pump(100)
    End Sub

    ''' <summary>Adds a file of a database with "adddb" and returns its name.</summary>
    Private Function AddFile(ByVal app As String, ByVal db As String, ByVal description As String, Optional ByVal sqlIndex As Integer = 0) As String
        ' sqlIndex picks the compatibility entry of the dialog: index 2 gives level 140, shown as
        ' "2017", and index 4 gives 160.
        Sel(app, "Database\" & db)
        Using d As New Dialogs
            d.Expect(Of frmDatabaseDescription)(Sub(f)
                                                     f.txtDescription.Text = description
                                                     f.cbxSQL.SelectedIndex = sqlIndex
                                                     f.DialogResult = DialogResult.OK
                                                 End Sub)
            S.Click("apps", "adddb")
        End Using
        ' The new file is found by its description, so every caller passes a description no other
        ' test uses.
        Return CStr(Sql(S.Name, "SELECT FileName FROM DatabaseFiles WHERE Description=@p0", description).Rows(0)(0))
    End Function

    Private Function Prop(ByVal db As String, ByVal name As String) As Object
        ' class=0 limits the query to database-level extended properties; a missing property gives
        ' Nothing.
        Dim t As DataTable = Sql(db, "SELECT value FROM sys.extended_properties WHERE class=0 AND name=@p0", name)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    Private Function Exists(ByVal db As String) As Boolean
        Return Sql("master", "SELECT count(*) FROM sys.databases WHERE name=@p0", db).Rows(0)(0) = 1
    End Function

    ''' <summary>Holds or lets go the Ctrl key (an X key event to the main window).</summary>
    Private Sub Ctrl(ByVal down As Boolean)
        ' xdotool sends a real X key event to the form's window, and the pump waits up to 2 s
        ' until WinForms reports the same modifier state.
        Process.Start(New ProcessStartInfo("xdotool", IIf(down, "keydown", "keyup") & " --window " & S.Form.Handle.ToInt64() & " Control_L") With {.UseShellExecute = False, .RedirectStandardError = True}).WaitForExit()
        TestSite.Pump(2000, Function() (Control.ModifierKeys = Keys.Control) = down)
    End Sub

    ''' <summary>Pumps until the background job has ended and every expected dialog was answered.</summary>
    Private Sub WaitUpdate(ByVal d As Dialogs)
        ' All three must hold: no dialog left unanswered, the background worker idle, and the
        ' summary line in the log; otherwise the wait gives up after 60 s.
        TestSite.Pump(60000, Function() d.Pending = 0 AndAlso Not S.Form.BackgroundWorker.IsBusy AndAlso S.LogText.Contains(BridaTia.My.Resources.Resource.LogSumarize))
    End Sub
#End Region

    <Fact>
    Public Sub TreeListsApplicationsModulesRolesDatabasesLanguagesAndReloadReadsNewRows()
        ' The root node lists the applications.
        Dim app As TreeNode = Sel()
        Assert.Contains("|APX|Test|1.0|Test application", Items)
        app = Sel("APX")
        ' Children come in this order: the module, the database nodes by tag, then the language
        ' node by name.
        Assert.Equal({"MOD", "Database\APXDB", "Database\APXUPD", "LNG"}, app.Nodes.Cast(Of TreeNode).Select(Function(n) If(n.Name = "LNG", n.Name, CStr(n.Tag))).ToArray())
        Assert.Equal("ROL", app.Nodes(0).Nodes(0).Tag)
        ' A row added after the fixture loaded shows only after reload.
        Sql(S.Name, "INSERT INTO Applications(ApplicationCode,ApplicationName,ApplicationVersion) VALUES ('APR','Reloaded','2.0')")
        Sel()
        S.Click("apps", "reload")
        Assert.Contains("|APR|Reloaded|2.0|", Items)
        Assert.Contains("APR", S.Node("apps").Nodes.Cast(Of TreeNode).Select(Function(n) n.Name))
    End Sub

    <Fact>
    Public Sub ApplicationNodeListsItsModules()
        Sel("APX")
        Assert.Equal({"|MOD|Module|First module"}, Items)
    End Sub

    <Fact>
    Public Sub CheckingAComputerInstallsTheModuleWithinTheLicenceCount()
        Sel("APX", "MOD")
        Assert.Equal({"|PC1|First", "|PC2|Second"}, Items)
        ' Reads the installations each time it is called, so every assertion sees the database as
        ' it is then.
        Dim installed = Function() Sql(S.Name, "SELECT ComputerName FROM Instalations WHERE SiteID=93 AND ApplicationCode='APX' AND ModuleCode='MOD'").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
        S.Form.ListView.Items(0).Checked = True
        Assert.Equal({"PC1"}, installed())
        Using d As New Dialogs
            ' PC2 would exceed the licence's count of 1, so a message appears and no row is added.
            d.ExpectMessage(DialogResult.OK)
            S.Form.ListView.Items(1).Checked = True
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Equal({"PC1"}, installed())
        ' Unchecking removes the installation row again.
        S.Form.ListView.Items(0).Checked = False
        Assert.Empty(installed())
    End Sub

    <Fact>
    Public Sub CheckingAUserAddsTheRole()
        Sel("APX", "MOD", "ROL")
        Assert.Equal({"|user1|User One"}, Items)
        Dim count = Function() Sql(S.Name, "SELECT count(*) FROM Authorizations WHERE SiteID=93 AND LoginName='user1' AND RoleCode='ROL'").Rows(0)(0)
        S.Form.ListView.Items(0).Checked = True
        Assert.Equal(1, count())
        ' Selecting again rebuilds the list from the database, proving the check was stored.
        Sel("APX", "MOD", "ROL")
        Assert.True(S.Form.ListView.Items(0).Checked)
        S.Form.ListView.Items(0).Checked = False
        Assert.Equal(0, count())
    End Sub

    <Fact>
    Public Sub CheckingALanguageEnablesItForTheApplicationAndTheKernel()
        Sel("APX", "LNG")
        Assert.Contains("|CZ|1", Items)
        ' Enabling EN for APX also enables KRN's EN row, so both codes appear; unchecking disables
        ' both.
        Dim enabled = Function() Sql(S.Name, "SELECT AppCode FROM Languages WHERE LngCode='EN' AND Enabled=1 ORDER BY AppCode").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
        Item("EN").Checked = True
        Assert.Equal({"APX", "KRN"}, enabled())
        Sel("APX", "LNG")
        Assert.True(Item("EN").Checked)
        Item("EN").Checked = False
        Assert.Empty(enabled())
    End Sub

    <Fact>
    Public Sub AddDbCreatesTheFileWithItsRowAndProperties()
        ' The name may be APXDB or APXDB with a digit suffix, since earlier tests of the shared
        ' site may already hold files of APXDB.
        Dim f As String = AddFile("APX", "APXDB", "added", 2)
        Assert.Matches("^APXDB(_\d)?$", f)
        Assert.True(Exists(f))
        Assert.Equal("140", CStr(Sql("master", "SELECT compatibility_level FROM sys.databases WHERE name=@p0", f).Rows(0)(0)))
        ' The new database gets these extended properties: the site id, version 0.0.0, the
        ' description and both replication flags.
        Assert.Equal({"93", "0.0.0", "added", "1", "1"}, {"SiteID", "Version", "Description", "IsReplicationTarget", "IsReplicationSource"}.Select(Function(p) CStr(Prop(f, p))).ToArray())
        Dim i As ListViewItem = Item(f)
        Assert.True(i.Checked)
        Assert.Equal("added", i.SubItems(2).Text)
        Assert.Equal("2017", i.SubItems(4).Text)
    End Sub

    <Fact>
    Public Sub AddDbPast24FilesNamesTheFileWithThreeDigitsAndAnAlias()
        ' With a suffix 24 already taken, the next file gets suffix 25, written with three digits
        ' as APZBIG_025, which is also stored as its alias.
        Sql(S.Name, "INSERT INTO DatabaseFiles(SiteID,DatabaseName,Suffix) VALUES (93,'APZBIG','24')")
        Assert.Equal("APZBIG_025", AddFile("APZ", "APZBIG", "big"))
        Assert.Equal("APZBIG_025", Sql(S.Name, "SELECT Alias FROM DatabaseFiles WHERE Suffix='25'").Rows(0)(0))
        Assert.True(Exists("APZBIG_025"))
    End Sub

    <Fact>
    Public Sub CheckingAFileWhoseFilesAreGoneDropsItsRow()
        Dim f As String = AddFile("APX", "APXDB", "gone")
        ' Unchecking detaches the file, so its .mdf can be deleted.
        Check(Item(f), False)
        File.Delete(Path.Combine(S.Item("Paths", "Database"), f & ".mdf"))
        Using d As New Dialogs
            ' Re-checking cannot attach the missing file: a message appears, then the row is
            ' dropped.
            d.ExpectMessage(DialogResult.OK)
            Check(Item(f), True)
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Equal(0, Sql(S.Name, "SELECT count(*) FROM DatabaseFiles WHERE FileName=@p0", f).Rows(0)(0))
        Assert.False(Exists(f))
    End Sub

    <Fact>
    Public Sub UncheckingAFileDetachesItAndCheckingAttachesIt()
        Dim f As String = AddFile("APX", "APXDB", "detach")
        Check(Item(f), False)
        Assert.False(Exists(f))
        Assert.False(Item(f).Checked)
        Check(Item(f), True)
        Assert.True(Exists(f))
        ' The extended property survives the detach and attach.
        Assert.Equal("detach", Prop(f, "Description"))
    End Sub

    <Fact>
    Public Sub RenameDbChangesDescriptionAndCompatibilityLevel()
        Dim f As String = AddFile("APX", "APXDB", "before")
        Item(f)
        Using d As New Dialogs
            d.Expect(Of frmDatabaseDescription)(Sub(x)
                                                     Assert.Equal("before", x.txtDescription.Text)
                                                     x.txtDescription.Text = "after"
                                                     ' Index 4 gives compatibility level 160.
                                                     x.cbxSQL.SelectedIndex = 4
                                                     x.DialogResult = DialogResult.OK
                                                 End Sub)
            S.Click("apps", "renamedb")
        End Using
        Assert.Equal("after", Prop(f, "Description"))
        Assert.Equal("160", CStr(Sql("master", "SELECT compatibility_level FROM sys.databases WHERE name=@p0", f).Rows(0)(0)))
        Assert.Equal("after", Item(f).SubItems(2).Text)
    End Sub

    <Fact>
    Public Sub ShrinkDbShrinksAndReindexes()
        Dim f As String = AddFile("APX", "APXDB", "shrink")
        ' shrinkdb runs spReindex after shrinking; Done turning 1 shows that the procedure ran.
        Sql(f, "CREATE PROCEDURE spReindex AS UPDATE Marks SET Done=1" & vbCrLf)
        Sql(f, "CREATE TABLE Marks(Done int)")
        Sql(f, "INSERT INTO Marks VALUES (0)")
        Item(f)
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.Yes)
            S.Click("apps", "shrinkdb")
        End Using
        ' The log line names the file by its description.
        Assert.Contains("shrink" & vbTab & "OK", S.LogText)
        Assert.Equal(1, Sql(f, "SELECT Done FROM Marks").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub SaveDbZipsABackupAndRestoreDbBringsItBack()
        Dim f As String = AddFile("APX", "APXDB", "backup")
        Sql(f, "CREATE TABLE Data(N int)")
        Sql(f, "INSERT INTO Data VALUES (1)")
        ' ExpectFile answers the file dialog with this path, both for the save and for the
        ' restore.
        Dim zip As String = Path.Combine(Folder(S.Name), f & ".zip")
        Item(f)
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.Yes)
            d.ExpectFile(zip)
            S.Click("apps", "savedb")
        End Using
        Using z As New ZipFile(zip)
            Assert.NotNull(z.GetEntry("Backup.bak"))
        End Using
        Sql(f, "DELETE FROM Data")
        Item(f)
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.Yes)
            ' Restore asks for confirmation, shows the description dialog, then the file dialog;
            ' deleted data comes back from the backup.
            d.Expect(Of frmDatabaseDescription)(Sub(x) x.DialogResult = DialogResult.OK)
            d.ExpectFile(zip)
            S.Click("apps", "restoredb")
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Equal(1, Sql(f, "SELECT count(*) FROM Data").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DeleteDbAsksTwiceThenDropsTheFile()
        Dim f As String = AddFile("APX", "APXDB", "delete")
        Item(f)
        Using d As New Dialogs
            ' With Yes to both questions the file stays; Yes then No drops the database, its row
            ' and its list item.
            d.ExpectMessage(DialogResult.Yes).ExpectMessage(DialogResult.Yes)
            S.Click("apps", "deletedb")
        End Using
        Assert.True(Exists(f))
        Item(f)
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.Yes).ExpectMessage(DialogResult.No)
            S.Click("apps", "deletedb")
        End Using
        Assert.False(Exists(f))
        Assert.Equal(0, Sql(S.Name, "SELECT count(*) FROM DatabaseFiles WHERE FileName=@p0", f).Rows(0)(0))
        Assert.DoesNotContain(f, S.Form.ListView.Items.Cast(Of ListViewItem).Select(Function(x) x.SubItems(1).Text))
    End Sub

    <Fact>
    Public Sub ForceInsertTogglesTheProperty()
        Dim f As String = AddFile("APX", "APXDB", "force")
        Item(f)
        ' Each click flips ForceInsertMode between "1" and "0", and the item's icon between
        ' "user_edit" and none.
        S.Click("apps", "forceinsert")
        Assert.Equal("1", Prop(f, "ForceInsertMode"))
        Assert.Equal("user_edit", Item(f).ImageKey)
        S.Click("apps", "forceinsert")
        Assert.Equal("0", Prop(f, "ForceInsertMode"))
        Assert.Equal("", Item(f).ImageKey)
    End Sub

    <Fact>
    Public Sub FileListShowsDataAndLogSizes()
        Dim f As String = AddFile("APX", "APXDB", "sizes")
        ' type=1 selects the log file; 3 × 1024 × 1024 zero bytes make it show as " 3 MB", while
        ' the new data file shows " 0 MB".
        File.WriteAllBytes(CStr(Sql(f, "SELECT physical_name FROM sys.database_files WHERE type=1").Rows(0)(0)), New Byte(3 * 1024 * 1024 - 1) {})
        S.Click("apps", "reload")
        Assert.Equal({" 0 MB", " 3 MB"}, {Item(f).SubItems(6).Text, Item(f).SubItems(7).Text})
    End Sub

    <Fact>
    Public Sub UpdateInstallsTemplatesFilesScriptsLanguagesThenTheCustomScript()
        Dim f As String = AddFile("APX", "APXUPD", "update")
        ' APX's own template that the update no longer lists, and APZ's in the same folder
        Dim old As String = Path.Combine(S.Item("Paths", "Templates"), "sub", "old.txt")
        Dim other As String = Path.Combine(S.Item("Paths", "Templates"), "sub", "z.txt")
        Directory.CreateDirectory(Path.GetDirectoryName(old))
        File.WriteAllText(old, "no longer listed")
        File.WriteAllText(other, "APZ")
        ' old.txt is listed for APX but absent from the update, so the update deletes it; z.txt
        ' belongs to APZ in the same folder and must stay.
        Sql(S.Name, "INSERT INTO Templates(ApplicationCode,Folder,TemplateCode,Language,Version,FileName,FileNameUID) VALUES ('APX',@p0,'old','CZ','0.9','old.txt','u1'),('APZ',@p0,'z','CZ','1.0','z.txt','u2')", Path.GetDirectoryName(old))
        Sel("APX")
        Using d As New Dialogs
            ' The update asks two questions, both answered Yes, then runs in the background until
            ' WaitUpdate sees its summary.
            d.ExpectMessage(DialogResult.Yes).ExpectMessage(DialogResult.Yes)
            S.Click("apps", "update")
            WaitUpdate(d)
        End Using
        Assert.True(File.Exists(Path.Combine(S.Item("Paths", "Templates"), "sub", "t1.txt")), S.LogText)
        Assert.False(File.Exists(old))
        Assert.Contains(BridaTia.My.Resources.Resource.LogDeletedCount & vbTab & "1", S.LogText)
        Assert.Equal({"APX t1.txt", "APZ z.txt"}, Sql(S.Name, "SELECT ApplicationCode,FileName FROM Templates ORDER BY ApplicationCode").Rows.Cast(Of DataRow).Select(Function(r) r(0) & " " & r(1)))
        Assert.True(File.Exists(other))
        Assert.Equal("file", File.ReadAllText(Path.Combine(S.Item("Paths", "Application"), "app.txt")))
        Assert.Equal({"second", "third"}, Sql(f, "SELECT Name FROM Seq ORDER BY Id").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
        ' Version is ApplicationVersion 1.0 and Build 1 joined: 1.0.1, also shown in column 3.
        Assert.Equal("1.0.1", Prop(f, "Version"))
        Sel("APX", "Database\APXUPD")
        Assert.Equal("1.0.1", Item(f).SubItems(3).Text)
        ' The DE language from the update is added but left disabled.
        Assert.Equal(1, Sql(S.Name, "SELECT count(*) FROM Languages WHERE AppCode='APX' AND LngCode='DE' AND Enabled=0").Rows(0)(0))
        Assert.Equal("Test DE", Sql(S.Name, "SELECT ResValue FROM Resources WHERE LngCode='DE'").Rows(0)(0))
        Assert.Equal("93", Sql(S.Name, "SELECT ResValue FROM Resources WHERE AppCode='Custom'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub UpdateWithCtrlInstallsOnlyThePartsChosen()
        Dim template As String = Path.Combine(S.Item("Paths", "Templates"), "sub", "t1.txt")
        Dim appFile As String = Path.Combine(S.Item("Paths", "Application"), "app.txt")
        ' File.Delete ignores missing files, so this holds whether or not the full update test ran
        ' first.
        File.Delete(template)
        File.Delete(appFile)
        Sel("APX")
        Using d As New Dialogs
            ' With Ctrl held the update shows frmUpdateApp; Ctrl is let go before answering, and
            ' again in Finally so a failure never leaves it held for later tests.
            d.Expect(Of frmUpdateApp)(Sub(x)
                                          Ctrl(False)
                                          x.chbTemplates.Checked = False
                                          x.chbDatabases.Checked = False
                                          x.chbLanguages.Checked = False
                                          x.DialogResult = DialogResult.OK
                                      End Sub).ExpectMessage(DialogResult.No)
            Ctrl(True)
            Try
                S.Click("apps", "update")
                WaitUpdate(d)
            Finally
                Ctrl(False)
            End Try
        End Using
        ' With templates, databases and languages unchecked only the application files are
        ' installed.
        Assert.True(File.Exists(appFile), S.LogText)
        Assert.False(File.Exists(template))
        Assert.DoesNotContain(BridaTia.My.Resources.Resource.LogDbUpdate, S.LogText)
    End Sub

    <Fact>
    Public Sub UpdateOfflineSavesTheUpdateForAnotherComputer()
        Dim target As String = Path.Combine(Folder(S.Name), "saved")
        Sel("APX")
        ' The config is shared with every later test, so it is reset in Finally.
        S.Form.Config.DownloadFiles = True
        Try
            For Each run As Integer In {1, 2} ' the second save finds every file in the folder
                Using d As New Dialogs
                    d.ExpectMessage(DialogResult.Yes)
                    d.Expect(Of frmSaveUpdates)(Sub(x)
                                                    x.txtPath.Text = target
                                                    x.DialogResult = DialogResult.OK
                                                End Sub)
                    S.Click("apps", "update")
                    Assert.Equal(0, d.Pending)
                End Using
            Next
        Finally
            S.Form.Config.DownloadFiles = False
        End Try
        Assert.True(File.Exists(Path.Combine(target, "APX 1.0.install")), S.LogText)
        Assert.Contains(BridaTia.My.Resources.Resource.LogDbScriptsDownload, S.LogText)
        Assert.Equal(5, Directory.GetFiles(Path.Combine(target, "Files"), "*.zip").Length)
    End Sub

    <Fact>
    Public Sub UpdateNotHeldByTheServerReachesTheLog()
        ' APN has no folder under update on the server.
        Sel("APN")
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.Yes)
            S.Click("apps", "update")
        End Using
        Assert.Contains("No update of APN 1.0 is held", S.LogText)
        ' The log names the missing update and no background work is left running.
        Assert.False(S.Form.BackgroundWorker.IsBusy)
    End Sub

    <Fact>
    Public Sub UpdateDbUpdatesOnlyTheSelectedFile()
        ' Two files of APZDB are added but only f2 is selected, so f1 keeps version 0.0.0 and has
        ' no Seq table, which makes the query throw.
        Dim f1 As String = AddFile("APZ", "APZDB", "apz one")
        Dim f2 As String = AddFile("APZ", "APZDB", "apz two")
        Item(f2)
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.No)
            S.Click("apps", "updatedb")
            WaitUpdate(d)
        End Using
        Assert.Equal("1.0.1", Prop(f2, "Version"))
        Assert.Equal("1.0.1", Item(f2).SubItems(3).Text)
        Assert.Equal("0.0.0", Prop(f1, "Version"))
        Assert.ThrowsAny(Of Exception)(Sub() Sql(f1, "SELECT count(*) FROM Seq"))
    End Sub
End Class
