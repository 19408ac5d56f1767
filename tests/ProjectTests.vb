Imports System.Reflection
Imports System.Xml.Linq
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>A site whose config turns the project service on, with a database for the project's scripts.</summary>
Public Class ProjectFixture
    Implements IDisposable
    ''' <summary>
    ''' The site shared by every test of ProjectTests through IClassFixture.
    ''' </summary>
    Public ReadOnly Site As TestSite
    ''' <summary>
    ''' Name of the database created for the project's Main scripts; ChooseDb picks it in the
    ''' database dialog.
    ''' </summary>
    Public ReadOnly Db As String

    ''' <summary>
    ''' Turns the project service on with login Dev and the encrypted password "pwd", so later
    ''' logins need no dialog while the password is stored. Then it creates the database "Main" plus
    ''' the site name, with its data and log files in the site's folder.
    ''' </summary>
    Public Sub New()
        Site = New TestSite("proj")
        Site.Item("ProjectService", "Enabled") = "1"
        Site.Item("ProjectService", "Login") = "Dev"
        Site.Item("ProjectService", "Password") = CryptTools.Crypt("pwd")
        Site.WithSite()
        Db = "Main" & Site.Name
        Sql("master", String.Format("CREATE DATABASE [{0}] ON (NAME={0}, FILENAME='{1}') LOG ON (NAME={0}_log, FILENAME='{2}')", Db, Path.Combine(Folder(Site.Name), Db & ".mdf"), Path.Combine(Folder(Site.Name), Db & "_log.ldf")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Site.Close()
    End Sub
End Class

Public Class ProjectTests
    Implements IClassFixture(Of ProjectFixture)
    Private ReadOnly S As TestSite
    Private ReadOnly Db As String
    Const Stamp As String = "2024-01-02 10:00:00"
    ''' <summary>
    ''' Attributes shared by every server file. Actual='3' is the current revision, so a commit is
    ''' expected to raise it to 4. Stamp is used as both file dates so that local copies written by
    ''' Local count as unchanged.
    ''' </summary>
    Const Cols As String = " Version='1.0.3' Actual='3' BetaFlag='0' FinalFlag='0' BetaBuild='0' FinalBuild='0' Enabled='1' FileDate='" & Stamp & "' UploadDate='" & Stamp & "'"

    ''' <summary>
    ''' The fixture is shared across tests, so every local project folder under the source path is
    ''' deleted to start each test without local copies.
    ''' </summary>
    Public Sub New(ByVal f As ProjectFixture)
        S = f.Site
        Db = f.Db
        For Each d As String In Directory.GetDirectories(S.Item("Paths", "Source"))
            Directory.Delete(d, True)
        Next
    End Sub

#Region " helpers "
    ''' <summary>
    ''' Writes projects.xml with project ABC 1.0 (template Sales\Inv, scripts Main\Views\vwA and
    ''' Main\Tests\Orders\Totals, file Lang\cz.txt, more scripts, more projects) and selects it with the button given.
    ''' </summary>
    Private Sub Open(Optional ByVal scripts As String = "", Optional ByVal projects As String = "", Optional ByVal button As String = "reload")
        ' Rewrites projects.xml on every call. The Serve calls run while this string is built, so
        ' each referenced zip exists before the button reloads the project. The extra scripts are
        ' appended inside Scripts, and the extra projects after the ABC application.
        File.WriteAllText(Path.Combine(WebData, "projects.xml"), "<Projects><Application ApplicationCode='ABC' ApplicationName='Abc'><Version ApplicationVersion='1.0' LatestBeta='0' LatestFinal='0' CanBuild='1'>" &
            "<Templates><Template TemplateCode='Inv' FilePath='Sales' FileName='Inv.xlsx'" & Serve("Templates", "pt1", "Inv.xlsx") & Cols & "/></Templates><Scripts>" &
            Script("Views", "vwA", "ps1") & Script("Tests\Orders", "Totals", "ps2") & scripts & "</Scripts>" &
            "<Files><File FilePath='Lang' FileName='cz.txt' StorageName='Files'" & Serve("Files", "pf1", "cz.txt") & Cols & "/></Files>" &
            "<Databases><Database DatabaseName='Main'/></Databases></Version></Application>" & projects & "</Projects>")
        ' Selects the plug-in's root node first so the button acts on it; "reload" by default,
        ' "login" when credentials are asked.
        S.Node("proj")
        S.Click("proj", button)
    End Sub

    Private Function Script(ByVal folder As String, ByVal name As String, ByVal uid As String, Optional ByVal more As String = "", Optional ByVal inner As String = "") As String
        ' For example, Script("Views", "vwA", "ps1") gives FilePath 'Main\Views', FileName
        ' 'vwA.sql' and FileUID 'ps1'. more adds attributes after Cols; inner adds child elements
        ' such as Rev.
        Return "<Script DatabaseName='Main' Folder='" & folder & "' ScriptName='" & name & "' FilePath='Main\" & folder & "' FileName='" & name & ".sql'" & Serve("Scripts", uid, name & ".sql") & Cols & more & ">" & inner & "</Script>"
    End Function

    ''' <summary>Puts files/folder/uid.zip holding name on the web server; gives its FileNameUID and FileUID attributes.</summary>
    Private Shared Function Serve(ByVal folder As String, ByVal uid As String, ByVal name As String, Optional ByVal content As String = Nothing) As String
        Dim z As String = Path.Combine(WebData, "files", folder, uid & ".zip")
        Directory.CreateDirectory(Path.GetDirectoryName(z))
        Using o As New ZipOutputStream(File.Create(z))
            ' The entry date is Stamp, matching the FileDate attribute written by Cols.
            o.PutNextEntry(New ZipEntry(name) With {.DateTime = CDate(Stamp)})
            ' Without content, the file holds "-- " plus its name, e.g. "-- vwA.sql", which the
            ' synchronize test reads back.
            Dim b() As Byte = Text.Encoding.UTF8.GetBytes(If(content, "-- " & name))
            o.Write(b, 0, b.Length)
        End Using
        Return String.Format(" FileNameUID='{0}' FileUID='{1}'", NameUid(uid), uid)
    End Function

    Private Shared Function NameUid(ByVal uid As String) As String
        ' Builds a GUID-shaped name UID from the low 24 bits of the uid's hash. The masked value
        ' is at most 16 777 215, so the last group always fits in 12 padded digits. The same uid
        ' gives the same result within a run, so tests can recompute it when looking up server
        ' elements.
        Return "00000000-0000-0000-0000-" & CInt(uid.GetHashCode And &HFFFFFF).ToString("000000000000")
    End Function

    ''' <summary>The local copy of a project file (path below "ABC 1.0"), written with the server's date when text is given.</summary>
    Private Function Local(ByVal rel As String, Optional ByVal text As String = Nothing) As String
        ' Backslashes in the relative path become slashes so the path works on the host file
        ' system.
        Dim f As String = Path.Combine(S.Item("Paths", "Source"), "ABC 1.0", rel.Replace("\", "/"))
        If text IsNot Nothing Then
            Directory.CreateDirectory(Path.GetDirectoryName(f))
            File.WriteAllText(f, text)
            ' The write time is set to Stamp so the copy's date equals the server's and it counts
            ' as unchanged; with no text the path is only returned.
            File.SetLastWriteTime(f, CDate(Stamp))
        End If
        Return f
    End Function

    ''' <summary>Selects the tree node and then the list rows with the texts given.</summary>
    Private Sub Pick(ByVal node As String, ParamArray rows() As String)
        S.Node(node)
        For Each i As ListViewItem In S.Form.ListView.Items
            ' Rows not named are deselected, so leftover selections never leak into the next
            ' command.
            i.Selected = rows.Contains(i.Text)
        Next
        ' Gives the form time to react to the selection, such as enabling or disabling buttons.
        S.Pump(50)
    End Sub

    Private Function Row(ByVal text As String) As ListViewItem
        Return S.Form.ListView.Items.Cast(Of ListViewItem).FirstOrDefault(Function(i) i.Text = text)
    End Function

    ''' <summary>The element of projects.xml with the FileUID given (or the project when Nothing).</summary>
    Private Shared Function Server(Optional ByVal uid As String = Nothing, Optional ByVal attr As String = "FileUID") As XElement
        ' Loads projects.xml anew on every call, so changes written by the server are seen.
        Dim d As XDocument = XDocument.Load(Path.Combine(WebData, "projects.xml"))
        ' With no uid, returns the Version element of the first application, i.e. ABC 1.0.
        If uid Is Nothing Then Return d.Root.Element("Application").Element("Version")
        ' Returns Nothing when no element carries the value, which lets tests assert that an
        ' element is absent.
        Return d.Root.Descendants.FirstOrDefault(Function(e) CStr(e.Attribute(attr)) = uid)
    End Function

    Private Sub Edit(ByVal uid As String, ByVal name As String, ByVal value As String)
        Dim f As String = Path.Combine(WebData, "projects.xml")
        Dim d As XDocument = XDocument.Load(f)
        ' Changes the server file directly, as another user would. First throws when the uid is
        ' not present.
        d.Root.Descendants.First(Function(e) CStr(e.Attribute("FileUID")) = uid).SetAttributeValue(name, value)
        d.Save(f)
    End Sub

    Private Shared Function Field(ByVal o As Object, ByVal name As String) As Object
        Dim t As Type = o.GetType()
        ' Walks up the base types until one declares the non-public instance field, because
        ' GetField does not return private fields of base classes.
        Do Until t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance) IsNot Nothing
            t = t.BaseType
        Loop
        Return t.GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(o)
    End Function

    ''' <summary>Waits for the background upload started by a click to end with the list loaded again.</summary>
    Private Sub Uploaded()
        ' Pumps messages for up to 15 seconds until "reading" appears in the log, which marks the
        ' list being loaded again after the upload.
        S.Pump(15000, Function() S.LogText.Contains("reading"))
    End Sub

    Private ReadOnly Property PM As Plugin
        Get
            Return S.Form.GetPlugin("proj")
        End Get
    End Property

    Private Function Button(ByVal tag As String) As ToolStripItem
        ' Searches the tool strip and then the context strip for the item tagged "proj\" plus the
        ' name; First throws when neither has it.
        Return S.Form.ToolStrip.Items.Cast(Of ToolStripItem).Concat(S.Form.ContextStrip.Items.Cast(Of ToolStripItem)).First(Function(b) CStr(b.Tag) = "proj\" & tag)
    End Function
#End Region

    <Fact>
    Public Sub LoginAsksCredentialsAndProjectAndBuildsTheTree()
        S.Click("proj", "logout")
        ' Clearing the stored password forces the login dialog, and the default project "abc1.0"
        ' is expected to be preselected in the project dialog.
        S.Form.Config.ProjectServicePassword = ""
        S.Form.Config.ProjectServiceDefaultProject = "abc1.0"
        ' -2 differs from -1 (no selection), so a project dialog that never ran cannot pass the
        ' check.
        Dim preselected As Integer = -2
        Try
            Using d As New Dialogs
                d.Expect(Of frmLogin)(Sub(f)
                                          f.txtLoginName.Text = "Dev"
                                          f.txtPassword.Text = "pwd"
                                          f.btnOK.PerformClick()
                                      End Sub)
                d.Expect(Of frmSelectProjet)(Sub(f)
                                                 preselected = f.ListBox1.SelectedIndex
                                                 f.btnOK.PerformClick()
                                             End Sub)
                ' Adds a second project, XYZ 2.0, so the selection dialog has a choice; Open's
                ' "login" button starts the sequence.
                Open(, "<Application ApplicationCode='XYZ' ApplicationName='Xyz'><Version ApplicationVersion='2.0' LatestBeta='0' LatestFinal='0' CanBuild='0'/></Application>", "login")
                Assert.Equal(0, d.Pending)
            End Using
        Finally
            ' The password is restored even on failure, so later tests in the shared fixture log
            ' in without a dialog.
            S.Form.Config.ProjectServicePassword = "pwd"
        End Try
        Assert.Equal(0, preselected)
        ' Single: only the chosen project is in the tree, although projects.xml lists two.
        Dim p As TreeNode = PM.RootNode.Nodes.Cast(Of TreeNode).Single()
        Assert.Equal("Abc 1.0", p.Text)
        Assert.Equal({"Templates", "Main", "Files", "Special"}, p.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        Assert.NotNull(p.Nodes("Templates").Nodes("Sales"))
        Assert.NotNull(p.Nodes("Main").Nodes("Tests").Nodes("Orders"))
        Assert.NotNull(p.Nodes("Files").Nodes("Lang"))
        Assert.False(Button("login").Visible)
        Assert.True(Button("logout").Visible)
    End Sub

    <Fact>
    Public Sub LogoutClearsTheTreeAndACancelledLoginKeepsItEmpty()
        Open()
        ' The root node is selected again so the logout acts on the plug-in after Open loaded the
        ' project.
        S.Node("proj")
        S.Click("proj", "logout")
        Assert.Equal(0, PM.RootNode.Nodes.Count)
        Assert.True(Button("login").Visible)
        Assert.False(Button("logout").Visible)
        Assert.False(Button("reload").Enabled)
        S.Form.Config.ProjectServicePassword = ""
        Try
            Using d As New Dialogs
                ' Cancelling the login must leave the tree empty and keep the login button
                ' offered.
                d.Expect(Of frmLogin)(Sub(f) f.btnCancel.PerformClick())
                S.Click("proj", "login")
                Assert.Equal(0, d.Pending)
            End Using
        Finally
            S.Form.Config.ProjectServicePassword = "pwd"
        End Try
        Assert.Equal(0, PM.RootNode.Nodes.Count)
        Assert.True(Button("login").Visible)
    End Sub

    <Fact>
    Public Sub ProjectNodeExistsOnlyWhenTheServiceIsEnabled()
        ' Writes a copy of the config with ProjectService disabled as "off.xml" and opens a second
        ' MainForm on it; the name is passed without its extension.
        Dim d As Xml.XmlDocument = CType(S.Doc.Clone(), Xml.XmlDocument)
        CType(d.DocumentElement.SelectSingleNode("ProjectService"), Xml.XmlElement).SetAttribute("Enabled", "0")
        d.Save(S.ConfigBase & "off.xml")
        Dim f As New MainForm(S.ConfigBase & "off")
        Try
            f.Show()
            TestSite.Pump(300)
            Assert.NotNull(f.GetPlugin("apps"))
            ' GetPlugin throws for a plug-in that does not exist. The shared form S.Form keeps its
            ' project plug-in.
            Assert.Throws(Of Exception)(Function() f.GetPlugin("proj"))
            Assert.NotNull(S.Form.GetPlugin("proj"))
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ListsShowFilesWithStateAndSpecialViews()
        ' vwB is checked out by Other, dated now, so it is expected under the Checked view but
        ' missing locally.
        Open(Script("Views", "vwB", "ps3", " CheckID='7' CheckOwner='Other' CheckDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "'"))
        ' Dates cz.txt three days back so it falls in the Last30 view; the reload is needed
        ' because Open loaded the project before this change.
        Edit("pf1", "FileDate", Now.AddDays(-3).ToString("yyyy-MM-dd HH:mm:ss"))
        S.Click("proj", "reload")
        ' Only vwA gets a local copy, written with the server's date, so its state is OK while
        ' vwB's is Missing.
        Local("Scripts\Main\Views\vwA.sql", "x")
        Pick("Views")
        Assert.Equal({"vwA", "vwB"}, S.Form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(x) x))
        Assert.Equal("OK", Row("vwA").SubItems("FileState").Text)
        Assert.Equal("Missing", Row("vwB").SubItems("FileState").Text)
        Assert.Equal("Other", Row("vwB").SubItems("CheckOwner").Text)
        Assert.Equal("3", Row("vwA").SubItems("Version").Text)
        Pick("Sales")
        Assert.Equal("Inv", S.Form.ListView.Items(0).Text)
        Pick("Orders")
        Assert.Equal("Totals", S.Form.ListView.Items(0).Text)
        Pick("Checked")
        ' In the special views the third column holds the file name.
        Assert.Equal({"vwB.sql"}, S.Form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
        Pick("Last30")
        Assert.Equal({"cz.txt"}, S.Form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
    End Sub

    <Fact>
    Public Sub SynchronizeDownloadsFilesFillsTemplatesAndDeletesRedundantOnes()
        Open()
        Local("Files\Lang\cz.txt", "mine")
        ' cz.txt gets a local write time newer than the server's, so synchronize must keep the
        ' local text "mine".
        File.SetLastWriteTime(Local("Files\Lang\cz.txt"), Now)
        Local("Scripts\Main\Views\old.sql", "x")
        ' Neither old.sql nor it's.sql is on the server, so both are redundant; the apostrophe
        ' name must be deleted too.
        Local("Scripts\Main\Views\it's.sql", "x")
        S.Node("ABC1.0")
        Using d As New Dialogs
            ' The question shown during synchronize is answered Yes.
            d.ExpectMessage(DialogResult.Yes)
            S.Click("proj", "synchronize")
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Equal("-- Inv.xlsx", File.ReadAllText(Local("Templates\Sales\Inv.xlsx")))
        Assert.Equal("-- vwA.sql", File.ReadAllText(Local("Scripts\Main\Views\vwA.sql")))
        Assert.True(File.Exists(Local("Scripts\Main\Tests\Orders\Totals.sql")))
        Assert.Equal("mine", File.ReadAllText(Local("Files\Lang\cz.txt")))
        Assert.False(File.Exists(Local("Scripts\Main\Views\old.sql")))
        Assert.False(File.Exists(Local("Scripts\Main\Views\it's.sql")))
        ' Four server files, three downloaded: the template and both scripts, while cz.txt keeps
        ' its local copy.
        Assert.Contains("Updated  3 from 4 files", S.LogText)
        Dim t As DataTable = Sql(S.Name, "select TemplateCode, FileName, FileNameUID from Templates where ApplicationCode='ABC'")
        ' Synchronize is expected to store the template in the site's Templates table with its
        ' name UID.
        Assert.Equal({"Inv", "Inv.xlsx", NameUid("pt1")}, t.Rows.Cast(Of DataRow).Single().ItemArray.Select(Function(x) CStr(x)))
    End Sub

    <Fact>
    Public Sub CheckAndUncheckMarkTheOwnerOnTheServer()
        Open()
        Pick("Views", "vwA")
        ' With an unchecked file selected, only check is enabled.
        Assert.True(Button("check").Enabled)
        Assert.False(Button("uncheck").Enabled)
        S.Click("proj", "check")
        Assert.Equal("Dev", CStr(Server("ps1").Attribute("CheckOwner")))
        Assert.Equal("Dev", Row("vwA").SubItems("CheckOwner").Text)
        ' Checking is expected to set the owner on the server, in the list row and in the row's
        ' image.
        Assert.Equal("chb_ok", Row("vwA").ImageKey)
        Pick("Views", "vwA")
        S.Click("proj", "uncheck")
        Assert.Null(Server("ps1").Attribute("CheckOwner"))
        Assert.Equal("", Row("vwA").SubItems("CheckOwner").Text)
    End Sub

    <Fact>
    Public Sub CheckOfAFileHeldBySomeoneElseIsRefused()
        Open(Script("Views", "vwB", "ps3", " CheckID='7' CheckOwner='Other' CheckDate='" & Stamp & "'"))
        ' The selection mixes a free file with one held by Other. The whole check is refused, so
        ' vwA stays unchecked as well.
        Pick("Views", "vwA", "vwB")
        S.Click("proj", "check")
        Assert.Contains("Unable to check item checked with some one else", S.LogText)
        Assert.Null(Server("ps1").Attribute("CheckOwner"))
        ' Another user now owns vwA on the server, although the list still shows it free.
        Edit("ps1", "CheckOwner", "Other")
        Pick("Views", "vwA")
        S.Click("proj", "check")
        Assert.Contains("vwA.sql is checked out by Other", S.LogText)
        Pick("Views", "vwA")
        S.Click("proj", "uncheck")
        Assert.Contains("Unable to uncheck unchecked item", S.LogText)
    End Sub

    <Fact>
    Public Sub CommitUploadsTheDescribedFileAndReleasesIt()
        ' The server owner is 'dev' in lower case while the login is Dev, and the commit is still
        ' expected to go through.
        Open(Script("Views", "vwB", "ps3", " CheckID='7' CheckOwner='dev' CheckDate='" & Stamp & "'"))
        Local("Scripts\Main\Views\vwB.sql", "select 2")
        Pick("Views", "vwB")
        Using d As New Dialogs
            d.Expect(Of FrmDescribeFiles)(Sub(f)
                                              f.txtDescription.Text = "fix"
                                              f.btnOK.PerformClick()
                                          End Sub)
            S.Click("proj", "commit")
            Uploaded()
        End Using
        ' Looked up by name UID, because the zip is read through whatever FileUID the element has
        ' after the commit.
        Dim e As XElement = Server(NameUid("ps3"), "FileNameUID")
        Assert.Equal("4", CStr(e.Attribute("Actual")))
        Assert.Null(e.Attribute("CheckOwner"))
        ' The commit adds a Rev element with the user and the typed description, raises Actual
        ' from 3 to 4 and removes CheckOwner.
        Assert.Equal({"Dev", "fix"}, {CStr(e.Element("Rev").Attribute("User")), CStr(e.Element("Rev").Attribute("Description"))})
        Using z As New ZipFile(Path.Combine(WebData, "files", "Scripts", CStr(e.Attribute("FileUID")) & ".zip"))
            Assert.Equal("select 2", New StreamReader(z.GetInputStream(z.GetEntry("vwB.sql"))).ReadToEnd())
        End Using
        Assert.Equal("4", Row("vwB").SubItems("Actual").Text)
        Pick("Views", "vwA")
        S.Click("proj", "commit")
        ' Committing a file that is not checked out is refused and logged.
        Assert.Contains("Unable to commit out unchecked item", S.LogText)
    End Sub

    <Fact>
    Public Sub RemoveFileDisablesItOnTheServer()
        Open(Script("Views", "vwB", "ps3", " CheckID='7' CheckOwner='Other' CheckDate='" & Stamp & "'"))
        Pick("Lang", "cz.txt")
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.Yes)
            S.Click("proj", "removefile")
        End Using
        ' Removing does not delete the entry; it sets Enabled to 0, and the file leaves the list.
        Assert.Equal("0", CStr(Server("pf1").Attribute("Enabled")))
        Assert.Equal(0, S.Form.ListView.Items.Count)
        Pick("Views", "vwB")
        ' A file checked out by someone else cannot be removed and stays enabled.
        S.Click("proj", "removefile")
        Assert.Contains("Unable to remove checked file", S.LogText)
        Assert.Equal("1", CStr(Server("ps3").Attribute("Enabled")))
    End Sub

    <Fact>
    Public Sub FlagSetsBuildFlagsOfSelectedFilesOrOfTheVersion()
        Open()
        Pick("Views", "vwA")
        Using d As New Dialogs
            d.Expect(Of frmSetFlag)(Sub(f)
                                        ' rbSet1 with the beta button flags only the selected
                                        ' file, with its Actual revision 3; vwA gets 3 while
                                        ' Totals stays 0.
                                        f.rbSet1.Checked = True
                                        f.btnSetBeta.PerformClick()
                                    End Sub)
            S.Click("proj", "flag")
        End Using
        Assert.Equal({"3", "0"}, {CStr(Server("ps1").Attribute("BetaFlag")), CStr(Server("ps2").Attribute("BetaFlag"))})
        ' After the dialog, events are on again and the form is enabled.
        Assert.False(S.Form.StopEvents)
        Assert.True(S.Form.Enabled)
        Using d As New Dialogs
            d.Expect(Of frmSetFlag)(Sub(f)
                                        ' rbSet2 with the final button flags every file of the
                                        ' version, as the check of all three files shows.
                                        f.rbSet2.Checked = True
                                        f.btnSetFinal.PerformClick()
                                    End Sub)
            S.Click("proj", "flag")
        End Using
        Assert.Equal({"3", "3", "3"}, {"ps1", "ps2", "pf1"}.Select(Function(u) CStr(Server(u).Attribute("FinalFlag"))))
    End Sub

    <Fact>
    Public Sub BuildIsOfferedOnTheProjectAndCreatesABetaBuild()
        Open()
        S.Node("Views")
        ' Build is disabled on a folder node and enabled only on the project node.
        Assert.False(Button("build").Enabled)
        S.Node("ABC1.0")
        Assert.True(Button("build").Enabled)
        Using d As New Dialogs
            d.Expect(Of frmBuild)(Sub(f)
                                      f.rbtBeta.Checked = True
                                      f.btnOK.PerformClick()
                                  End Sub)
            S.Click("proj", "build")
        End Using
        ' A beta build is expected to raise LatestBeta from 0 to 1 and leave LatestFinal at 0.
        Assert.Equal({"1", "0"}, {CStr(Server().Attribute("LatestBeta")), CStr(Server().Attribute("LatestFinal"))})
    End Sub

    <Fact>
    Public Sub HistoryListsRevisionsAndFetchesTheChosenOne()
        ' Two revisions of vwH: build 2 (uid ps5r2, Ann, beta) and build 3 (uid ps5, Bob, final).
        Open(Script("Views", "vwH", "ps5",, "<Rev Build='2' UID='ps5r2' Date='" & Stamp & "' User='Ann' Description='first' IsBeta='1' IsFinal='0' Builds=''/>" &
                                             "<Rev Build='3' UID='ps5' Date='" & Stamp & "' User='Bob' Description='second' IsBeta='0' IsFinal='1' Builds=''/>"))
        ' Serves the older revision's zip with "old text", so fetching it can be told apart from
        ' the local "new text".
        Serve("Scripts", "ps5r2", "vwH.sql", "old text")
        Local("Scripts\Main\Views\vwH.sql", "new text")
        Pick("Views", "vwH")
        Dim items As String = Nothing
        Using d As New Dialogs
            d.Expect(Of frmHistory)(Sub(f)
                                        ' Records the dialog title and each row as text, image key
                                        ' and user. For example "3greenBob" is build 3, shown
                                        ' green.
                                        items = f.Text & ":" & String.Join(",", f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & i.ImageKey & i.SubItems(2).Text))
                                        ' Index 1 is build 2, since the newest revision is
                                        ' expected first.
                                        f.ListView1.Items(1).Selected = True
                                        f.btnOK.PerformClick()
                                    End Sub)
            S.Click("proj", "history")
        End Using
        Assert.Equal("vwH.sql:3greenBob,2redAnn", items)
        Assert.Equal("old text", File.ReadAllText(Local("Scripts\Main\Views\vwH.sql")))
    End Sub

    <Fact>
    Public Sub AddFolderNamesANewNodeWhoseFilesGoToTheServer()
        Open()
        S.Node("Lang")
        S.Click("proj", "addfolder")
        Dim n As TreeNode = S.Form.TreeView.SelectedNode
        Assert.Equal("Lang", n.Parent.Text)
        ' Addfolder creates a child of Lang and starts editing its label.
        Assert.True(n.IsEditing)
        ' The label is typed through the tree's private edit box, found by Field, and
        ' EndEdit(False) accepts it.
        CType(Field(S.Form.TreeView, "edit_text_box"), TextBox).Text = "Extra"
        n.EndEdit(False)
        S.Pump(100)
        Assert.Equal("Extra", n.Text)
        Dim src As String = Path.Combine(S.Item("Paths", "New"), "readme.txt")
        File.WriteAllText(src, "hello")
        Using New Dialogs().ExpectFile(src)
            S.Click("proj", "addfile")
        End Using
        Uploaded()
        Dim e As XElement = Server().Element("Files").Elements().Single(Function(x) CStr(x.Attribute("FileName")) = "readme.txt")
        ' The uploaded file lands in the new folder, so its server FilePath is Lang\Extra with
        ' revision 1.
        Assert.Equal("Lang\Extra", CStr(e.Attribute("FilePath")))
        Assert.Equal("1", CStr(e.Attribute("Actual")))
        Assert.Equal({"readme.txt"}, S.Form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
    End Sub

    <Fact>
    Public Sub AddFileRegistersTemplatesAndScriptsUnderCleanNames()
        Open()
        ' The name has accented letters, a space and digits. The expected template code is
        ' Fakturacni: accents dropped, and nothing from the first space on.
        Dim src As String = Path.Combine(S.Item("Paths", "New"), "Fakturační CZ 0042.xlsx")
        File.WriteAllText(src, "sheet")
        S.Node("Sales")
        Using New Dialogs().ExpectFile(src)
            S.Click("proj", "addfile")
        End Using
        Uploaded()
        Dim t As XElement = Server().Element("Templates").Elements().Last()
        Assert.Equal({"Fakturacni", "Fakturacni.xlsx", "Sales", "1"}, {"TemplateCode", "FileName", "FilePath", "Actual"}.Select(Function(a) CStr(t.Attribute(a))))
        Assert.Contains("Fakturacni", S.Form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        src = Path.Combine(S.Item("Paths", "New"), "vwNew.sql")
        File.WriteAllText(src, "select 3")
        S.Node("Views")
        Using New Dialogs().ExpectFile(src)
            S.Click("proj", "addfile")
        End Using
        Uploaded()
        Dim e As XElement = Server().Element("Scripts").Elements().Last()
        ' A script added in Views gets Folder Views and FilePath Main\Views under the Main
        ' database.
        Assert.Equal({"vwNew", "Views", "Main\Views", "1"}, {"ScriptName", "Folder", "FilePath", "Actual"}.Select(Function(a) CStr(e.Attribute(a))))
        ' a file over the size limit is refused when it is chosen
        src = Path.Combine(S.Item("Paths", "New"), "vwBig.sql")
        Using f As FileStream = File.Create(src)
            ' Sets a length of 25 000 000 bytes without writing data, enough to exceed the upload
            ' size limit.
            f.SetLength(25000000)
        End Using
        Using New Dialogs().ExpectFile(src)
            S.Click("proj", "addfile")
        End Using
        Assert.Contains("Max size of file to upload", S.LogText)
        ' The oversized file is refused when chosen, so no vwBig script is added.
        Assert.DoesNotContain(Server().Element("Scripts").Elements(), Function(x) CStr(x.Attribute("ScriptName")) = "vwBig")
    End Sub

    <Fact>
    Public Sub GenerateJoinsTheDatabaseFoldersIntoOneScript()
        Open()
        Local("Scripts\Main\Views\vwA.sql", "CREATE VIEW vwA AS SELECT 1 AS a" & vbCrLf & "GO")
        ' The underscore prefix is expected to make generate list this script as skipped instead
        ' of including it.
        Local("Scripts\Main\Views\_old.sql", "x")
        Local("Scripts\Main\Functions\fnA.sql", "-- fnA")
        Local("Scripts\Main\Functions\fnB.sql", "-- fnB")
        ' build_order.sql lists fnB before fnA, and the generated script must follow that order,
        ' not the alphabetical one.
        Local("Scripts\Main\Functions\build_order.sql", "fnB" & vbCrLf & "fnA")
        Local("Scripts\Main\Tables\T.sql", "-- table")
        Local("Scripts\Main\Stored procedures\spA.sql", "-- spA")
        ' A unique output name keeps runs from reading an old result.
        Dim out As String = Path.Combine(S.Item("Paths", "New"), "gen" & Guid.NewGuid.ToString("N") & ".sql")
        S.Node("Main")
        Assert.True(Button("generate").Visible)
        Using d As New Dialogs
            d.ExpectFile(out)
            d.ExpectMessage(DialogResult.No)
            S.Click("proj", "generate")
            ' Pumps for up to 2 seconds until the file dialog and the message, answered No, have
            ' both been handled.
            S.Pump(2000, Function() d.Pending = 0)
        End Using
        Dim text As String = File.ReadAllText(out).Replace(vbCrLf, vbLf)
        ' 0xEF is the first byte of the UTF-8 byte order mark.
        Assert.Equal(&HEF, File.ReadAllBytes(out)(0))
        ' Expected order: views, then functions by build_order, then stored procedures; Tables is
        ' not included.
        Assert.True(text.IndexOf("-- fnB") < text.IndexOf("-- fnA") AndAlso text.IndexOf("CREATE VIEW vwA") < text.IndexOf("-- fnB") AndAlso text.IndexOf("-- fnA") < text.IndexOf("-- spA"))
        Assert.Contains("_old.sql" & vbLf & "/    skipped", text)
        Assert.DoesNotContain("-- table", text)
        Assert.DoesNotContain("build_order", text)
        ' Every joined script is expected to be followed by a GO line.
        Assert.Contains("-- fnA" & vbLf & "GO", text)
        Assert.EndsWith("--done" & vbLf, text)
        Assert.Contains("files count:" & vbTab & "5", S.LogText)
    End Sub

    <Fact>
    Public Sub OpenFileAndFolderHandTheLocalPathToTheShell()
        Open()
        Dim fake As String = Folder(S.Name & "/fake")
        Dim said As String = Path.Combine(fake, "said.txt")
        ' A shell script named rundll32.exe appends its arguments to said.txt, so each shell call
        ' leaves one line.
        File.WriteAllText(Path.Combine(fake, "rundll32.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" >> """ & said & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(fake, "rundll32.exe") & """").WaitForExit()
        Dim oldPath As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting the fake folder first on PATH, with ':' as separator, makes it the program that
        ' is found.
        Environment.SetEnvironmentVariable("PATH", fake & ":" & oldPath)
        Try
            Local("Files\Lang\cz.txt", "x")
            Pick("Lang", "cz.txt")
            S.Click("proj", "openfile")
            S.Click("proj", "openfolder")
            S.Pump(3000, Function() File.Exists(said) AndAlso File.ReadAllLines(said).Length = 2)
        Finally
            ' PATH is restored even on failure, so other tests never run the fake.
            Environment.SetEnvironmentVariable("PATH", oldPath)
        End Try
        Dim l() As String = File.ReadAllLines(said)
        ' Open file is expected to pass the local path kept in the FileState column's Tag, and
        ' open folder that path's directory.
        Assert.Equal("shell32.dll,OpenAs_RunDLL " & Row("cz.txt").SubItems("FileState").Tag, l(0))
        Assert.Equal("shell32.dll,OpenAs_RunDLL " & Path.GetDirectoryName(CStr(Row("cz.txt").SubItems("FileState").Tag)), l(1))
        ' Backslashes in the logged path become slashes before comparing it with the local Lang
        ' folder.
        Assert.Equal(Path.GetFullPath(Local("Files\Lang")), Path.GetFullPath(l(1).Split({" "c}, 2)(1).Replace("\", "/")))
    End Sub

    Private Sub ChooseDb(ByVal d As Dialogs)
        ' Answers the database dialog with the fixture's database.
        d.Expect(Of frmSelectDB)(Sub(f)
                                     f.ComboBox1.SelectedItem = Db
                                     f.btnOK.PerformClick()
                                 End Sub)
    End Sub

    <Fact>
    Public Sub RunScriptExecutesItAndRaisesTheDatabaseVersion()
        Open(Script("Builds", "1.2.3 Upgrade", "ps7") & Script("Builds", "1.2.4 Broken", "ps8"))
        ' Version 0.0.0 is set first, so the version written by the run can be checked.
        Sql(Db, "EXEC sp_addextendedproperty 'Version', '0.0.0'")
        ' Two GO-separated batches; after the run, Up1 must hold 5 and the version must be 1.2.3,
        ' the version at the start of the script's name.
        Local("Scripts\Main\Builds\1.2.3 Upgrade.sql", "CREATE TABLE Up1(a int)" & vbCrLf & "GO" & vbCrLf & "INSERT INTO Up1 VALUES(5)" & vbCrLf & "GO")
        ' The second batch inserts into a missing table and fails.
        Local("Scripts\Main\Builds\1.2.4 Broken.sql", "CREATE TABLE Up2(a int)" & vbCrLf & "GO" & vbCrLf & "INSERT INTO Nowhere VALUES(5)")
        Pick("Builds", "1.2.3 Upgrade")
        Using d As New Dialogs
            ChooseDb(d)
            d.ExpectMessage(DialogResult.Yes)
            S.Click("proj", "runscript")
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Equal(5, CInt(Sql(Db, "select a from Up1").Rows(0)(0)))
        Assert.Equal("1.2.3", CStr(Sql(Db, "select value from sys.extended_properties where class=0 and name='Version'").Rows(0)(0)))
        Pick("Builds", "1.2.4 Broken")
        Using d As New Dialogs
            ChooseDb(d)
            S.Click("proj", "runscript")
        End Using
        ' After the failure in batch 2, Up2 from batch 1 must not remain and the version must stay
        ' 1.2.3.
        Assert.Contains("Error in batch no. 2", S.LogText)
        Assert.Equal(0, Sql(Db, "select name from sqlite_master where name='Up2'").Rows.Count)
        Assert.Equal("1.2.3", CStr(Sql(Db, "select value from sys.extended_properties where class=0 and name='Version'").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub RunScriptsExecutesEveryScriptOfTheFolder()
        Open()
        Local("Scripts\Main\Views\vwA.sql", "CREATE TABLE Rs1(a int)")
        ' vwB sits in a subfolder and is not on the server; runscripts is still expected to run
        ' it.
        Local("Scripts\Main\Views\Sub\vwB.sql", "CREATE TABLE Rs2(a int)")
        S.Node("Views")
        Assert.True(Button("runscripts").Visible)
        Using d As New Dialogs
            ChooseDb(d)
            S.Click("proj", "runscripts")
        End Using
        Assert.Equal(2, Sql(Db, "select name from sqlite_master where name in ('Rs1','Rs2')").Rows.Count)
    End Sub

    <Fact>
    Public Sub RunTestAndRunTestsShowTheTSQLtResults()
        Open(Script("Tests\Orders", "Refunds", "ps9"))
        ' The schema testOrders matches the folder Orders, and each procedure testTotals or
        ' testRefunds matches a script name.
        Sql(Db, "CREATE SCHEMA testOrders")
        Sql(Db, "CREATE PROCEDURE testOrders.testTotals AS SELECT 1")
        ' testRefunds selects from a missing table, so it fails with that name in the error.
        Sql(Db, "CREATE PROCEDURE testOrders.testRefunds AS SELECT * FROM [refund lost]")
        Pick("Orders", "Totals")
        Using d As New Dialogs
            ChooseDb(d)
            S.Click("proj", "runtest")
        End Using
        Assert.Equal("Success", Row("Totals").SubItems("Result").Text)
        ' runtest runs only the selected test, so the Refunds result stays empty.
        Assert.Equal("", Row("Refunds").SubItems("Result").Text)
        Using d As New Dialogs
            ChooseDb(d)
            S.Click("proj", "runtests")
        End Using
        Assert.Equal("Failure", Row("Refunds").SubItems("Result").Text)
        ' A failure is shown in red, and its message reaches the log.
        Assert.Equal(Drawing.Color.Red, Row("Refunds").SubItems("Result").ForeColor)
        Assert.Contains("refund lost", S.LogText)
    End Sub

    <Fact>
    Public Sub DependencyListsTheObjectsUsingTheScriptsObject()
        Open(Script("Views", "vwDep", "ps6"))
        Sql(Db, "CREATE TABLE DepT(a int)")
        Sql(Db, "CREATE VIEW vwDep AS SELECT a FROM DepT")
        ' vwDepUser uses vwDep, so the dependency list of vwDep's script is expected to name it.
        Sql(Db, "CREATE VIEW vwDepUser AS SELECT a FROM vwDep")
        Pick("Views", "vwDep")
        Using d As New Dialogs
            ChooseDb(d)
            S.Click("proj", "dependency")
        End Using
        Assert.Contains("dbo.vwDepUser", S.LogText)
        Assert.DoesNotContain("not found", S.LogText)
    End Sub

    <Fact>
    Public Sub UpdateFilesCopiesNewerFilesFromTheSourceNamedIn_src()
        Open()
        Dim src As String = Folder(S.Name & "/outside")
        ' _src.txt holds the source folder path with line breaks around it.
        Local("Files\Lang\_src.txt", vbCrLf & src & vbCrLf)
        Local("Files\Lang\cz.txt", "old")
        Local("Files\Lang\same.txt", "same")
        Local("Files\Lang\keep.txt", "mine")
        ' keep.txt is newer locally than in the source, whose date is Stamp, so it must not be
        ' replaced.
        File.SetLastWriteTime(Local("Files\Lang\keep.txt"), Now)
        File.WriteAllText(Path.Combine(src, "cz.txt"), "new")
        File.WriteAllText(Path.Combine(src, "same.txt"), "same")
        File.WriteAllText(Path.Combine(src, "keep.txt"), "theirs")
        File.SetLastWriteTime(Path.Combine(src, "keep.txt"), CDate(Stamp))
        ' extra.txt exists only in the source; it is logged as not found and not copied.
        File.WriteAllText(Path.Combine(src, "extra.txt"), "x")
        S.Node("Lang")
        Assert.True(Button("updatefiles").Visible)
        S.Click("proj", "updatefiles")
        Assert.Equal("new", File.ReadAllText(Local("Files\Lang\cz.txt")))
        Assert.Equal("mine", File.ReadAllText(Local("Files\Lang\keep.txt")))
        Assert.False(File.Exists(Local("Files\Lang\extra.txt")))
        ' same.txt is identical and keep.txt older, and only cz.txt is counted as updated.
        For Each l As String In {"same.txt" & vbTab & "identic", "keep.txt" & vbTab & "older", "extra.txt" & vbTab & "not found", "Updated files: " & vbTab & "1"}
            Assert.Contains(l, S.LogText)
        Next
    End Sub

    ''' <summary>
    ''' Expected block counts: 7 for 1 234 567 bytes, 5 for 100 000 and 3 for 25 000.
    ''' </summary>
    <Theory>
    <InlineData(1234567, 7)>
    <InlineData(100000, 5)>
    <InlineData(25000, 3)>
    Public Sub UploaderSendsAFifthOfTheFileRoundedAndCappedPerBlock(ByVal size As Integer, ByVal blocks As Integer)
        Open()
        Dim f As String = Path.Combine(S.Item("Paths", "New"), "blob" & size & ".zip")
        Dim b(size - 1) As Byte
        ' Seeding Random with the size makes each case's bytes repeatable.
        Call New Random(size).NextBytes(b)
        File.WriteAllBytes(f, b)
        Dim ui As New Dalroria.UploadInfo With {.SourceFile = f, .SourceFileType = "zip", .FileName = "cz.txt", .FileNameUID = New Guid(NameUid("pf1"))}
        S.Form.Log.Clear()
        ' The plug-in is cast to Object so ProjectService and UploadFile are bound at run time;
        ' the Uploader gets the service, the form and its log.
        Dim u As Object = Activator.CreateInstance(GetType(Uploader), CType(PM, Object).ProjectService, S.Form, S.Form.Log)
        u.UploadFile(ui)
        ' Counts the log lines starting with "cz.txt:" and takes one away; the rest are the blocks
        ' sent.
        Assert.Equal(blocks, S.LogText.Split(vbCr(0), vbLf(0)).Count(Function(l) l.StartsWith("cz.txt:")) - 1)
        Assert.True(ui.Uploaded)
        ' The zip stored on the server must equal the uploaded bytes exactly.
        Assert.Equal(b, File.ReadAllBytes(Path.Combine(WebData, "files", "Files", ui.FileUID.ToString & ".zip")))
    End Sub
End Class
