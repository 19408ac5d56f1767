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
        Assert.Contains(String.Format("Kontakt: Jan Novák, jan@example.cz, {0}", c.ContactPhone), html)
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
        Assert.Equal("Jan Novák", Contact(1).@Name)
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
