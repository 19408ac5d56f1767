Imports System.ComponentModel

''' <summary>One product database with its site, a contact in the config and the main window over it.</summary>
Public Class ShellSite
    Implements IDisposable
    Public ReadOnly Site As TestSite

    Public Sub New()
        Site = New TestSite("shell")
        Site.Item("Contact", "Name") = "Jan Novák"
        Site.Item("Contact", "Email") = "jan@example.cz"
        Site.Item("Contact", "Phone") = "123456789"
        Site.WithSite()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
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
        Return XDocument.Load(Site.ConfigBase & ".xml").Root.Element(element).Attribute(attribute).Value
    End Function

    Private Function Contact(ByVal siteId As Integer) As XElement
        Return XDocument.Load(Path.Combine(WebData, "contacts.xml")).Root.Elements.Last(Function(x) x.@Id = CStr(siteId))
    End Function

    <Fact>
    Public Sub UpdateDbTakesTheSchemaTo2026()
        Assert.Equal("2026.1", Site.Form.Config.PDbVersion)
        Assert.Equal("2026.1", Sql(Site.Name, "select value from sys.extended_properties where class=0 and name='version'").Rows(0)(0))
        Assert.NotNull(Site.Form.GetPlugin("apps"))
    End Sub

    <Fact>
    Public Sub StartPageShowsDatabaseAndContact()
        Site.Node("root")
        Assert.True(Site.Form.WebBrowser.Visible)
        Dim c As Config = Site.Form.Config
        Dim html As String = Tools.GetHtml(BridaTia.My.Resources.Resource.Main, c)
        Assert.Contains("Databáze: " & Site.Name, html)
        Assert.Contains(String.Format("Kontakt: {0}, {1}, {2}", c.ContactName, c.ContactEmail, c.ContactPhone), html)
        Assert.Contains(BridaTia.My.Resources.Resource.CopyrightDalroria, html)
        Site.Node("history")
        Assert.Contains(BridaTia.My.Resources.Resource.History, Tools.GetHtml(BridaTia.My.Resources.Resource.History))
    End Sub

    <Fact>
    Public Sub SettingsShowLabelledPropertiesAndSaveWritesConfigAndContact()
        Site.Node("root\cfg")
        Assert.Same(Site.Form.Config, Site.Form.PropertyGrid.SelectedObject)
        Dim p As PropertyDescriptor = TypeDescriptor.GetProperties(Site.Form.Config)("SqlServer")
        Assert.Equal("2.1 - SQL Server", p.DisplayName)
        Assert.Equal("2 - SQL", p.Category)
        Assert.Equal(BridaTia.My.Resources.Resource.Cfg_2_1_desc, p.Description)
        Site.Form.Config.BatchLimit = 7
        Site.Form.Config.ContactPhone = "987654321"
        Site.Click("root", "save")
        Assert.Equal("7", Saved("Security", "BatchLimit"))
        Assert.Equal("987654321", Contact(1).@Phone)
        Assert.Equal(Site.Form.Config.ContactName, Contact(1).@Name)
    End Sub

    <Fact>
    Public Sub ContactDialogOnFirstActivationSavesAndSendsTheContact()
        Site.Close()
        Site.Item("Contact", "Consent") = ""
        Using d As New Dialogs
            d.Expect(Of frmContact)(Sub(f)
                                        f.txtName.Text = "Eva Malá"
                                        f.txtEmail.Text = "eva@example.cz"
                                        f.rbtYes.Checked = True
                                        f.btnOK.PerformClick()
                                    End Sub)
            ' Xvfb has no window manager to activate the window: raise its activation as one would.
            GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Site.Open(), {EventArgs.Empty})
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Equal("Eva Malá", Saved("Contact", "Name"))
        Assert.Equal("1", Saved("Contact", "Consent"))
        Assert.Equal("eva@example.cz", Contact(1).@Email)
        Assert.Equal("true", Contact(1).@ContactConsent)
    End Sub

    <Fact>
    Public Sub LoadTakesTheSiteSetOrTheOneChosen()
        Sql(Site.Name, "INSERT INTO Sites(SiteID,SiteName,Password,Active) VALUES (2,'Druhá','p2',1)")
        Sql(Site.Name, "INSERT INTO Sites(SiteID,SiteName,Password,Active) VALUES (3,'Třetí','p3',0)")
        Try
            Dim c As New Config(Site.Form.Log, Site.Form, Site.ConfigBase)
            c.Doc.Open()
            Using d As New Dialogs
                d.Expect(Of frmSelectDB)(Sub(f)
                                             f.ComboBox1.SelectedIndex = 1
                                             f.btnOK.PerformClick()
                                         End Sub)
                c.Load(False)
                Assert.Equal(0, d.Pending)
            End Using
            Assert.Equal("2 - Druhá", c.SiteName)
            c.Doc.Item("SQL", "SiteId") = "3"
            c.Load(False)
            Assert.Equal("3 - Třetí", c.SiteName)
            Assert.Equal("p3", c.SitePwd)
        Finally
            Sql(Site.Name, "DELETE FROM Sites WHERE SiteID>1")
        End Try
    End Sub

    ''' <summary>Puts the program's file history (final builds given) into the web server's projects.xml.</summary>
    Private Sub History(ByVal ParamArray builds() As Integer)
        Dim f As String = Path.Combine(WebData, "projects.xml")
        Dim d As XDocument = If(File.Exists(f), XDocument.Load(f), New XDocument(<Projects/>))
        d.Root.Elements("Program").Remove()
        d.Root.Add(<Program FileNameUID="1AC8E5D2-8297-4578-9F08-AC4C84D1585B" FileName="BridaTia.exe">
                       <%= From b In builds Select <Rev Build=<%= b %> UID=<%= Guid.NewGuid() %> Date="2026-01-02 10:00:00" IsFinal="1"/> %>
                   </Program>)
        d.Save(f)
    End Sub

    <Fact>
    Public Sub CheckAppFindsNoNewerBuildOrIsAnsweredNo()
        History(100, 113)
        Site.Click("root", "checkapp")
        Assert.Contains(BridaTia.My.Resources.Resource.LogUpadesNotFound, Site.LogText)
        History(113, 114)
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.No)
            Site.Click("root", "checkapp")
            Assert.Equal(0, d.Pending)
        End Using
        Assert.Contains(BridaTia.My.Resources.Resource.LogInterupted, Site.LogText)
    End Sub
End Class
