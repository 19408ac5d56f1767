''' <summary>
''' One site shared by the users, computers and licences tests, with the application, modules,
''' roles and licence that the licence would bring.
''' </summary>
Public Class LicensedSite
    Implements IDisposable
    ''' <summary>
    ''' StartLog keeps the log as it stood right after the site opened, before the rows below were
    ''' inserted.
    ''' </summary>
    Public ReadOnly Site As TestSite
    Public ReadOnly StartLog As String

    Public Sub New()
        Site = New TestSite("users").WithSite()
        StartLog = Site.LogText
        Dim n As String = Site.Name
        Sql(n, "INSERT INTO Applications(ApplicationCode,ApplicationName,ApplicationVersion) VALUES ('TST','Test application','1.0')")
        Sql(n, "INSERT INTO Modules(ApplicationCode,ModuleCode,ModuleName) VALUES ('TST','M1','Module one'),('TST','M2','Module two')")
        ' Role R3 of module M2 is disabled, so a user added with Yes gets only M1/R1 and M1/R2.
        Sql(n, "INSERT INTO Roles(ApplicationCode,ModuleCode,RoleCode,RoleName,Enabled) VALUES ('TST','M1','R1','Reader',1),('TST','M1','R2','Writer',1),('TST','M2','R3','Old',0)")
        Sql(n, "INSERT INTO Licences(LicenceID,SiteID,ExpirationDate) VALUES (1,1,'2030-12-31')")
        ' Both licence rows belong to licence 1: module M1 with 5 computers and no limit, and
        ' module M2 with 1 computer and a limit of 100000.
        Sql(n, "INSERT INTO LicenceDetails(RowID,LicenceID,ApplicationCode,ModuleCode,ComputersCount,Limit) VALUES (10,1,'TST','M1',5,NULL),(11,1,'TST','M2',1,100000)")
    End Sub

    ''' <summary>Opens the view of the tree node (again, so that it reloads).</summary>
    Public Function Show(ByVal node As String) As ListView
        ' Without clearing the selection first, choosing the node that is already selected would
        ' not reload the view, and rows a test has just inserted would not show.
        Site.Form.TreeView.SelectedNode = Nothing
        Site.Node(node)
        Return Site.Form.ListView
    End Function

    ''' <summary>Selects the list row whose Tag or column 1 is the given key.</summary>
    Public Sub SelectItem(ByVal key As String)
        ' First throws when no row matches; users rows carry "SiteID\LoginName" as Tag, e.g.
        ' "1\ren". The pump lets the selection's events run before the next press.
        Site.Form.ListView.Items.Cast(Of ListViewItem).First(Function(i) CStr(i.Tag) = key OrElse i.SubItems(1).Text = key).Selected = True
        TestSite.Pump(50)
    End Sub

    ''' <summary>Clicks the toolbar (or else context menu) item with the tag, as the user does; MainForm's handler logs errors.</summary>
    Public Sub Press(ByVal tag As String)
        ' The toolbar is searched before the context menu and the first item with the tag wins;
        ' the protected OnItemClicked is invoked by reflection so that ItemClicked fires as on a
        ' real click.
        For Each s As ToolStrip In {CType(Site.Form.ToolStrip, ToolStrip), Site.Form.ContextStrip}
            Dim b As ToolStripItem = s.Items.Cast(Of ToolStripItem).FirstOrDefault(Function(x) CStr(x.Tag) = tag)
            If b Is Nothing Then Continue For
            GetType(ToolStrip).GetMethod("OnItemClicked", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, {New ToolStripItemClickedEventArgs(b)})
            TestSite.Pump(50)
            Return
        Next
        ' Neither strip has an item with this tag.
        Throw New ArgumentException(tag)
    End Sub

    ''' <summary>
    ''' Presses the button with the SQL server out of reach: its question is answered Yes, and the
    ''' error must be shown in a message box.
    ''' </summary>
    Public Sub PressOutOfReach(ByVal tag As String)
        Try
            ' The finally block restores the server even when an assertion fails, so later tests
            ' on the shared site reach the database again.
            Site.SetSqlServer("127.0.0.1,1")
            Using d As New Dialogs
                ' Two messages are expected in order: the question answered Yes, then the error
                ' box closed with OK; Pending 0 proves both were shown.
                d.ExpectMessage(DialogResult.Yes)
                d.ExpectMessage(DialogResult.OK)
                Press(tag)
                Assert.Equal(0, d.Pending)
            End Using
        Finally
            Site.SetSqlServer(SqlServer)
        End Try
    End Sub

    Public Function Scalar(ByVal text As String, ParamArray values() As Object) As Object
        Dim t As DataTable = Sql(Site.Name, text, values)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0))
    End Function

    Public Shared Function Hash(ByVal password As String) As String
        ' MD5 over the ASCII bytes of the password wrapped in "<<" and ">>", written as 32
        ' lowercase hex digits; e.g. Hash("x") hashes "<<x>>". Tests compare the stored Password
        ' column with this value.
        Return String.Concat(Security.Cryptography.MD5.Create().ComputeHash(Text.Encoding.ASCII.GetBytes("<<" & password & ">>")).Select(Function(b) b.ToString("x2")))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes the collection fixture once, after every test class that uses it has run.
        Site.Close()
    End Sub
End Class

''' <summary>
''' The name ties this definition to each class marked with "licensed site", so they all share one
''' LicensedSite and xUnit does not run them in parallel.
''' </summary>
<CollectionDefinition("licensed site")>
Public Class LicensedSiteCollection
    Implements ICollectionFixture(Of LicensedSite)
End Class

<Collection("licensed site")>
Public Class UsersTests
    ''' <summary>
    ''' Users added by one test stay for the tests that follow, so each test uses its own login
    ''' names.
    ''' </summary>
    Private ReadOnly S As LicensedSite

    Public Sub New(ByVal fixture As LicensedSite)
        S = fixture
    End Sub

    Private Sub AddUserRow(ByVal login As String, Optional ByVal enabled As Integer = 1, Optional ByVal design As Integer = 0, Optional ByVal siteId As Integer = 1)
        ' The password column gets Hash("x"); a siteId other than 1 places the user outside the
        ' site that the list shows.
        Sql(S.Site.Name, "INSERT INTO Users(SiteID,LoginName,DisplayName,Password,Enabled,EnableDesignMode) VALUES (@p0,@p1,@p2,@p3,@p4,@p5)", siteId, login, login & " name", LicensedSite.Hash("x"), enabled, design)
    End Sub

    <Fact>
    Public Sub ListShowsTheSiteUsersWithTheirState()
        AddUserRow("lsOn")
        AddUserRow("lsOff", enabled:=0)
        AddUserRow("lsDesign", design:=1)
        AddUserRow("lsOther", siteId:=2)
        ' Users from other tests share the table, so only logins starting with "ls" are checked;
        ' lsOther belongs to site 2 and must not appear.
        Dim items As List(Of ListViewItem) = S.Show("users").Items.Cast(Of ListViewItem).Where(Function(i) i.SubItems(1).Text.StartsWith("ls")).ToList()
        ' Both sides are sorted, so the list's row order does not matter.
        Assert.Equal({"lsOn", "lsOff", "lsDesign"}.OrderBy(Function(x) x), items.Select(Function(i) i.SubItems(1).Text).OrderBy(Function(x) x))
        Dim off As ListViewItem = items.First(Function(i) i.SubItems(1).Text = "lsOff")
        Assert.Equal("1\lsOff", off.Tag)
        ' The disabled user's column 3 shows "ano".
        Assert.Equal({"lsOff name", "ano"}, {off.SubItems(2).Text, off.SubItems(3).Text})
        Dim keys As ImageList.ImageCollection = S.Site.Form.ImageList.Images
        ' Icons follow the state: a disabled user gets user_delete, a user in design mode gets
        ' user_edit, and any other user gets user.
        Assert.Equal(keys.IndexOfKey("user_delete"), off.ImageIndex)
        Assert.Equal(keys.IndexOfKey("user_edit"), items.First(Function(i) i.SubItems(1).Text = "lsDesign").ImageIndex)
        Assert.Equal(keys.IndexOfKey("user"), items.First(Function(i) i.SubItems(1).Text = "lsOn").ImageIndex)
    End Sub

    <Fact>
    Public Sub AddStoresTheHashedPasswordAndAllEnabledRolesOnYes()
        S.Show("users")
        ' The add runs twice with the same dialogs: the user form, the password form, then the
        ' question about roles, which is answered Yes for addAll and No for addNone.
        For Each u As String In {"addAll", "addNone"}
            Using d As New Dialogs
                d.Expect(Of frmAddUser)(Sub(f)
                                            f.txtLoginName.Text = u
                                            f.txtDisplayName.Text = u & " Display"
                                            f.DialogResult = DialogResult.OK
                                        End Sub)
                d.Expect(Of frmSetPass)(Sub(f)
                                            f.txtPass1.Text = "Secret1"
                                            f.txtPass2.Text = "Secret1"
                                            f.DialogResult = DialogResult.OK
                                        End Sub)
                d.ExpectMessage(If(u = "addAll", DialogResult.Yes, DialogResult.No))
                S.Press("users\add")
                Assert.Equal(0, d.Pending)
            End Using
            Dim r As DataRow = Sql(S.Site.Name, "SELECT DisplayName,Password,Enabled FROM Users WHERE SiteID=1 AND LoginName=@p0", u).Rows(0)
            ' Enabled is compared through CBool as text, so the stored value must read as True.
            Assert.Equal({u & " Display", LicensedSite.Hash("Secret1"), "True"}, {CStr(r(0)), CStr(r(1)), CStr(CBool(r(2)))})
            Dim roles As IEnumerable(Of String) = Sql(S.Site.Name, "SELECT ModuleCode,RoleCode FROM Authorizations WHERE SiteID=1 AND LoginName=@p0 ORDER BY RoleCode", u).Rows.Cast(Of DataRow).Select(Function(x) CStr(x(0)) & "/" & CStr(x(1)))
            ' The roles are ordered by RoleCode; the disabled R3 must not be granted, and
            ' answering No grants none.
            Assert.Equal(If(u = "addAll", {"M1/R1", "M1/R2"}, New String() {}), roles)
        Next
        ' The new user appears in the list without Show being called again.
        Assert.Contains(S.Site.Form.ListView.Items.Cast(Of ListViewItem), Function(i) CStr(i.Tag) = "1\addNone")
    End Sub

    <Fact>
    Public Sub RenameChangesTheDisplayNameOnly()
        AddUserRow("ren")
        S.Show("users")
        S.SelectItem("1\ren")
        Using d As New Dialogs
            d.Expect(Of frmAddUser)(Sub(f)
                                        ' The login name cannot be changed on rename; the form
                                        ' opens with the current display name.
                                        Assert.True(f.txtLoginName.ReadOnly)
                                        Assert.Equal("ren name", f.txtDisplayName.Text)
                                        f.txtDisplayName.Text = "Renamed"
                                        f.DialogResult = DialogResult.OK
                                    End Sub)
            S.Press("users\rename")
        End Using
        Assert.Equal("Renamed", S.Scalar("SELECT DisplayName FROM Users WHERE LoginName='ren'"))
        Assert.Contains(S.Site.Form.ListView.Items.Cast(Of ListViewItem), Function(i) i.SubItems(2).Text = "Renamed")
    End Sub

    <Fact>
    Public Sub ResetStoresTheNewPasswordHash()
        AddUserRow("rst")
        S.Show("users")
        S.SelectItem("1\rst")
        Using d As New Dialogs
            d.Expect(Of frmSetPass)(Sub(f)
                                        f.txtPass1.Text = "New pass 2"
                                        f.txtPass2.Text = "New pass 2"
                                        f.DialogResult = DialogResult.OK
                                    End Sub)
            S.Press("users\reset")
        End Using
        Assert.Equal(LicensedSite.Hash("New pass 2"), S.Scalar("SELECT Password FROM Users WHERE LoginName='rst'"))
    End Sub

    <Fact>
    Public Sub DisableAndDesignToggleBackAndForth()
        AddUserRow("tgl")
        S.Show("users")
        ' Each pass presses both toggles: the first disables the user and turns design mode on,
        ' the second undoes both, so Enabled follows the loop value and design mode its opposite.
        For Each enabled As Boolean In {False, True}
            S.SelectItem("1\tgl")
            S.Press("users\disable")
            Assert.Equal(enabled, CBool(S.Scalar("SELECT Enabled FROM Users WHERE LoginName='tgl'")))
            S.SelectItem("1\tgl")
            S.Press("users\design")
            Assert.Equal(Not enabled, CBool(S.Scalar("SELECT EnableDesignMode FROM Users WHERE LoginName='tgl'")))
        Next
        ' After both passes the user is enabled again and column 3 is empty, unlike the "ano" of a
        ' disabled user.
        Assert.Equal("", S.Site.Form.ListView.Items.Cast(Of ListViewItem).First(Function(i) CStr(i.Tag) = "1\tgl").SubItems(3).Text)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheUserAndItsRolesOnlyOnYes()
        AddUserRow("del")
        Sql(S.Site.Name, "INSERT INTO Authorizations(SiteID,LoginName,ApplicationCode,ModuleCode,RoleCode) VALUES (1,'del','TST','M1','R1')")
        S.Show("users")
        ' Answering No first must leave both the user and its role; Yes then removes both, so 1
        ' row is left after No and 0 after Yes.
        For Each answer As DialogResult In {DialogResult.No, DialogResult.Yes}
            S.SelectItem("1\del")
            Using d As New Dialogs
                d.ExpectMessage(answer)
                S.Press("users\delete")
            End Using
            Dim left As Integer = If(answer = DialogResult.No, 1, 0)
            Assert.Equal(left, CInt(S.Scalar("SELECT COUNT(*) FROM Users WHERE LoginName='del'")))
            Assert.Equal(left, CInt(S.Scalar("SELECT COUNT(*) FROM Authorizations WHERE LoginName='del'")))
        Next
        Assert.DoesNotContain(S.Site.Form.ListView.Items.Cast(Of ListViewItem), Function(i) CStr(i.Tag) = "1\del")
        ' with the server out of reach the delete shows the error and changes nothing
        AddUserRow("del")
        S.Show("users")
        S.SelectItem("1\del")
        S.PressOutOfReach("users\delete")
        Assert.Equal(1, CInt(S.Scalar("SELECT COUNT(*) FROM Users WHERE LoginName='del'")))
    End Sub
End Class
