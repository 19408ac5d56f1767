Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Starts the SQL Server and web server stand-ins from stubs/ once per test run, on free ports of
''' 127.0.0.1 with data folders under a temporary folder, and ends them when the run ends.
''' </summary>
Public Module StandIns
    Public Const SqlLogin As String = "sa"
    Public Const SqlPassword As String = "Test-Pwd1"
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "bridatia-tests-" & Process.GetCurrentProcess().Id)
    Private pSqlPort, pWebPort As Integer
    Private ReadOnly pProcesses As New List(Of Process)

    Public ReadOnly Property RepoFolder As String
        Get
            Dim d As String = Path.GetDirectoryName(GetType(StandIns).Assembly.Location)
            Do Until Directory.Exists(Path.Combine(d, "stubs"))
                d = Path.GetDirectoryName(d)
            Loop
            Return d
        End Get
    End Property

    Public ReadOnly Property SqlServer As String
        Get
            If pSqlPort = 0 Then pSqlPort = Start("sqlserver", "SqlServerStub.exe", "{0} """ & Folder("sqldata") & """ " & SqlLogin & " " & SqlPassword)
            Return "127.0.0.1," & pSqlPort
        End Get
    End Property

    Public ReadOnly Property WebServer As String
        Get
            If pWebPort = 0 Then pWebPort = Start("webserver", "WebServerStub.exe", "{0} """ & Folder("webdata") & """")
            Return "127.0.0.1:" & pWebPort
        End Get
    End Property

    ''' <summary>A folder under the run's temporary folder, created when missing.</summary>
    Public Function Folder(ByVal name As String) As String
        Dim d As String = Path.Combine(Root, name)
        Directory.CreateDirectory(d)
        Return d
    End Function

    Public ReadOnly Property WebData As String
        Get
            Dim s As String = WebServer
            Return Folder("webdata")
        End Get
    End Property

    Private Function Start(ByVal stub As String, ByVal exe As String, ByVal args As String) As Integer
        Dim file As String = Directory.GetFiles(Path.Combine(RepoFolder, "stubs", stub, "bin"), exe, SearchOption.AllDirectories).
            OrderByDescending(Function(f) IO.File.GetLastWriteTime(f)).First()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & file & """ " & String.Format(args, port)) With {.UseShellExecute = False})
        pProcesses.Add(p)
        If pProcesses.Count = 1 Then AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() pProcesses.ForEach(Sub(x) If Not x.HasExited Then x.Kill())
        For i As Integer = 1 To 200
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return port
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Throw New Exception(stub & " stand-in did not start")
    End Function

    ''' <summary>Runs one statement in a database of the SQL Server stand-in; values as @p0, @p1 ...</summary>
    Public Function Sql(ByVal database As String, ByVal text As String, ParamArray values() As Object) As DataTable
        Using cn As New SqlConnection(String.Format("User ID={0};Password={1};Data Source={2};Initial catalog={3}", SqlLogin, SqlPassword, SqlServer, database))
            Dim cmd As New SqlCommand(text, cn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
            Next
            Dim t As New DataTable
            cn.Open()
            t.Load(cmd.ExecuteReader())
            Return t
        End Using
    End Function
End Module

''' <summary>
''' Answers the dialogs that the program opens while a test runs: each expected form type gets its
''' answer (fill the fields, set DialogResult) when it shows up among the open forms.
''' </summary>
Public Class Dialogs
    Implements IDisposable
    Private ReadOnly pTimer As New Timer With {.Interval = 50}
    Private ReadOnly pAnswers As New List(Of KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form)))
    Public ReadOnly Seen As New List(Of Form)

    Public Sub New()
        AddHandler pTimer.Tick, AddressOf Answer
        pTimer.Start()
    End Sub

    ''' <summary>The next form of type T gets the answer.</summary>
    Public Function Expect(Of T As Form)(ByVal answer As Action(Of T)) As Dialogs
        pAnswers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(Function(f) TypeOf f Is T, Sub(f) answer(CType(f, T))))
        Return Me
    End Function

    ''' <summary>The next message box is answered with the result given; its text is kept in Messages.</summary>
    Public Function ExpectMessage(ByVal result As DialogResult) As Dialogs
        pAnswers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.GetType().FullName.Contains("MessageBox"), Sub(f) f.DialogResult = result))
        Return Me
    End Function

    ''' <summary>The next file dialog (Mono's form of a FileDialog) is answered with the path given.</summary>
    Public Function ExpectFile(ByVal file As String) As Dialogs
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        pAnswers.Add(New KeyValuePair(Of Func(Of Form, Boolean), Action(Of Form))(
            Function(f) f.GetType().Name = "DialogForm",
            Sub(f)
                Dim fd As Object = f.GetType().GetField("owner", flags).GetValue(f)
                CType(GetType(FileDialog).GetField("fileNameComboBox", flags).GetValue(fd), ComboBox).Text = file
                CType(GetType(FileDialog).GetField("openSaveButton", flags).GetValue(fd), Button).PerformClick()
            End Sub))
        Return Me
    End Function

    Public ReadOnly Property Pending As Integer
        Get
            Return pAnswers.Count
        End Get
    End Property

    Private Sub Answer(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Visible OrElse Seen.Contains(f) Then Continue For
            Dim i As Integer = pAnswers.FindIndex(Function(x) x.Key(f))
            If i < 0 Then Continue For
            Dim a As Action(Of Form) = pAnswers(i).Value
            pAnswers.RemoveAt(i)
            Seen.Add(f)
            a(f)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        pTimer.Stop()
        pTimer.Dispose()
    End Sub
End Class

''' <summary>
''' A product database on the SQL Server stand-in with the rows that the licence would bring, a
''' config file that points the program at the stand-ins, and the main window opened over it.
''' </summary>
Public Class TestSite
    Public ReadOnly Name As String
    Public ReadOnly ConfigBase As String
    Public Doc As New Xml.XmlDocument
    Public Form As MainForm

    Public Sub New(ByVal prefix As String)
        Name = prefix & Guid.NewGuid().ToString("N").Substring(0, 6)
        Dim f As String = Folder(Name)
        ConfigBase = Path.Combine(f, "config")
        Sql("master", String.Format("CREATE DATABASE [{0}] ON (NAME={0}, FILENAME='{1}') LOG ON (NAME={0}_log, FILENAME='{2}')", Name, Path.Combine(f, Name & ".mdf"), Path.Combine(f, Name & "_log.ldf")))
        Doc.LoadXml("<CONFIG/>")
        Item("SQL", "ServerName") = SqlServer
        Item("SQL", "UserName") = SqlLogin
        Item("SQL", "Password") = CryptTools.Crypt(SqlPassword)
        Item("SQL", "DatabaseName") = Name
        Item("Install", "Status") = "Done"
        Item("Contact", "Consent") = "0"
        Item("AutoUpdate", "Interval") = "0"
        Item("General", "WebServer") = WebServer
        For Each p As String In {"Application", "Templates", "Database", "DatabaseExternal", "Batches", "Offline", "Source", "New"}
            Item("Paths", p) = Folder(Name & "/" & p)
        Next
    End Sub

    Public Property Item(ByVal element As String, ByVal attribute As String) As String
        Get
            Dim e As Xml.XmlElement = Doc.DocumentElement.SelectSingleNode(element)
            Return If(e Is Nothing, "", e.GetAttribute(attribute))
        End Get
        Set(ByVal value As String)
            Dim e As Xml.XmlElement = Doc.DocumentElement.SelectSingleNode(element)
            If e Is Nothing Then e = Doc.DocumentElement.AppendChild(Doc.CreateElement(element))
            e.SetAttribute(attribute, value)
        End Set
    End Property

    ''' <summary>
    ''' Creates the schema as the install wizard does, adds the site that the licence would bring and
    ''' opens the main window, which brings the schema up to date (the 2012.2.0 step is answered Yes).
    ''' </summary>
    Public Function WithSite(Optional ByVal siteId As Short = 1, Optional ByVal siteName As String = "Test") As TestSite
        Using cn As New SqlConnection(String.Format("User ID={0};Password={1};Data Source={2};Initial catalog={3}", SqlLogin, SqlPassword, SqlServer, Name))
            Tools.ExecuteBatch(cn, BridaTia.My.Resources.Resource.SqlDalroriaCreate, Name)
        End Using
        Sql(Name, "INSERT INTO Sites(SiteID,SiteName,Password,Active) VALUES (@p0,@p1,@p2,1)", siteId, siteName, "pwd")
        Using d As New Dialogs
            d.ExpectMessage(DialogResult.Yes)
            Open()
        End Using
        Return Me
    End Function

    ''' <summary>Writes the config and opens the main window over it.</summary>
    Public Function Open() As MainForm
        Doc.Save(ConfigBase & ".xml")
        Form = New MainForm(ConfigBase)
        Form.Show()
        Pump(300)
        Return Form
    End Function

    ''' <summary>
    ''' Changes the SQL server of the main window's config as the settings do (the server dialog,
    ''' answered OK with the login kept), then names this site's database again.
    ''' </summary>
    Public Sub SetSqlServer(ByVal server As String)
        Using d As New Dialogs
            d.Expect(Of frmSQLSetup)(Sub(f)
                                         f.txtSQLVersion.Text = "15.0.2000"
                                         f.DialogResult = DialogResult.OK
                                     End Sub)
            Form.Config.SqlServer = server
            Assert.Equal(0, d.Pending)
        End Using
        Form.Config.SetDbName(Name)
    End Sub

    Public Sub Close()
        If Form IsNot Nothing Then Form.Dispose()
        Form = Nothing
    End Sub

    ''' <summary>The text of the program's log pane.</summary>
    Public ReadOnly Property LogText As String
        Get
            Return Form.RichTextBox.Text
        End Get
    End Property

    ''' <summary>Selects the tree node with the given key path ("users", "root\cfg" ...).</summary>
    Public Function Node(ByVal text As String) As TreeNode
        Dim n As TreeNode = Form.TreeView.Nodes.Find(text, True).FirstOrDefault()
        If n Is Nothing Then n = AllNodes(Form.TreeView.Nodes).First(Function(x) CStr(x.Tag) = text OrElse x.Text = text)
        Form.TreeView.SelectedNode = n
        Pump(50)
        Return n
    End Function

    Private Iterator Function AllNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        For Each n As TreeNode In nodes
            Yield n
            For Each c As TreeNode In AllNodes(n.Nodes)
                Yield c
            Next
        Next
    End Function

    ''' <summary>
    ''' Clicks the toolbar or context button with the plug-in's tag and button tag. Background jobs'
    ''' events reach the UI thread through the WinForms context, as under Application.Run (xunit sets
    ''' its own context on the test thread, which would run them on the thread pool).
    ''' </summary>
    Public Sub Click(ByVal plugin As String, ByVal tag As String)
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Form.GetPlugin(plugin).HandleAction(BridaTia.Plugin.ActionTypes.StripButtonClick, tag)
        Pump(50)
    End Sub

    ''' <summary>Processes window messages for ms milliseconds, or until done gives True within them.</summary>
    Public Shared Sub Pump(ByVal ms As Integer, Optional ByVal done As Func(Of Boolean) = Nothing)
        Dim stopAt As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            If done IsNot Nothing AndAlso done() Then Return
            Threading.Thread.Sleep(10)
        Loop While Now < stopAt
    End Sub
End Class
