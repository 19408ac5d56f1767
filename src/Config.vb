' Holds the program's settings, read from and written to a ConfigDocument through
' Doc.Item(section, key), and shows most of them in a PropertyGrid by way of the Browsable and
' localized category, name and description attributes. Load runs first: it reads the database name
' and the database's version property, then loads the matching rows of the Sites table and picks
' one (with a dialog when several match), and finally records the .NET runtimes found in the
' registry. Server access goes through the SqlCommand property, which gives a fresh command on a
' fresh connection built from the cached connection string. Values read from the server (SQL
' version, compatibility level) are cached in fields until a change of server through the setup
' dialog clears them.
Imports Microsoft.Web.Services3.Security.Tokens
Imports Microsoft.Web.Services3.Design
Imports Microsoft.Win32
Imports Microsoft.Web.Services3

Imports System.Data.SqlClient
Imports System.ComponentModel
Imports System.Drawing.Design

Public Class Config

''' <summary>
''' Backing store for every persisted setting; property getters read it on each access, so nothing
''' here is cached except the fields below.
''' </summary>
Public Doc As ConfigDocument

''' <summary>
''' Owner window for the site and server dialogs; it may be Nothing, in which case the SqlServer
''' setter shows no dialog and changes nothing.
''' </summary>
Private pForm As MainForm
Private pLog As ILogWriter
''' <summary>
''' Cached connection string; an empty value makes SqlConectionString build it again on the next
''' read.
''' </summary>
Private _pSqlConn As SqlConnection
Private _pSqlConString As String

 ''' <summary>
 ''' Id of the site picked by LoadSqlSetting; stays 0 until then or when no site row matched.
 ''' </summary>
 Friend PSiteId As Integer

Private _pSitePwd As String
 Private _pSiteName As String

 Private _pDbName As String
''' <summary>
''' SQL Server version, Nothing until LoadSqlVersionIfNotSet succeeds; a failed load leaves it
''' Nothing so the next read retries.
''' </summary>
Private _pVersion As Version

''' <summary>
''' Zero means not yet read from sys.databases; the DefaultCompatibilityLevel getter treats 0 as the
''' signal to query the server.
''' </summary>
Private _pDefaultCompatibilityLevel As SqlCompatibilityLevel

''' <summary>
''' Text of the database's 'version' extended property, set by LoadDatabase and again by LoadSites.
''' </summary>
Friend PDbVersion As String

Private pInstalledFrameworks As String  '.NET naistalovane frameworky
Private pIsNET9Installed As Boolean 'evidence instalace Net framework 9.0

''' <summary>
''' Member values are the numeric levels that ALTER DATABASE ... SET COMPATIBILITY_LEVEL accepts, so
''' CInt of a member goes straight into that statement.
''' </summary>
Public Enum SqlCompatibilityLevel
	SQL_2008 = 100
	SQL_2012 = 110
	SQL_2014 = 120
	SQL_2016 = 130
	SQL_2017 = 140
	SQL_2019 = 150
	SQL_2022 = 160
End Enum

Public Enum Platforms
	x86
	x64
End Enum

''' <summary>
''' The numbers are enum ordinals only; the text stored in the settings ("07", "16", "22", "25") is
''' mapped by the DalroriaVersion property.
''' </summary>
Public Enum DalroriaVersions
	Dalroria25 = 0 '25
	Dalroria22 = 1 '22
	Dalroria16 = 2 '16
	Dalroria07 = 3 '07
End Enum

 ''' <summary>
 ''' Only builds the settings document and keeps the log and owner form; database name, site and
 ''' frameworks stay unset until Load is called.
 ''' </summary>
 Public Sub New(ByVal Log As ILogWriter, ByVal Form As MainForm, Optional ConfigName As String = "")
   MyBase.New()
   Doc = New ConfigDocument(ConfigName, Form)
   pLog = Log
   pForm = Form
 End Sub

 ''' <summary>
 ''' The site query needs a database name, so sites are loaded only when LoadDatabase found one; the
 ''' framework scan never depends on the database.
 ''' </summary>
 Public Sub Load(ByVal silent As Boolean)
   If LoadDatabase() Then LoadSqlSetting(silent)
   LoadFrameworks()
 End Sub

 ''' <summary>
 ''' Can be called again to re-pick a site; with an empty result list all three site fields become 0
 ''' or Nothing. Errors from the Sites query are not caught here.
 ''' </summary>
 Public Sub LoadSqlSetting(ByVal silent As Boolean)
   Dim info As SiteInfo = SelectSite(LoadSites(), silent)
   PSiteId = info.SiteId
   _pSitePwd = info.Pasword
   _pSiteName = info.SiteName
 End Sub

 ''' <summary>
 ''' Refreshes only the cached database name from the settings, with no server access.
 ''' </summary>
 Public Function LoadDatabaseName() As Boolean
   _pDbName = Doc.Item("SQL", "DatabaseName")
 End Function

 ''' <summary>
 ''' Returns False only when no database name is stored; once a name exists it returns True even if
 ''' the version query fails.
 ''' </summary>
 Private Function LoadDatabase() As Boolean
   _pDbName = Doc.Item("SQL", "DatabaseName")
   If _pDbName = "" Then Return False

   Dim cmd As SqlCommand = SqlCommand
   Try
     cmd.CommandText = "select value from sys.extended_properties where class=0 and name='version'"

     ' Any exception is swallowed, leaving PDbVersion as it was; LoadSites reads the same property
     ' again later.
     PDbVersion = cmd.ExecuteScalar()
   Catch ex As Exception
   Finally
     cmd.Connection.Close()
   End Try
   cmd = Nothing
   Return True
 End Function

 ''' <summary>
 ''' An empty or non-numeric SiteId setting, or one outside the Short range, selects every active
 ''' site; for example "12" gives WHERE SiteID=12, while "abc" gives WHERE Active=1.
 ''' </summary>
 Private Function LoadSites() As List(Of SiteInfo)
	Dim siteNumberString As String = Doc.Item("SQL", "SiteId")
	Dim siteNumber As Short
   Dim sqlCommandText As String

   If siteNumberString <> "" AndAlso Short.TryParse(siteNumberString, siteNumber) Then
     ' The id is formatted from the parsed Short, so only digits and a sign can reach the SQL
     ' text.
     sqlCommandText = String.Format("SELECT SiteID,SiteName,Password FROM Sites WHERE SiteID={0}", siteNumber)
   Else
     sqlCommandText = "SELECT SiteID,SiteName,Password FROM Sites WHERE Active=1"
   End If

   Dim sites As New List(Of SiteInfo)
   Dim cmd As SqlCommand = SqlCommand
   Try
     cmd.CommandText = sqlCommandText
     cmd.Connection.Open()
     ' Switches to the configured database on the open connection before the query runs.
     cmd.Connection.ChangeDatabase(_pDbName)

     Dim rdr As SqlDataReader = cmd.ExecuteReader()

     Do While rdr.Read()
       Dim info As New SiteInfo
       ' GetInt16 requires the SiteID column to come back as a 16-bit integer, matching
       ' SiteInfo.SiteId.
       info.SiteId = rdr.GetInt16(0)
       info.SiteName = rdr.GetString(1)
       info.Pasword = rdr.GetString(2)
       sites.Add(info)
     Loop

     ' The reader must be closed before the same command and connection run the version query
     ' below.
     rdr.Close()

     cmd.CommandText = "select value from sys.extended_properties where class=0 and name='version'"

     PDbVersion = cmd.ExecuteScalar()
   Finally
     cmd.Connection.Close()
   End Try
   Return sites
 End Function

''' <summary>
''' Fills the two framework fields: a "; "-joined list of runtime versions, "nothing" when the
''' registry key is absent, or the exception message if reading fails.
''' </summary>
Private Sub LoadFrameworks()     '.NET naistalovane frameworky
	pInstalledFrameworks = ""
	pIsNET9Installed = False
	Dim installedFrameworks As String = ""

	Try
		Dim keys As RegistryKey = Nothing
		' The Platform setting decides which architecture's subkey is read; both are looked up
		' under WOW6432Node.
		If Platform = Platforms.x86 Then
			keys = Registry.LocalMachine.OpenSubKey("SOFTWARE\WOW6432Node\dotnet\Setup\InstalledVersions\x86\sharedfx\Microsoft.NETCore.App")
		Else
			keys = Registry.LocalMachine.OpenSubKey("SOFTWARE\WOW6432Node\dotnet\Setup\InstalledVersions\x64\sharedfx\Microsoft.NETCore.App")
		End If

		If keys Is Nothing Then
			pInstalledFrameworks = "nothing"
			Exit Sub
		End If


		' Each value name under the key is one installed runtime version.
		Dim names() As String = keys.GetValueNames

		' Sorted as strings, so the list is in text order rather than numeric version order.
		System.Array.Sort(names)

		For Each s As String In names
			installedFrameworks &= s & "; "
			If s.StartsWith("9.") Then pIsNET9Installed = True
		Next
		keys.Close()
		' For names "8.0.1" and "9.0.0" the loop builds "8.0.1; 9.0.0; " and the two trims leave
		' "8.0.1; 9.0.0"; an empty key gives "".
		pInstalledFrameworks = installedFrameworks.TrimEnd(" "c).TrimEnd(";"c)
	Catch ex As Exception
		pInstalledFrameworks = ex.Message
	End Try
End Sub

 ''' <summary>
 ''' With silent set, or with exactly one site, the first entry is returned without a dialog. An
 ''' empty list (no active site, or a SiteId that matches no row) gives an empty site, id 0.
 ''' </summary>
 Private Function SelectSite(ByVal sites As List(Of SiteInfo), ByVal silent As Boolean) As SiteInfo
   If sites.Count = 0 Then Return New SiteInfo
   If silent OrElse sites.Count = 1 Then
     Return sites.Item(0)
   End If

   Dim frmSelect As New frmSelectDB

   frmSelect.Text = "Select site"
   frmSelect.ComboBox1.DisplayMember = "SiteName"

   For Each info As SiteInfo In sites
     frmSelect.ComboBox1.Items.Add(info)
   Next
   frmSelect.ComboBox1.SelectedIndex = 0
   ' The dialog result is not checked; whatever item is selected when the dialog closes is
   ' returned, starting from the first site.
   frmSelect.ShowDialog(pForm)

   Return DirectCast(frmSelect.ComboBox1.SelectedItem, SiteInfo)
 End Function

 Public Sub SaveContact()
   ' The service URL is built from WebServer over plain http.
   Dim pProject As New Dalroria.ProjectServiceWse
   pProject.Url = "http://" & WebServer & "/Xml/ProjectService.asmx"
   ' The password is sent hashed in a WS-Security username token; credential and policy are set on
   ' the proxy before the call that uses them.
   Dim tok As New UsernameToken("<service-user>", "<service-password>", PasswordOption.SendHashed)
   pProject.SetClientCredential(Of UsernameToken)(tok)
   pProject.SetPolicy(New Policy(New UsernameOverTransportAssertion))
   ' Sends the site picked at load time together with the contact fields as they are now stored.
   pProject.SaveContact2(SiteId, ContactName, ContactPhone, ContactEmail, ContactConsent)
 End Sub

#Region "DB config"

 ''' <summary>
 ''' Built on first use and then cached. A change of server or login in the settings clears the
 ''' cache. An empty SQL user means Windows authentication.
 ''' </summary>
 <Browsable(False)> Public ReadOnly Property SqlConectionString() As String
   Get
     ' Setting SqlUser or SqlPassword alone does not clear the cache; only the SqlServer dialog
     ' path and an empty field cause a rebuild.
     If _pSqlConString = "" Then
       If SqlServer = "" Then Throw New Exception("Nedefinovaný parametr SQL Server")
       ' DatabaseName reads the cached field, so this throws until Load or SetDbName has set a
       ' name.
       If DatabaseName = "" Then Throw New Exception("Nedefinovaný parametr Database Name")

       If SqlUser = "" Then
         ' For server "srv", database "db" and the default timeout this gives "Integrated
         ' Security=SSPI;Data Source=srv;Initial catalog=db;Connection Timeout=30".
         _pSqlConString = String.Format("Integrated Security=SSPI;Data Source={0};Initial catalog={1};Connection Timeout={2}", SqlServer, DatabaseName, SqlTimeOut)
       Else
         _pSqlConString = String.Format("User ID={0};Password={1};Data Source={2};Initial catalog={3};Connection Timeout={4}", SqlUser, SqlPassword, SqlServer, DatabaseName, SqlTimeOut)
       End If
     End If
     Return _pSqlConString

   End Get
 End Property

 <Browsable(False)> Public ReadOnly Property SqlConnection() As SqlConnection
   Get
     ' Each read creates a new, unopened connection; the caller is responsible for opening and
     ' closing it.
     Return New SqlConnection(SqlConectionString)
   End Get
 End Property

 ''' <summary>
 ''' Every read makes a new command on its own new connection, so callers keep the returned command
 ''' in a variable to close that same connection in their Finally block.
 ''' </summary>
 <Browsable(False)> Public ReadOnly Property SqlCommand() As SqlCommand
   Get
     Dim cmd As New SqlCommand
     ' SqlTimeOut is a string and is converted implicitly to the command's integer timeout.
     cmd.Connection = SqlConnection
     cmd.CommandTimeout = SqlTimeOut
     Return cmd
   End Get
 End Property

 <Browsable(False)> Public Property InputPassword() As String
   Get
     ' Stored encrypted by CryptTools; the getter and setter are the only places that convert.
     Return CryptTools.DeCrypt(Doc.Item("General", "InputPassword"))
   End Get
   Set(ByVal value As String)
     Doc.Item("General", "InputPassword") = CryptTools.Crypt(value)
   End Set
 End Property
#End Region

#Region "ToolsOptions"

 <LocalizedCategory(1), LocalizedDisplayName(1, 1), LocalizedDescription(1, 1)> Public ReadOnly Property WebServer() As String
   Get
     ' The If operator falls back to the default host only when the stored value is Nothing; an
     ' empty string is returned unchanged.
     Return If(Doc.Item("General", "WebServer"), "service.example")
   End Get
 End Property

 <Browsable(False)> Public ReadOnly Property SiteId() As Integer
   Get
     Return PSiteId
   End Get
 End Property

 <LocalizedCategory(1), LocalizedDisplayName(1, 2), LocalizedDescription(1, 2)> Public ReadOnly Property SiteName() As String
   Get
     ' Shown as "id - name"; before a site is loaded this gives "0 - ".
     Return String.Format("{0} - {1}", PSiteId, _pSiteName)
   End Get
 End Property

 <LocalizedCategory(1), LocalizedDisplayName(1, 3), LocalizedDescription(1, 3), PasswordPropertyText(True)> Public ReadOnly Property SitePwd() As String
   Get
     Return _pSitePwd
   End Get
 End Property

 <LocalizedCategory(1), LocalizedDisplayName(1, 4), LocalizedDescription(1, 4)> Public ReadOnly Property ApiVersion() As String
   Get
     ' Only Dalroria25 maps to "2025"; every other version uses "2022".
     Return If(DalroriaVersion = DalroriaVersions.Dalroria25, "2025", "2022")
   End Get
 End Property

 <LocalizedCategory(2), LocalizedDisplayName(2, 1), LocalizedDescription(2, 1)> Public Property SqlServer() As String
   Get
     Return Doc.Item("SQL", "ServerName")
   End Get
   Set(ByVal value As String)
     ' With no server stored yet the value is written directly, with no dialog and no cache reset.
     If Doc.Item("SQL", "ServerName") = "" Then
       Doc.Item("SQL", "ServerName") = value
     Else
       ' Assigning the same server again is ignored, so re-selecting the object in the grid does
       ' not reopen the dialog.
       If value = Doc.Item("SQL", "ServerName") Then Exit Property
       Dim form As New frmSQLSetup
       ' The dialog starts from the new server name and the current login; whatever server the
       ' user confirms is what gets stored.
       form.txtSQLServer.Text = value
       If SqlUser = "" Then
         form.rbtIntegrated.Checked = True
       Else
         form.rbtIntegrated.Checked = False
         form.txtSQLLogin.Text = SqlUser
         form.txtSQLPassword.Text = SqlPassword
       End If
       If pForm IsNot Nothing AndAlso form.ShowDialog(pForm) = Windows.Forms.DialogResult.OK Then
         Doc.Item("SQL", "ServerName") = form.txtSQLServer.Text
         SqlUser = form.txtSQLLogin.Text
         SqlPassword = form.txtSQLPassword.Text
         ' A new server invalidates everything derived from the old one: the connection string,
         ' the SQL version and the database name.
         _pSqlConString = ""
         ' New Version throws if the dialog's version text is not a valid version string.
         _pVersion = New Version(form.txtSQLVersion.Text)
         ' Only the cached name is cleared, not the stored setting, so DatabaseName stays empty
         ' and SqlConectionString throws until SetDbName or a new Load runs.
         _pDbName = ""
         ' Reassigning the selected object makes the grid re-read every property with the new
         ' values.
         pForm.PropertyGrid.SelectedObject = Me
       End If
       form = Nothing
     End If

   End Set
 End Property

 ''' <summary>
 ''' Read-only in the grid; it is changed through the SqlServer dialog.
 ''' </summary>
 <LocalizedCategory(2), LocalizedDisplayName(2, 2), LocalizedDescription(2, 2), [ReadOnly](True)> Public Property SqlUser() As String
   Get
     Return Doc.Item("SQL", "UserName")
   End Get
   Set(ByVal Value As String)
     Doc.Item("SQL", "UserName") = Value
   End Set
 End Property

 <LocalizedCategory(2), LocalizedDisplayName(2, 3), LocalizedDescription(2, 3), PasswordPropertyText(True), [ReadOnly](True)> Public Property SqlPassword() As String
   Get
     Return CryptTools.DeCrypt(Doc.Item("SQL", "Password"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("SQL", "Password") = CryptTools.Crypt(Value)
   End Set
 End Property

 <Browsable(False)> Public ReadOnly Property SqlVersion() As Version
   Get
     ' The first read queries the server; later reads use the cached value.
     LoadSqlVersionIfNotSet()
     Return _pVersion
   End Get
 End Property

 Private Sub LoadSqlVersionIfNotSet()
   ' No query is made when no server is configured, so the version stays Nothing.
   If _pVersion Is Nothing AndAlso SqlServer <> "" Then
     Dim cmd As SqlCommand = SqlCommand

     Try
       cmd.CommandType = CommandType.StoredProcedure
       cmd.CommandText = "xp_msver"
       cmd.Connection.Open()
       ' xp_msver is run in master regardless of the database in the connection string.
       cmd.Connection.ChangeDatabase("master")

       Dim rdr As SqlDataReader = cmd.ExecuteReader()

       rdr.Read()
       ' Two reads land on xp_msver's second row, ProductVersion, whose fourth column holds text
       ' such as "15.0.2000.5".
       rdr.Read()

       _pVersion = New Version(rdr.GetString(3))
       rdr.Close()
     Catch ex As Exception
       ' The failure is only logged, and _pVersion stays Nothing so a later read tries again.
       pLog.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, False)
     Finally
       cmd.Connection.Close()
     End Try
     cmd = Nothing
   End If
 End Sub

 <Browsable(False)> Public ReadOnly Property SqlVersionYear() As Short
   Get
     LoadSqlVersionIfNotSet()

     If _pVersion Is Nothing Then
       Return 0
     Else
       ' The major version times ten matches the compatibility-level numbers: major 15 gives 150,
       ' which the same mapping turns into 2019.
       Return Tools.GetSqlVersion(10 * _pVersion.Major)
     End If
   End Get
 End Property

 <LocalizedCategory(2), LocalizedDisplayName(2, 4), LocalizedDescription(2, 4)> Public ReadOnly Property SqlVersionDesc() As String
   Get
     LoadSqlVersionIfNotSet()
     ' Reads as "SQL 2019 (15.0.2000.5)" when loaded; with no version it reads "SQL 0 ()".
     Return String.Format("SQL {0} ({1})", SqlVersionYear, _pVersion)
   End Get
 End Property

 <LocalizedCategory(2), LocalizedDisplayName(2, 5), LocalizedDescription(2, 5)> Public Property DefaultCompatibilityLevel() As SqlCompatibilityLevel
   Get
     If _pDefaultCompatibilityLevel = 0 Then
       ' Refreshes the cached database name from the settings as a side effect before querying.
       _pDbName = Doc.Item("SQL", "DatabaseName")

       ' Without a database name the getter returns the unloaded value 0.
       If _pDbName = "" Then Exit Property

       Dim cmd As SqlCommand = SqlCommand

       Try
         cmd.CommandText = "select compatibility_level from sys.databases where name=@name"
         ' The name is passed as a parameter rather than formatted into the SQL text.
         cmd.Parameters.AddWithValue("@name", _pDbName)
         cmd.Connection.Open()
         cmd.Connection.ChangeDatabase("master")
         Dim rdr As SqlDataReader = cmd.ExecuteReader()
         If rdr.Read Then
           _pDefaultCompatibilityLevel = CType(rdr.GetValue(0), SqlCompatibilityLevel)
         End If
         rdr.Close()
       Catch ex As Exception
       Finally
         cmd.Connection.Close()
       End Try
       cmd = Nothing
     End If
     Return _pDefaultCompatibilityLevel
   End Get
   Set(ByVal value As SqlCompatibilityLevel)
     ' With no database name, nothing is sent to the server and only the cached level changes.
     If _pDbName <> "" Then
       Dim cmd As SqlCommand = SqlCommand

       Try
         ' Closing brackets are doubled so the name stays inside its brackets: a database "a]b"
         ' becomes [a]]b]; the level goes in as its number, for example 150.
         cmd.CommandText = String.Format("ALTER DATABASE [{0}] SET COMPATIBILITY_LEVEL = {1}", _pDbName.Replace("]", "]]"), CInt(value))
         cmd.Connection.Open()
         cmd.Connection.ChangeDatabase("master")
         cmd.ExecuteNonQuery()
       Catch ex As Exception
         Throw
       Finally
         cmd.Connection.Close()
       End Try
       cmd = Nothing
     End If
     ' A failed ALTER is thrown above, so the stored value changes only when it succeeds.
     _pDefaultCompatibilityLevel = value
   End Set
 End Property

 <Browsable(False)> Public ReadOnly Property DefaultCompatibilityLevelYear() As Integer
   Get
     ' 150 gives 2019. A level not loaded (0) or with no named member, such as 90, gives 0.
     Return Tools.GetSqlVersion(Me.DefaultCompatibilityLevel)
   End Get
 End Property

 <LocalizedCategory(2), LocalizedDisplayName(2, 6), LocalizedDescription(2, 6)> Public ReadOnly Property DatabaseName() As String
   Get
     Return _pDbName
   End Get
 End Property

 ''' <summary>
 ''' Updates the stored setting and the cached name together; the cached connection string is not
 ''' cleared.
 ''' </summary>
 Public Sub SetDbName(ByVal value As String)
   Doc.Item("SQL", "DatabaseName") = value
   _pDbName = value
 End Sub

 <LocalizedCategory(2), LocalizedDisplayName(2, 7), LocalizedDescription(2, 7)> Public ReadOnly Property DbVersion() As String
   Get
     ' Filled from the database's 'version' extended property by Load; Nothing before that.
     Return PDbVersion
   End Get
 End Property

 <LocalizedCategory(2), LocalizedDisplayName(2, 8), LocalizedDescription(2, 8)> Public Property SqlTimeOut() As String
   Get
     ' Val reads the leading number of the text, so "45s" gives 45, while "abc" or an empty value
     ' gives 0.
     Dim i As Integer = CInt(Val(Doc.Item("SQL", "TimeOut")))
     ' A stored 0 or an empty value means the 30-second default.
     If i = 0 Then i = 30
     Return CStr(i)
   End Get
   Set(ByVal Value As String)
     Doc.Item("SQL", "TimeOut") = Value
   End Set
 End Property

 <LocalizedCategory(3), LocalizedDisplayName(3, 1), LocalizedDescription(3, 1)> Public Property DalroriaVersion() As DalroriaVersions
   Get
     Dim version As String = Doc.Item("Excel", "Version")

     ' Both "15" and "16" map to Dalroria16. A missing or unknown value gives Dalroria25.
     Select Case version
       Case "07"
         Return DalroriaVersions.Dalroria07

       Case "15"
         Return DalroriaVersions.Dalroria16

       Case "16"
         Return DalroriaVersions.Dalroria16

       Case "22"
         Return DalroriaVersions.Dalroria22

			Case "25"
				Return DalroriaVersions.Dalroria25

			Case Else
				Return DalroriaVersions.Dalroria25
     End Select

   End Get
   Set(ByVal Value As DalroriaVersions)

     ' Every member has its own code, so a value written here reads back as the same member.
     Select Case Value
       Case DalroriaVersions.Dalroria07
         Doc.Item("Excel", "Version") = "07"

       Case DalroriaVersions.Dalroria16
         Doc.Item("Excel", "Version") = "16"

       Case DalroriaVersions.Dalroria22
         Doc.Item("Excel", "Version") = "22"

			Case DalroriaVersions.Dalroria25
				Doc.Item("Excel", "Version") = "25"

		End Select
   End Set
 End Property

<Browsable(False)>
Public ReadOnly Property ForcePigmatic22() As Boolean
	Get
		' Reading SqlVersion may query the server; the result is True only for a server with major
		' version 14 or higher combined with Dalroria22 or Dalroria25.
		Return SqlVersion IsNot Nothing AndAlso SqlVersion.Major >= 14 AndAlso (DalroriaVersion = DalroriaVersions.Dalroria22 Or DalroriaVersion = DalroriaVersions.Dalroria25)
	End Get
End Property

 <LocalizedCategory(3), LocalizedDisplayName(3, 2), LocalizedDescription(3, 2)> Public Property Platform() As Platforms
   Get
     Dim platformName As String = Doc.Item("Excel", "Platform")

     Select Case platformName
       Case "x86"
         Return Platforms.x86

       Case "x64"
         Return Platforms.x64

       Case Else
         ' An unset platform defaults to x64 for Dalroria25 and to x86 for every other version.
         If DalroriaVersion = DalroriaVersions.Dalroria25 Then Return Platforms.x64
         Return Platforms.x86

     End Select

   End Get
   Set(ByVal Value As Platforms)

     ' The enum name is stored as text so that the getter's Select Case matches it.
     Select Case Value
       Case Platforms.x86
         Doc.Item("Excel", "Platform") = "x86"

       Case Platforms.x64
         Doc.Item("Excel", "Platform") = "x64"
     End Select
   End Set
 End Property

 <LocalizedCategory(3), LocalizedDisplayName(3, 3), LocalizedDescription(3, 3)> Public Property DefaultLanguage() As LngTools.Languages
   Get
     ' An empty or unrecognised stored code falls back to Cz.
     Return LngTools.Parse(Doc.Item("Language", "Code"), LngTools.Languages.Cz)
   End Get
   Set(ByVal Value As LngTools.Languages)
     Doc.Item("Language", "Code") = Value.ToString
     ' Applies the new language's culture as soon as it is assigned, in addition to storing it.
     LngTools.ApplyCulture(Value)
   End Set
 End Property
#End Region

#Region "Paths"

 ''' <summary>
 ''' Every path getter returns its value with one trailing backslash removed by FixPath.
 ''' </summary>
 <LocalizedCategory(4), LocalizedDisplayName(4, 1), LocalizedDescription(4, 1), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property ApplicationPath() As String
   Get
     Return FixPath(Doc.Item("Paths", "Application"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "Application") = Value
   End Set
 End Property

 <LocalizedCategory(4), LocalizedDisplayName(4, 2), LocalizedDescription(4, 2), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property TemplatePath() As String
   Get
     Return FixPath(Doc.Item("Paths", "Templates"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "Templates") = Value
   End Set
 End Property

 <LocalizedCategory(4), LocalizedDisplayName(4, 3), LocalizedDescription(4, 3), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property DatabasePath() As String
   Get
     Return FixPath(Doc.Item("Paths", "Database"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "Database") = Value
   End Set
 End Property

 <LocalizedCategory(4), LocalizedDisplayName(4, 4), LocalizedDescription(4, 4), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property DatabaseExternalPath() As String
   Get
     Return FixPath(Doc.Item("Paths", "DatabaseExternal"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "DatabaseExternal") = Value
   End Set
 End Property

 <LocalizedCategory(4), LocalizedDisplayName(4, 5), LocalizedDescription(4, 5), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property BatchesPath() As String
   Get
     Return FixPath(Doc.Item("Paths", "Batches"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "Batches") = Value
   End Set
 End Property

 <LocalizedCategory(4), LocalizedDisplayName(4, 6), LocalizedDescription(4, 6), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property OfflineFiles() As String
   Get
     Return FixPath(Doc.Item("Paths", "Offline"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "Offline") = Value
   End Set
 End Property

 <LocalizedCategory(4), LocalizedDisplayName(4, 7), LocalizedDescription(4, 7), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property SourceFiles() As String
   Get
     Return FixPath(Doc.Item("Paths", "Source"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "Source") = Value
   End Set
 End Property

 <LocalizedCategory(4), LocalizedDisplayName(4, 8), LocalizedDescription(4, 8), Editor("BridaTia.FolderEditor", GetType(UITypeEditor))> Public Property NewFiles() As String
   Get
     Return FixPath(Doc.Item("Paths", "New"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("Paths", "New") = Value
   End Set
 End Property

 ''' <summary>
 ''' Removes exactly one trailing backslash: "C:\Data\" gives "C:\Data", "C:\" gives "C:", and
 ''' Nothing or "" gives "".
 ''' </summary>
 Private Function FixPath(ByVal path As String) As String
   If String.IsNullOrEmpty(path) Then Return String.Empty
   If path.EndsWith("\") Then Return Left(path, Len(path) - 1)
   Return path
 End Function

#End Region

#Region "Update and Batches"

 <LocalizedCategory(5), LocalizedDisplayName(5, 1), LocalizedDescription(5, 1)> Public Property DownloadFiles() As Boolean
   Get
     ' Only the exact text "1" counts as True; an unset value is False.
     Return (Doc.Item("Security", "DownloadFiles") = "1")
   End Get
   Set(ByVal Value As Boolean)
     Doc.Item("Security", "DownloadFiles") = IIf(Value, "1", "0")
   End Set
 End Property

 <LocalizedCategory(5), LocalizedDisplayName(5, 2), LocalizedDescription(5, 2)> Public Property BatchLimit() As Integer
   Get
     Dim limit As String = Doc.Item("Security", "BatchLimit")
     ' Non-numeric or unset text gives 5; numeric text with a fraction is rounded by CInt, so
     ' "3.7" gives 4.
     If IsNumeric(limit) Then
       Return CInt(limit)
     Else
       Return 5
     End If
   End Get
   Set(ByVal Value As Integer)
     Doc.Item("Security", "BatchLimit") = CStr(Value)
   End Set
 End Property

 <LocalizedCategory(5), LocalizedDisplayName(5, 3), LocalizedDescription(5, 3)> Public Property AutoUpdateInterval() As Integer
   Get
     Dim val As String = Doc.Item("AutoUpdate", "Interval")
     ' Non-numeric or unset text gives 10.
     If IsNumeric(val) Then
       Return CInt(val)
     Else
       Return 10
     End If
   End Get
   Set(ByVal Value As Integer)
     Doc.Item("AutoUpdate", "Interval") = CStr(Value)
   End Set
 End Property

 <LocalizedCategory(5), LocalizedDisplayName(5, 4), LocalizedDescription(5, 4)> Public Property AutoUpdateNextCheck() As Date
   Get
     Dim val As String = Doc.Item("AutoUpdate", "NextCheck")
     If val = "" Then
       Return Today
     Else
       ' Expects year-month-day, as written by the setter; a value with a number of parts other
       ' than three gives Today, while non-numeric parts or an impossible date throw.
       Dim items() As String = val.Split("-"c)
       If items.Length = 3 Then
         Return New Date(CInt(items(0)), CInt(items(1)), CInt(items(2)))
       Else
         Return Today
       End If
     End If
   End Get
   Set(ByVal Value As Date)
     Doc.Item("AutoUpdate", "NextCheck") = Value.ToString("yyyy-MM-dd")
	End Set
End Property

<LocalizedCategory(5), LocalizedDisplayName(5, 5)>
Public Property DownloadAllPlatforms() As Boolean
	Get
		' Val compares the number, so "1" and "1.0" both count as True.
		Return Val(Doc.Item("Excel", "AllPlatforms")) = 1
	End Get
	Set(ByVal Value As Boolean)
		Doc.Item("Excel", "AllPlatforms") = IIf(Value, "1", "0")
	End Set
End Property

 <LocalizedCategory(5), LocalizedDisplayName(5, 6), LocalizedDescription(5, 6)> Public ReadOnly Property CurrentBuild() As Integer
   Get
     ' Shows the stored build number in the grid, where AutoUpdateCurrentBuild itself is hidden.
     Return AutoUpdateCurrentBuild
   End Get
 End Property

 <LocalizedCategory(5), LocalizedDisplayName(5, 7), LocalizedDescription(5, 7)> Public ReadOnly Property ConfigFile() As String
   Get
     Return Doc.ConfigFile
   End Get
 End Property

 <LocalizedCategory(5), LocalizedDisplayName(5, 8), LocalizedDescription(5, 8)> Public ReadOnly Property InstalledFrameworks() As String
   Get
     Return pInstalledFrameworks
   End Get
 End Property

 <Browsable(False)> Public ReadOnly Property IsNET9Installed() As Boolean
   Get
     Return pIsNET9Installed
   End Get
 End Property

#End Region

 <Browsable(False)> Public Property AutoUpdateCurrentBuild() As Integer
   Get
     Dim val As String = Doc.Item("AutoUpdate", "CurrentBuild")
     ' An unset or non-numeric value gives 113.
     If IsNumeric(val) Then
       Return CInt(val)
     Else
       Return 113
     End If
   End Get
   Set(ByVal Value As Integer)
     Doc.Item("AutoUpdate", "CurrentBuild") = CStr(Value)
   End Set
 End Property

#Region "ProjectService"

 <LocalizedCategory(6), LocalizedDisplayName(6, 1), LocalizedDescription(6, 1)> Public Property ProjectServiceEnabled() As Boolean
   Get
     Return (Doc.Item("ProjectService", "Enabled") = "1")
   End Get
   Set(ByVal Value As Boolean)
     Doc.Item("ProjectService", "Enabled") = IIf(Value, "1", "0")
   End Set
 End Property

 <LocalizedCategory(6), LocalizedDisplayName(6, 2), LocalizedDescription(6, 2)> Public Property ProjectServiceLogin() As String
   Get
     Return Doc.Item("ProjectService", "Login")
   End Get
   Set(ByVal Value As String)
     Doc.Item("ProjectService", "Login") = Value
   End Set
 End Property

 <LocalizedCategory(6), LocalizedDisplayName(6, 3), LocalizedDescription(6, 3), PasswordPropertyText(True)> Public Property ProjectServicePassword() As String
   Get
     ' Stored encrypted by CryptTools, the same way as the SQL password.
     Return CryptTools.DeCrypt(Doc.Item("ProjectService", "Password"))
   End Get
   Set(ByVal Value As String)
     Doc.Item("ProjectService", "Password") = CryptTools.Crypt(Value)
   End Set
 End Property

 <LocalizedCategory(6), LocalizedDisplayName(6, 4), LocalizedDescription(6, 4)> Public Property ProjectServiceDefaultProject() As String
   Get
     Return Doc.Item("ProjectService", "DefaultProject")
   End Get
   Set(ByVal Value As String)
     Doc.Item("ProjectService", "DefaultProject") = Value
   End Set
 End Property

#End Region

#Region "Contact"

 <LocalizedCategory(7), LocalizedDisplayName(7, 1)> Public Property ContactName() As String
   Get
     Return Doc.Item("Contact", "Name")
   End Get
   Set(ByVal Value As String)
     Doc.Item("Contact", "Name") = Value
   End Set
 End Property

 <LocalizedCategory(7), LocalizedDisplayName(7, 2)> Public Property ContactEmail() As String
   Get
     Return Doc.Item("Contact", "Email")
   End Get
   Set(ByVal Value As String)
     Doc.Item("Contact", "Email") = Value
   End Set
 End Property

 <LocalizedCategory(7), LocalizedDisplayName(7, 3)> Public Property ContactPhone() As String
	Get
		Return Doc.Item("Contact", "Phone")
	End Get
	Set(ByVal Value As String)
		Doc.Item("Contact", "Phone") = Value
	End Set
End Property

 <LocalizedCategory(7), LocalizedDisplayName(7, 4), LocalizedDescription(7, 4)> Public Property ContactConsent() As Boolean
   Get
     ' Compared through Val, so any text whose leading number is 1 means consent.
     Return Val(Doc.Item("Contact", "Consent")) = 1
   End Get
   Set(ByVal Value As Boolean)
     Doc.Item("Contact", "Consent") = IIf(Value, "1", "0")
   End Set
 End Property

<Browsable(False)>
Public ReadOnly Property IsContactConsentSet() As Boolean
	Get
		' Distinguishes consent never answered (empty) from an explicit "0", which ContactConsent
		' alone would also report as False.
		Return Doc.Item("Contact", "Consent") <> ""
	End Get
End Property

<Browsable(False)>
Public ReadOnly Property IsContactSet() As Boolean
	Get
		' True as soon as any one of name, phone or email is filled in.
		Return Not (String.IsNullOrEmpty(ContactName) AndAlso String.IsNullOrEmpty(ContactPhone) AndAlso String.IsNullOrEmpty(ContactEmail))
	End Get
End Property

#End Region

#Region "Other"

 <Browsable(False)> Public ReadOnly Property ShowUploader() As Boolean
   Get
     ' The first read writes the default "1" into the settings, so reading this property can
     ' change the document; any value other than "1" means False.
     Dim i As String = Doc.Item("Security", "Uploader")
     If i = "" Then
       Doc.Item("Security", "Uploader") = "1"
       i = "1"
     End If
     Return (i = "1")
   End Get
 End Property

 <Browsable(False)> Public Property InstallStatus() As String
   Get
     Return Doc.Item("Install", "Status")
   End Get
   Set(ByVal Value As String)
     Doc.Item("Install", "Status") = Value
   End Set
 End Property

<Browsable(False)>
Public Property PredefinedSiteId() As Integer
	Get
		' Same key that LoadSites reads, so setting it restricts the next load to that one site.
		' Convert.ToInt32 gives 0 for Nothing and throws for empty or non-numeric text.
		Return Convert.ToInt32(Doc.Item("SQL", "SiteId"))
	End Get
	Set(value As Integer)
		Doc.Item("SQL", "SiteId") = value.ToString()
	End Set
End Property

#End Region

''' <summary>
''' One row of the Sites table; a new instance, as returned for an empty list, has id 0 and Nothing
''' for both strings.
''' </summary>
Private Class SiteInfo
	Property SiteId() As Short
	Property SiteName() As String
	Property Pasword() As String
End Class
End Class
