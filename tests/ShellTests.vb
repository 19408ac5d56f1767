Imports System.ComponentModel

''' <summary>One product database with its site, a contact in the config and the main window over it.</summary>
Public Class ShellSite
    Implements IDisposable
    ''' <summary>
    ''' One TestSite shared by every ShellTests fact through IClassFixture, so a test that changes
    ''' the site's config, rows or server has to put them back, as the Finally blocks below do.
    ''' </summary>
    Public ReadOnly Site As TestSite

    Public Sub New()
        ' The constructor makes a database named "shell" plus six hex characters of a GUID and a
        ' config pointing at the test SQL and web servers; no window exists yet.
        Site = New TestSite("shell")
        ' Contact values go into the config before the window opens, so the start page and the
        ' contacts store have a contact to show.
        Site.Item("Contact", "Name") = "Jan Novák"
        Site.Item("Contact", "Email") = "jan@example.cz"
        Site.Item("Contact", "Phone") = "123456789"
        ' WithSite creates the schema, inserts site 1 and opens the main window, answering the
        ' schema update question Yes.
        Site.WithSite()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the main window is disposed; the database and its folders stay under the run's
        ' temporary folder.
        Site.Close()
    End Sub
End Class

Public Class ShellTests
    Implements IClassFixture(Of ShellSite)
    Private ReadOnly Site As TestSite

    Public Sub New(ByVal fixture As ShellSite)
        Site = fixture.Site
    End Sub

    ''' <summary>The saved config file as the program wrote it.</summary>
    Private Function Saved(ByVal element As String, ByVal attribute As String) As String
        ' Reads the file from disk on each call, so it shows only what the program has saved, not
        ' the in-memory config; a missing element or attribute throws rather than returning empty.
        Return XDocument.Load(Site.ConfigBase & ".xml").Root.Element(element).Attribute(attribute).Value
    End Function

    Private Function Contact(ByVal siteId As Integer) As XElement
        ' The web server keeps contacts in contacts.xml under WebData, which starts that server if
        ' needed; Last takes the newest record with the site's Id, and throws when none matches.
        Return XDocument.Load(Path.Combine(WebData, "contacts.xml")).Root.Elements.Last(Function(x) x.@Id = CStr(siteId))
    End Function

    <Fact>
    Public Sub UpdateDbTakesTheSchemaTo2026()
        ' Opening the window in the fixture ran every schema update step; both the config's
        ' recorded version and the database-level extended property (class 0) named version must
        ' reach 2026.1.
        Assert.Equal("2026.1", Site.Form.Config.PDbVersion)
        Assert.Equal("2026.1", Sql(Site.Name, "select value from sys.extended_properties where class=0 and name='version'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub StartPageShowsDatabaseAndContact()
        ' Node looks the key path up with Nodes.Find, falls back to a tag or text match, selects
        ' it and pumps 50 ms so the view switches.
        Site.Node("root")
        Assert.True(Site.Form.WebBrowser.Visible)
        Dim c As Config = Site.Form.Config
        ' Builds the start page from the Main template and the live config, and checks that text
        ' rather than reading it back from the browser control.
        Dim html As String = Tools.GetHtml(BridaTia.My.Resources.Resource.Main, c)
        Assert.Contains("Databáze: " & Site.Name, html)
        ' The contact line joins name, email and phone with commas in that order.
        Assert.Contains(String.Format("Kontakt: {0}, {1}, {2}", c.ContactName, c.ContactEmail, c.ContactPhone), html)
        Assert.Contains(BridaTia.My.Resources.Resource.CopyrightDalroria, html)
        Site.Node("history")
        Assert.True(Site.Form.WebBrowser.Visible)
        Assert.Equal(BridaTia.My.Resources.Resource.LblListOfHistory, Site.Form.StatusLabel.Text)
        ' Without a config, GetHtml wraps the template in html and head with the Style resource as
        ' the first thing inside the style tag.
        Assert.StartsWith("<html><head><style>" & BridaTia.My.Resources.Resource.Style, Tools.GetHtml(BridaTia.My.Resources.Resource.History))
    End Sub

    <Fact>
    Public Sub SettingsShowLabelledPropertiesAndSaveWritesConfigAndContact()
        ' The cfg node sits under root, so its key path is "root\cfg".
        Site.Node("root\cfg")
        ' The grid edits the live Config object itself, so any change made there reaches Config
        ' directly.
        Assert.Same(Site.Form.Config, Site.Form.PropertyGrid.SelectedObject)
        ' Display name and category come from attributes read by TypeDescriptor; the "2.1" and "2
        ' -" numbering orders the grid's groups and rows.
        Dim p As PropertyDescriptor = TypeDescriptor.GetProperties(Site.Form.Config)("SqlServer")
        Assert.Equal("2.1 - SQL Server", p.DisplayName)
        Assert.Equal("2 - SQL", p.Category)
        Assert.Equal(BridaTia.My.Resources.Resource.Cfg_2_1_desc, p.Description)
        ' Set through the properties rather than the grid; the root plug-in's save action then
        ' writes the config file and sends the contact to the web server.
        Site.Form.Config.BatchLimit = 7
        Site.Form.Config.ContactPhone = "987654321"
        Site.Click("root", "save")
        ' BatchLimit is stored as text in the BatchLimit attribute of the Security element.
        Assert.Equal("7", Saved("Security", "BatchLimit"))
        Assert.Equal("987654321", Contact(1).@Phone)
        ' The record for site 1 carries the whole contact, including the name that was not changed
        ' here.
        Assert.Equal(Site.Form.Config.ContactName, Contact(1).@Name)
        ' a new server in the settings is the one the next connection goes to
        Assert.Contains("Data Source=" & SqlServer & ";", Site.Form.Config.SqlConectionString)
        Try
            Site.SetSqlServer("127.0.0.1,1")
            Assert.Contains("Data Source=127.0.0.1,1;", Site.Form.Config.SqlConectionString)
        Finally
            ' Restored in Finally so later tests on the shared fixture still reach the test SQL
            ' server even when the assertion above fails.
            Site.SetSqlServer(SqlServer)
        End Try
        Assert.Contains("Data Source=" & SqlServer & ";", Site.Form.Config.SqlConectionString)
    End Sub

    <Fact>
    Public Sub ProgramStartsOverTheConfigNamedBesideTheExe()
        ' The assembly holding MainForm is the program's exe; the config file is written beside
        ' it.
        Dim exe As String = GetType(MainForm).Assembly.Location
        ' A random six-character suffix keeps the name apart from config.xml and from other runs.
        Dim name As String = "config" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim file As String = Path.Combine(Path.GetDirectoryName(exe), name & ".xml")
        Dim doc As XDocument = XDocument.Load(Site.ConfigBase & ".xml")
        ' Interval 10 and NextCheck removed (assigning Nothing through the XML axis drops the
        ' attribute), so the started program has to work out and write a new next check.
        doc.Root.<AutoUpdate>.@Interval = "10"
        doc.Root.<AutoUpdate>.@NextCheck = Nothing
        doc.Save(file)
        ' Reads NextCheck afresh from disk each time; the Catch returns Nothing while the file is
        ' being written or cannot be parsed.
        Dim nextCheck As Func(Of String) = Function()
                                               Try
                                                   Return XDocument.Load(file).Root.<AutoUpdate>.@NextCheck
                                               Catch ex As Exception
                                                   Return Nothing
                                               End Try
                                           End Function
        ' Runs the exe under mono as its own process, with the bare config name as the only
        ' argument.
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & name) With {.UseShellExecute = False})
        Try
            ' The main window loads to its end: the update check at start writes the next check.
            TestSite.Pump(30000, Function() nextCheck() IsNot Nothing OrElse p.HasExited)
            ' Expected value is today plus the 10-day interval, written as yyyy-MM-dd.
            Assert.Equal(Today.AddDays(10).ToString("yyyy-MM-dd"), nextCheck())
        Finally
            ' The process is ended and waited for before the file is deleted, so it no longer
            ' holds the file.
            If Not p.HasExited Then p.Kill()
            p.WaitForExit()
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub ContactDialogOnFirstActivationSavesAndSendsTheContact()
        ' Disposes the fixture's window so it can be opened again with consent cleared.
        Site.Close()
        ' An empty Consent leaves consent unanswered, which makes the window ask for the contact
        ' on its first activation.
        Site.Item("Contact", "Consent") = ""
        ' The expectation has to be registered before Open, because the dialog appears while Open
        ' is still pumping messages.
        Using d As New Dialogs
            d.Expect(Of frmContact)(Sub(f)
                                        f.txtName.Text = "Eva Malá"
                                        f.txtEmail.Text = "eva@example.cz"
                                        ' Choosing Yes is saved as Consent "1" in the config and
                                        ' sent to the web server as ContactConsent "true".
                                        f.rbtYes.Checked = True
                                        f.btnOK.PerformClick()
                                    End Sub)
            ' The window manager activates the main window once it shows.
            Site.Open()
            ' Open pumps only 300 ms, so pumping goes on for up to 5 s until the dialog has been
            ' answered.
            TestSite.Pump(5000, Function() d.Pending = 0)
            Assert.Equal(0, d.Pending)
        End Using
        ' The fixture now holds the reopened window, so later tests see this contact.
        Assert.Equal("Eva Malá", Saved("Contact", "Name"))
        Assert.Equal("1", Saved("Contact", "Consent"))
        Assert.Equal("eva@example.cz", Contact(1).@Email)
        Assert.Equal("true", Contact(1).@ContactConsent)
    End Sub

    <Fact>
    Public Sub LoadTakesTheSiteSetOrTheOneChosen()
        ' Site 2 is active and site 3 inactive; both are removed again in Finally so site 1 stays
        ' the only row.
        Sql(Site.Name, "INSERT INTO Sites(SiteID,SiteName,Password,Active) VALUES (2,'Druhá','p2',1)")
        Sql(Site.Name, "INSERT INTO Sites(SiteID,SiteName,Password,Active) VALUES (3,'Třetí','p3',0)")
        Try
            ' A separate Config over the fixture's config file, using the window's log and the
            ' window itself; Doc.Open reads the file.
            Dim c As New Config(Site.Form.Log, Site.Form, Site.ConfigBase)
            c.Doc.Open()
            Using d As New Dialogs
                ' In this first Load the site is chosen through frmSelectDB; index 1 is the entry
                ' that yields site 2, and SiteName comes back as "id - name".
                d.Expect(Of frmSelectDB)(Sub(f)
                                             f.ComboBox1.SelectedIndex = 1
                                             f.btnOK.PerformClick()
                                         End Sub)
                c.Load(False)
                Assert.Equal(0, d.Pending)
            End Using
            Assert.Equal("2 - Druhá", c.SiteName)
            ' A SiteId set in the config is taken without asking, even for the inactive site 3,
            ' and its password is loaded too.
            c.Doc.Item("SQL", "SiteId") = "3"
            c.Load(False)
            Assert.Equal("3 - Třetí", c.SiteName)
            Assert.Equal("p3", c.SitePwd)
            ' An id with no Sites row leaves SiteId at 0.
            c.Doc.Item("SQL", "SiteId") = "9"
            c.Load(False)
            Assert.Equal(0, c.SiteId)
        Finally
            Sql(Site.Name, "DELETE FROM Sites WHERE SiteID>1")
        End Try
    End Sub

    ''' <summary>Puts the program's file history (final builds given) into the web server's projects.xml.</summary>
    Private Sub History(ByVal ParamArray builds() As Integer)
        Dim f As String = Path.Combine(WebData, "projects.xml")
        ' A missing projects.xml starts as an empty Projects root.
        Dim d As XDocument = If(File.Exists(f), XDocument.Load(f), New XDocument(<Projects/>))
        ' Existing Program entries are removed, so each call replaces the history rather than
        ' adding to it.
        d.Root.Elements("Program").Remove()
        ' Each build becomes one final Rev with a fresh UID; with no builds, no Program element is
        ' written at all.
        If builds.Length > 0 Then d.Root.Add(<Program FileNameUID="1AC8E5D2-8297-4578-9F08-AC4C84D1585B" FileName="BridaTia.exe">
                       <%= From b In builds Select <Rev Build=<%= b %> UID=<%= Guid.NewGuid() %> Date="2026-01-02 10:00:00" IsFinal="1"/> %>
                   </Program>)
        d.Save(f)
    End Sub

    <Fact>
    Public Sub CheckAppFindsNoNewerBuildOrIsAnsweredNo()
        Try
            ' The newest final build, 113, equals the CurrentBuild of a config that sets none, so
            ' no update is found.
            History(100, 113)
            Site.Click("root", "checkapp")
            Assert.Contains(BridaTia.My.Resources.Resource.LogUpadesNotFound, Site.LogText)
            ' 114 is newer, so the program asks through a message box; answering No logs the
            ' interruption.
            History(113, 114)
            Using d As New Dialogs
                d.ExpectMessage(DialogResult.No)
                Site.Click("root", "checkapp")
                Assert.Equal(0, d.Pending)
            End Using
            Assert.Contains(BridaTia.My.Resources.Resource.LogInterupted, Site.LogText)
        Finally
            ' Called with no builds, it clears the program's history for later tests.
            History()
        End Try
    End Sub
End Class

Public Class FirstRunTests
    <Fact>
    Public Sub FirstStartGoesThroughTheWizardToTheMainWindow()
        ' A fresh database name for which no database or config exists yet, so MainForm starts the
        ' install wizard.
        Dim db As String = "first" & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim cfg As String = Path.Combine(Folder(db), "config")
        Dim form As MainForm = Nothing
        Try
            Using d As New Dialogs
                d.Expect(Of frmInstallWizard)(Sub(f)
                                                  f.txtSQLServer.Text = SqlServer
                                                  f.txtSQLLogin.Text = SqlLogin
                                                  f.txtSQLPassword.Text = SqlPassword
                                                  f.txtDatabase.Text = db
                                                  f.Cfg.Doc.Item("General", "WebServer") = WebServer
                                                  ' Tests the SQL connection before OK.
                                                  f.btnTestSQL.PerformClick()
                                                  ' The site that the licence would bring, once the wizard has made the database.
                                                  AddHandler f.FormClosed, Sub() Sql(db, "INSERT INTO Sites(SiteID,SiteName,Password,Active) VALUES (1,'Test','pwd',1)")
                                                  f.btnOK.PerformClick()
                                              End Sub)
                ' The message box for the schema update step is answered Yes.
                d.ExpectMessage(DialogResult.Yes)
                ' The wizard and the message box open while the constructor and Show run; the
                ' Dialogs timer answers them during their modal loops.
                form = New MainForm(cfg)
                form.Show()
                Assert.Equal(0, d.Pending)
            End Using
            ' The site inserted when the wizard closed is the one the window loads.
            Assert.Equal("1 - Test", form.Config.SiteName)
            Dim x As XElement = XDocument.Load(cfg & ".xml").Root
            Assert.Equal("Done", x.<Install>.@Status)
            ' The password is stored encrypted; DeCrypt has to give back the login's password.
            Assert.Equal({SqlServer, SqlLogin, SqlPassword, db}, {x.<SQL>.@ServerName, x.<SQL>.@UserName, CryptTools.DeCrypt(x.<SQL>.@Password), x.<SQL>.@DatabaseName})
        Finally
            If form IsNot Nothing Then form.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub UpdateDbStopsAt2012WhenItsStepIsDeclined()
        ' The constructor only creates an empty database and a config; no window is opened yet.
        Dim site As New TestSite("decline")
        Using cn As New SqlClient.SqlConnection(String.Format("User ID={0};Password={1};Data Source={2};Initial catalog={3}", SqlLogin, SqlPassword, SqlServer, site.Name))
            ' Creates the schema as the install wizard does, at its starting version.
            Tools.ExecuteBatch(cn, BridaTia.My.Resources.Resource.SqlDalroriaCreate, site.Name)
        End Using
        Sql(site.Name, "INSERT INTO Sites(SiteID,SiteName,Password,Active) VALUES (1,'Test','pwd',1)")
        Try
            Using d As New Dialogs
                ' Declining the first update step stops every later step.
                d.ExpectMessage(DialogResult.No)
                site.Open()
            End Using
            ' The version stays at the created schema's 2012.2.0, and the log names the declined
            ' step 2012.3.0.
            Assert.Equal("2012.2.0", site.Form.Config.PDbVersion)
            Assert.Equal("2012.2.0", Sql(site.Name, "select value from sys.extended_properties where class=0 and name='version'").Rows(0)(0))
            Assert.Contains(String.Format(BridaTia.My.Resources.Resource.UpdateDalroriaDatabazeCanceled, "2012.3.0"), site.LogText)
        Finally
            site.Close()
        End Try
    End Sub
End Class

Public Class ShellRulesTests
    ''' <summary>A config over a file that does not exist (never saved).</summary>
    Private Function NewConfig() As Config
        ' A random path with no file behind it, and no log or form, so Config runs without any UI.
        Dim c As New Config(Nothing, Nothing, Path.Combine(Path.GetTempPath(), "none" & Guid.NewGuid().ToString("N")))
        ' Open returns False when the file does not exist.
        Assert.False(c.Doc.Open())
        Return c
    End Function

    <Fact>
    Public Sub ConfigDefaultsForUnsetValues()
        Dim c As Config = NewConfig()
        Assert.Equal("service.example", c.WebServer)
        Assert.Equal("30", c.SqlTimeOut)
        Assert.Equal({5, 10, 113}, {c.BatchLimit, c.AutoUpdateInterval, c.CurrentBuild})
        ' An unset NextCheck reads as today, so a check is due at once.
        Assert.Equal(Today, c.AutoUpdateNextCheck)
        Assert.Equal(Config.DalroriaVersions.Dalroria25, c.DalroriaVersion)
        Assert.Equal(Config.Platforms.x64, c.Platform)
        Assert.Equal("2025", c.ApiVersion)
        Assert.Equal(LngTools.Languages.Cz, c.DefaultLanguage)
        Assert.Equal("", c.ApplicationPath)
        Assert.Equal({False, False, False, False, False, False}, {c.DownloadFiles, c.DownloadAllPlatforms, c.ContactConsent, c.IsContactConsentSet, c.IsContactSet, c.ProjectServiceEnabled})
        Assert.True(c.ShowUploader)
        ' The Uploader default "1" is present in the document itself, not only returned by
        ' ShowUploader.
        Assert.Equal("1", c.Doc.Item("Security", "Uploader"))
        Assert.False(c.ForcePigmatic22)
        Assert.Equal(0, c.DefaultCompatibilityLevelYear)
        ' An empty Consent reads as False, the same as unset.
        c.Doc.Item("Contact", "Consent") = ""
        Assert.False(c.ContactConsent)
        ' An empty timeout falls back to 30.
        c.SqlTimeOut = ""
        Assert.Equal("30", c.SqlTimeOut)
    End Sub

    <Fact>
    Public Sub ConfigConvertsStoredValues()
        Dim c As Config = NewConfig()
        c.BatchLimit = 8
        Assert.Equal("8", c.Doc.Item("Security", "BatchLimit"))
        c.AutoUpdateNextCheck = New Date(2024, 3, 1)
        ' Dates are stored as yyyy-MM-dd and read back in that form.
        Assert.Equal("2024-03-01", c.Doc.Item("AutoUpdate", "NextCheck"))
        Assert.Equal(New Date(2024, 3, 1), c.AutoUpdateNextCheck)
        ' Any other format reads as today, like an unset value.
        c.Doc.Item("AutoUpdate", "NextCheck") = "2024/03/01"
        Assert.Equal(Today, c.AutoUpdateNextCheck)
        ' A stored 15 maps to the member ending in 16, so the stored number and the member's name
        ' need not match; setting the 22 member writes "22" and also gives API 2022 and x86.
        c.Doc.Item("Excel", "Version") = "15"
        Assert.Equal(Config.DalroriaVersions.Dalroria16, c.DalroriaVersion)
        c.DalroriaVersion = Config.DalroriaVersions.Dalroria22
        Assert.Equal("22", c.Doc.Item("Excel", "Version"))
        Assert.Equal({"2022", "x86"}, {c.ApiVersion, c.Platform.ToString()})
        c.DalroriaVersion = Config.DalroriaVersions.Dalroria07
        Assert.Equal(Config.DalroriaVersions.Dalroria07, c.DalroriaVersion)
        c.DownloadFiles = True
        c.ContactConsent = False
        Assert.Equal({"1", "0"}, {c.Doc.Item("Security", "DownloadFiles"), c.Doc.Item("Contact", "Consent")})
        ' Writing consent, even False, makes it count as answered.
        Assert.True(c.IsContactConsentSet)
        c.ContactPhone = "123"
        ' Setting any single contact field makes IsContactSet true.
        Assert.True(c.IsContactSet)
        c.ApplicationPath = "C:\Data\"
        ' A trailing backslash is dropped.
        Assert.Equal("C:\Data", c.ApplicationPath)
        c.SqlPassword = "Test-Pwd1"
        ' The document holds the encrypted form; the property reads it back decrypted.
        Assert.NotEqual("Test-Pwd1", c.Doc.Item("SQL", "Password"))
        Assert.Equal("Test-Pwd1", c.SqlPassword)
    End Sub

    <Fact>
    Public Sub SelectConfigOffersTheConfigFilesBesideTheExe()
        Dim dir As String = Folder("configs" & Guid.NewGuid().ToString("N").Substring(0, 6))
        Dim doc As New ConfigDocument("x", Nothing)
        IO.File.WriteAllText(Path.Combine(dir, "configA.xml"), "<CONFIG/>")
        ' With a single config*.xml file it is returned as a full path without any dialog.
        Assert.Equal(Path.Combine(dir, "configA.xml"), doc.SelectConfig(dir, Nothing))
        ' other.xml does not start with "config" and is not offered; config.xml shows as
        ' "(default)" and the others by their suffix.
        For Each n As String In {"config.xml", "configB.xml", "other.xml"}
            IO.File.WriteAllText(Path.Combine(dir, n), "<CONFIG/>")
        Next
        Dim items() As String = Nothing
        Using d As New Dialogs
            d.Expect(Of frmSelectDB)(Sub(f)
                                         items = f.ComboBox1.Items.Cast(Of String)().ToArray()
                                         f.ComboBox1.SelectedItem = "B"
                                         f.btnOK.PerformClick()
                                     End Sub)
            ' A chosen entry is returned as a bare file name, not a full path.
            Assert.Equal("configB.xml", doc.SelectConfig(dir, Nothing))
            d.Expect(Of frmSelectDB)(Sub(f) f.btnCancel.PerformClick())
            ' Cancel falls back to config.xml.
            Assert.Equal("config.xml", doc.SelectConfig(dir, Nothing))
        End Using
        ' Sorted before comparing, since only the offered entries are checked, not their order.
        Assert.Equal({"(default)", "A", "B"}, items.OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub CryptToolsKeepsItsFormat()
        ' Pins the stored format, so configs already saved keep decrypting.
        Assert.Equal("PmIvPGE=", CryptTools.Crypt("ab"))
        Assert.Equal("ab", CryptTools.DeCrypt("PmIvPGE="))
        Assert.Equal("Test-Pwd1", CryptTools.DeCrypt(CryptTools.Crypt("Test-Pwd1")))
        ' Surrounding spaces do not survive the round trip.
        Assert.Equal("ab", CryptTools.DeCrypt(CryptTools.Crypt("  ab ")))
        Assert.Equal({"", ""}, {CryptTools.Crypt(""), CryptTools.DeCrypt("")})
    End Sub

    <Fact>
    Public Sub ComparersSortFilesAndListItems()
        Dim files() As FileInfo = {"c.txt", "a.doc", "B.txt", "d.sql"}.Select(Function(n) New FileInfo(Path.Combine(Path.GetTempPath(), n))).ToArray()
        ' Priorities match case-insensitively after trimming: " b " puts B.txt first and "A" puts
        ' a.doc next, the blank and repeated "b" change nothing, and the rest follow in name
        ' order.
        Array.Sort(files, New PriorizedFileInfoComparer({" b ", "", "A", "b"}))
        Assert.Equal({"B.txt", "a.doc", "c.txt", "d.sql"}, files.Select(Function(f) f.Name))
        ' Sorts by name without regard to case, so B.txt falls between a.doc and c.txt.
        Array.Sort(files, New FileInfoComparer)
        Assert.Equal({"a.doc", "B.txt", "c.txt", "d.sql"}, files.Select(Function(f) f.Name))
        Dim x As New ListViewItem({"x", "10.0.1 (a)"})
        Dim y As New ListViewItem({"y", "9.0.0 (b)"})
        ' Column 1 compares versions by number, so 10.0.1 sorts after 9.0.0 although "1" comes
        ' before "9" as text; True reverses the order.
        Assert.True(New MainForm.ListViewItemComparer(1, False).Compare(x, y) > 0)
        Assert.True(New MainForm.ListViewItemComparer(1, True).Compare(x, y) < 0)
        ' With no column given, the result follows the first column, where "x" comes before "y".
        Assert.True(New MainForm.ListViewItemComparer(False).Compare(x, y) < 0)
        Assert.True(New MainForm.ListViewItemComparer(True).Compare(x, y) > 0)
        ' A column past the item's subitems compares as equal.
        Assert.Equal(0, New MainForm.ListViewItemComparer(5, False).Compare(x, y))
        ' On column 0, "b. 1" sorts after "a. 2", so the leading text decides and not the number
        ' after it.
        Assert.True(New MainForm.ListViewItemComparer(0, False).Compare(New ListViewItem("b. 1"), New ListViewItem("a. 2")) > 0)
    End Sub

    <Fact>
    Public Sub FileLogWriterWritesTheDayFileBesideTheExe()
        ' The day file sits in Logs beside the entry assembly, which here is the test runner.
        Dim dir As String = Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location), "Logs")
        Dim file As String = Path.Combine(dir, String.Format("Log_{0:yyyy-MM-dd}.txt", Today))
        Dim existed As Boolean = Directory.Exists(dir)
        ' The offset of existing text, so only what this test writes is checked.
        Dim start As Integer = If(IO.File.Exists(file), IO.File.ReadAllText(file).Length, 0)
        Try
            Dim w As New FileLogWriter
            w.WriteLine("Krok" & vbTab & "OK")
            w.WriteLine("Krok" & vbTab & "hotovo")
            w.WriteLine("")
            w.WriteLine("a" & vbCrLf & "b" & vbTab & "c" & vbTab & "d", ILogWriter.LineStyle.Err)
            w.Clear()
            Dim lines() As String = IO.File.ReadAllText(file).Substring(start).Split({vbCrLf}, StringSplitOptions.None)
            ' Text appended to an existing day file begins with two extra empty lines; skipping
            ' them lets both cases check the same six lines.
            If start > 0 Then Assert.Equal({"", ""}, lines.Take(2))
            lines = lines.Skip(If(start > 0, 2, 0)).ToArray()
            ' The two Krok lines come out as one INF line, tabs and line breaks turn into spaces,
            ' and Clear ends the block with 99 dashes.
            Assert.Equal(6, lines.Length)
            Assert.Matches("^\d\d:\d\d:\d\d: START$", lines(1))
            Assert.Matches("^\d\d:\d\d:\d\d: INF - Krok OK hotovo$", lines(3))
            Assert.Matches("^\d\d:\d\d:\d\d: ERR - a b c d$", lines(4))
            Assert.Equal(New String("-"c, 99), lines(5))
        Finally
            ' Logs is removed only when this test created it.
            If Not existed Then Directory.Delete(dir, True)
        End Try
    End Sub

    <Fact>
    Public Sub HtmlBrowserFilterHasTenFlagsThenOptions()
        Using h As New HtmlBrowser
            ' Ten 0/1 flags, one per toolbar button, all on by default, then the options.
            Assert.Equal("1111111111&autoexpand=1", h.Filter)
            h.tsbBug.Checked = False
            h.tstxtBy.Text = "ab"
            ' tsbBug is the second flag; non-empty by-text is appended as &by=.
            Assert.Equal("1011111111&autoexpand=1&by=ab", h.Filter)
            h.tsbBuild.Checked = False
            h.tsbFinished.Checked = False
            h.tsbauto.Checked = False
            h.tstxtBy.Text = ""
            ' Clearing Build and Finished turns off the first and last flags; with tsbauto off and
            ' no by-text, no options follow.
            Assert.Equal("0011111110", h.Filter)
        End Using
    End Sub
End Class
