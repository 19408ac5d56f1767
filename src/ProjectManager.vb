' Logs into a SOAP project service, downloads the project's catalogue of spreadsheet templates,
' SQL scripts and other files as XML, and shows it as a folder tree plus a list view whose rows
' compare each local copy with the server copy. For each listed folder a handler object is
' configured once and then fed one catalogue node at a time through SourceNode and CreateItem.
' OnAction routes toolbar clicks to service calls (check-out, commit, uncheck, flag, remove,
' build), to SynchronizeFiles for downloads and clean-up, and to SQL Server for scripts and tSQLt
' tests. Login and LoadFiles must fill pCurrentApp, pCurrentVer and pFiles before folders, rows or
' synchronisation can be produced.
Imports BridaTia.Dalroria
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Security.Cryptography

''' <summary>
''' The plugin keeps one cached service proxy, one downloaded catalogue in pFiles and one set of
''' current project fields, so every action works on the project chosen by the latest Login and the
''' tree path stored by the latest Activate or ShowFiles.
''' </summary>
Public Class ProjectManager
    Inherits Plugin

#Region "Declare variables"
    ''' <summary>
    ''' Base for the three row builders. CreateHeader adds the subclass columns and then nine shared
    ''' ones, while CreateItem adds the item text, the subclass subitems and then the shared
    ''' subitems in the same order, so each header a subclass adds after its first needs exactly one
    ''' subitem from CreateSubItems. Callers set pLocalPath, pLogin and pBuild, call CreateHeader
    ''' once, and then assign SourceNode before each CreateItem.
    ''' </summary>
    Private MustInherit Class UniversalHandler

        ''' <summary>
        ''' List view that receives both the columns and the rows; fixed by the constructor.
        ''' </summary>
        Friend pLW As ListView
        ''' <summary>
        ''' Compared with the lower-cased CheckOwner attribute to choose the row icon, so it has to
        ''' be lower case too; ShowFiles passes pCurrentLogin, which ProjectService stores
        ''' lower-cased.
        ''' </summary>
        Friend pLogin As String
        ''' <summary>
        ''' Folder that the subclasses' LocalPath properties build on; its meaning differs per
        ''' handler kind (project root, a database's Scripts folder, or the Files folder).
        ''' </summary>
        Friend pLocalPath As String
        ''' <summary>
        ''' Build number as text, converted with CDbl in CreateItem; a value below 1 lets the
        ''' Enabled attribute grey rows out, so it must hold a number whenever CreateItem runs.
        ''' </summary>
        Friend pBuild As String
        Private pSourceNode As XmlNode

        ''' <summary>
        ''' Adds the subitems that sit between the item text and the shared FileState subitem; it
        ''' must add one per column CreateSubHeader adds after its first.
        ''' </summary>
        Friend MustOverride Sub CreateSubItems(I As ListViewItem)
        Friend MustOverride Sub CreateSubHeader()

        Sub New(ListView As ListView)
            pLW = ListView
        End Sub

        ''' <summary>
        ''' Reading the property before a node was assigned throws NullReferenceException rather
        ''' than returning Nothing, and every attribute-reading property below goes through it.
        ''' </summary>
        Property SourceNode As XmlNode
            Get
                If pSourceNode IsNot Nothing Then
                    Return pSourceNode
                Else
                    Throw New NullReferenceException("SourceNode not set")
                End If
            End Get
            Set(ByVal Value As XmlNode)
                pSourceNode = Value
            End Set
        End Property

        Public MustOverride ReadOnly Property DisplayName As String

        Public MustOverride ReadOnly Property FileName As String

        Public MustOverride ReadOnly Property FilePath As String

        Public MustOverride ReadOnly Property LocalPath As String

        ''' <summary>
        ''' Returns the FileUID attribute without the part up to and including its first slash, e.g.
        ''' "a/b/c" becomes "b/c"; an attribute with no slash comes back unchanged and a missing one
        ''' as "", which FileState reports as an upload error. This value is the row key and what
        ''' the service receives for check, uncheck, flag and remove.
        ''' </summary>
        ReadOnly Property FileUID As String
            Get
                Dim UID As String = GetAttributeValue("FileUID", "")
                Dim pos As Int16 = UID.IndexOf("/")
                If pos >= 0 Then
                    UID = UID.Substring(pos + 1)
                End If
                Return UID
            End Get
        End Property

        ''' <summary>
        ''' Unlike FileUID this keeps the full attribute, prefix included, and appends ".zip", e.g.
        ''' "a/b" gives "a/b.zip"; SynchronizeFiles passes it to UpdateFile as the file to download.
        ''' </summary>
        ReadOnly Property FileSource As String
            Get
                Return GetAttributeValue("FileUID", "") & ".zip"
            End Get
        End Property

        ''' <summary>
        ''' Raw FileNameUID attribute; CreateItem keeps it in the FileName subitem's Tag, where
        ''' Commit parses it as a Guid and ViewHistory puts it into the history query.
        ''' </summary>
        ReadOnly Property FileNameUID As String
            Get
                Return GetAttributeValue("FileNameUID", "")
            End Get
        End Property

        ''' <summary>
        ''' Keeps only the text after the last dot, e.g. "1.2.345" gives "345"; text without a dot
        ''' is returned whole. CreateItem converts the result to an Integer, so it must be numeric
        ''' there.
        ''' </summary>
        ReadOnly Property Version As String
            Get
                Dim aVersion As String = GetAttributeValue("Version", "")
                If aVersion.Contains(".") Then
                    aVersion = aVersion.Substring(1 + aVersion.LastIndexOf("."))
                End If
                Return aVersion
            End Get
        End Property

        ''' <summary>
        ''' FileDate attribute parsed by CDate under the current culture and passed through
        ''' Tools.FixDate with minute accuracy, the same treatment LocalDate gets, so FileState
        ''' compares both at one precision.
        ''' </summary>
        ReadOnly Property ServerDate As DateTime
            Get
                Return Tools.FixDate(CDate(GetAttributeValue("FileDate", Nothing)), Tools.DateAccuracy.Minute)
            End Get
        End Property

        ''' <summary>
        ''' Same parsing as ServerDate, for the UploadDate attribute; CreateItem stores it in the
        ''' Actual subitem's Tag.
        ''' </summary>
        Public ReadOnly Property UploadDate As DateTime
            Get
                Return Tools.FixDate(CDate(GetAttributeValue("UploadDate", Nothing)), Tools.DateAccuracy.Minute)
            End Get
        End Property

        ''' <summary>
        ''' Last write time of the local copy, normalised like ServerDate. For a missing file
        ''' GetLastWriteTime returns a fixed placeholder time instead of throwing, and CreateItem
        ''' shows that value in its last column.
        ''' </summary>
        ReadOnly Property LocalDate As DateTime
            Get
                Return Tools.FixDate(File.GetLastWriteTime(LocalPath), Tools.DateAccuracy.Minute)
            End Get
        End Property

        ''' <summary>
        ''' The FileUID test comes first so a row without an upload identifier is not compared with
        ''' the disk. Otherwise equal minute-normalised dates give "OK", a newer local copy "New"
        ''' and an older one "Old"; e.g. local 10:05 against server 10:03 is "New". UpdateFile
        ''' downloads only for "Old" and "Missing", so local copies reported as "New" are left in
        ''' place.
        ''' </summary>
        ReadOnly Property FileState As String
            Get
                If FileUID = "" Then
                    Return "Upload error"
                End If

                If File.Exists(LocalPath) Then
                    Dim aFileDate As DateTime = LocalDate
                    Dim aServerDate As DateTime = ServerDate
                    If aFileDate = aServerDate Then
                        Return "OK"
                    ElseIf aFileDate > aServerDate Then
                        Return "New"
                    Else
                        Return "Old"
                    End If
                Else
                    Return "Missing"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Subclass columns go first so their first column holds the item text. The two
        ''' empty-titled columns show only a flag icon and line up with the BetaFlag and FinalFlag
        ''' subitems; "File" has width 0, so the file name travels in the row without being visible.
        ''' </summary>
        Sub CreateHeader()
            CreateSubHeader()
            With pLW
                .Columns.Add("Last", 35, HorizontalAlignment.Center)
                .Columns.Add("", 30, HorizontalAlignment.Center).ImageKey = "flag_red"
                .Columns.Add("Beta", 35, HorizontalAlignment.Center)
                .Columns.Add("", 30, HorizontalAlignment.Center).ImageKey = "flag_green"
                .Columns.Add("Final", 35, HorizontalAlignment.Center)
                .Columns.Add("Owner", 50, HorizontalAlignment.Center)
                .Columns.Add("Checked", 70, HorizontalAlignment.Center)
                .Columns.Add("File", 0, HorizontalAlignment.Left)
                .Columns.Add("DateTime", 120, HorizontalAlignment.Left)
            End With
        End Sub

        ''' <summary>
        ''' Builds one row from SourceNode and returns it so ShowFiles can still fill the test
        ''' Result column; the row is added to the list first and filled afterwards.
        ''' </summary>
        Function CreateItem() As ListViewItem
            Dim aLvi As ListViewItem = pLW.Items.Add("")

            'Item ----------------------------------------------------------
            With aLvi
                .Text = DisplayName
                ' Tag and Name both start as FileUID: Name is the key RemoveFiles uses with
                ' RemoveByKey, and Tag is what Check, UnCheck, Flag and RemoveFiles send to the
                ' service.
                .Tag = FileUID
                .Name = FileUID
                .ImageKey = "chb_blank"

                Dim aVersion As String = Version
                ' Version has already dropped everything before its last dot, so the split
                ' normally yields one element; the implicit Integer conversion throws for an empty
                ' or non-numeric version, e.g. when the Version attribute is missing.
                Dim Vers() As String = aVersion.Split(".")
                Dim Ver As Integer = Vers(Vers.GetUpperBound(0))
                ' These five attributes are read with .Value directly, so a catalogue node lacking
                ' any of them makes CreateItem throw; CInt turns their text into build numbers
                ' that are compared with Ver below.
                Dim ActualBuild As Integer = CInt(SourceNode.Attributes("Actual").Value)
                Dim BetaFlag As Integer = CInt(SourceNode.Attributes("BetaFlag").Value)
                Dim FinalFlag As Integer = CInt(SourceNode.Attributes("FinalFlag").Value)
                Dim BetaBuild As Integer = CInt(SourceNode.Attributes("BetaBuild").Value)
                Dim FinalBuild As Integer = CInt(SourceNode.Attributes("FinalBuild").Value)

                ' A disabled row is only styled when the build is below 1, e.g. pBuild "0" with
                ' Enabled "0". Its Tag gets the "DISABLED_" prefix that Check, UnCheck, Commit,
                ' Flag and RemoveFiles look for in the first nine characters to skip it, while
                ' Name keeps the plain FileUID.
                If CDbl(pBuild) < 1 AndAlso SourceNode.Attributes("Enabled").Value = "0" Then
                    .UseItemStyleForSubItems = True
                    .ForeColor = Color.Silver
                    .Font = New Font(.Font, FontStyle.Strikeout)
                    .Tag = "DISABLED_" & FileUID
                Else
                    .Tag = FileUID
                    ' A file whose own version trails the Actual build is shown red and italic,
                    ' e.g. version "1.0.12" gives Ver 12, and Actual 15 makes 12 < 15 true.
                    ' UseItemStyleForSubItems is turned off in both branches so the per-subitem
                    ' colours set later stay visible.
                    If Ver < ActualBuild Then
                        .UseItemStyleForSubItems = False
                        .ForeColor = Color.Red
                        .Font = New Font(.Font, FontStyle.Italic)
                    Else
                        .UseItemStyleForSubItems = False
                    End If
                End If

                'SubItems ----------------------------------------------------------
                CreateSubItems(aLvi)

                ' Subitems are named so this method and the action handlers find them by key
                ' instead of by position.
                .SubItems.Add("").Name = "FileState"
                .SubItems.Add(aVersion).Name = "Version"
                ' Zero build numbers show as blank cells; the integer variables, not this text,
                ' drive the highlighting below. Commit later sends the Actual text as
                ' BasedOnBuild, so a zero Actual build goes out as "".
                .SubItems.Add(IIf(ActualBuild = 0, "", ActualBuild)).Name = "Actual"
                .SubItems.Add(IIf(BetaFlag = 0, "", BetaFlag)).Name = "BetaFlag"
                .SubItems.Add(IIf(BetaBuild = 0, "", BetaBuild)).Name = "BetaBuild"
                .SubItems.Add(IIf(FinalFlag = 0, "", FinalFlag)).Name = "FinalFlag"
                .SubItems.Add(IIf(FinalBuild = 0, "", FinalBuild)).Name = "FinalBuild"
                .SubItems.Item("Actual").Tag = UploadDate
                .SubItems.Add("").Name = "CheckOwner"
                .SubItems.Add("").Name = "CheckDate"

                Dim Linked As Boolean = False
                ' A CheckID attribute marks a file as either linked (-1) or checked out by
                ' CheckOwner; without one the row keeps the blank check icon and empty owner
                ' cells. The CheckOwner subitem's Tag receives the CheckID, and OnAction reads
                ' that Tag to enable or disable buttons.
                If SourceNode.Attributes("CheckID") IsNot Nothing Then
                    Dim CheckID As Integer = SourceNode.Attributes("CheckID").Value
                    ' Linked rows show the chain icon and the text "Linked" and have their build
                    ' cells cleared; Linked also suppresses the lavender highlighting further
                    ' down.
                    If CheckID = -1 Then
                        Linked = True
                        .ImageKey = "chain"
                        With .SubItems.Item("CheckOwner")
                            .Text = "Linked"
                            .Tag = CheckID
                        End With
                        .SubItems.Item("Actual").Text = ""
                        .SubItems.Item("BetaFlag").Text = ""
                        .SubItems.Item("FinalFlag").Text = ""
                        .SubItems.Item("BetaBuild").Text = ""
                        .SubItems.Item("FinalBuild").Text = ""
                    Else
                        Dim Owner As String = SourceNode.Attributes("CheckOwner").Value
                        ' Rows checked out by the current user get the ok icon and rows checked
                        ' out by others the grey one; the owner is lower-cased because pLogin is
                        ' stored lower-cased.
                        If LCase(Owner) = pLogin Then
                            .ImageKey = "chb_ok"
                        Else
                            .ImageKey = "chb_grey"
                        End If

                        With .SubItems.Item("CheckOwner")
                            .Text = Owner
                            .Tag = CheckID
                        End With
                        ' CheckDate is parsed with CDate and shown as year-month-day only.
                        .SubItems.Item("CheckDate").Text = String.Format("{0:yyyy-MM-dd}", CDate(SourceNode.Attributes("CheckDate").Value))
                    End If
                End If

                ' Highlights every build column whose number equals the file's own version, e.g.
                ' Ver 12 with BetaBuild 12 and FinalBuild 10 colours only the Beta column.
                If Not Linked Then
                    If Ver = ActualBuild Then .SubItems.Item("Actual").BackColor = Color.Lavender
                    If Ver = BetaFlag Then .SubItems.Item("BetaFlag").BackColor = Color.Lavender
                    If Ver = FinalFlag Then .SubItems.Item("FinalFlag").BackColor = Color.Lavender
                    If Ver = BetaBuild Then .SubItems.Item("BetaBuild").BackColor = Color.Lavender
                    If Ver = FinalBuild Then .SubItems.Item("FinalBuild").BackColor = Color.Lavender
                End If

                ' Added after the build and check subitems to match the zero-width "File" column;
                ' its Tag carries FileNameUID.
                .SubItems.Add("").Name = "FileName"
                With .SubItems.Item("FileName")
                    .Text = FileName
                    .Tag = FileNameUID
                End With

                ' The FileState subitem's Tag holds the full local path, which OpenFile,
                ' OpenFolder, Commit, the script and test actions and the check logs read from
                ' here. Any state other than "OK" is drawn red.
                With .SubItems("FileState")
                    .Text = FileState
                    .Tag = LocalPath
                    Select Case .Text
                        Case "OK"
                        Case Else
                            .ForeColor = Color.Red
                    End Select
                End With

                ' Last column, matching "DateTime": the minute-normalised local write time.
                .SubItems.Add(String.Format("{0:yyyy-MM-dd HH:mm:ss}", LocalDate))

            End With 'Item
            Return aLvi
        End Function

        ''' <summary>
        ''' Returns the attribute's text, or DefaulValue when the attribute is absent. Because the
        ''' SourceNode getter throws when no node is assigned, calling this before assignment raises
        ''' that exception. The result is an Object, which callers assign to String or pass to
        ''' CDate.
        ''' </summary>
        Friend Function GetAttributeValue(AttributeName As String, DefaulValue As Object) As Object

            If SourceNode Is Nothing OrElse SourceNode.Attributes(AttributeName) Is Nothing Then
                Return DefaulValue
            Else
                Return SourceNode.Attributes(AttributeName).Value
            End If

        End Function

    End Class

    ''' <summary>
    ''' Row builder for /Templates/Template nodes: the template code is the row text, and the local
    ''' copy sits under a Templates folder below pLocalPath.
    ''' </summary>
    Private Class TemplateHandler
        Inherits UniversalHandler

        Sub New(ListView As ListView)
            MyBase.New(ListView)
        End Sub

        Overrides ReadOnly Property DisplayName As String
            Get
                Return GetAttributeValue("TemplateCode", "")
            End Get
        End Property

        Overrides ReadOnly Property FileName As String
            Get
                Return GetAttributeValue("FileName", "")
            End Get
        End Property

        Overrides ReadOnly Property FilePath As String
            Get
                Return GetAttributeValue("FilePath", "")
            End Get
        End Property

        Overrides ReadOnly Property LocalPath As String
            Get
                ' E.g. pLocalPath "C:\Src\APP 1.0", FilePath "Reports" and FileName "a.xlt" give
                ' "C:\Src\APP 1.0\Templates\Reports\a.xlt"; an empty FilePath puts the file
                ' directly in Templates because Path.Combine adds no second separator.
                Return Path.Combine(pLocalPath & "\Templates\" & FilePath, FileName)
            End Get
        End Property

        ''' <summary>
        ''' These three columns match the item text and the FileState and Version subitems;
        ''' CreateSubItems adds nothing, which keeps headers and subitems aligned.
        ''' </summary>
        Friend Overrides Sub CreateSubHeader()
            With pLW
                .Columns.Add("Code", 200, HorizontalAlignment.Left)
                .Columns.Add("Status", 54, HorizontalAlignment.Center)
                .Columns.Add("Version", 50, HorizontalAlignment.Center)
            End With
        End Sub

        Friend Overrides Sub CreateSubItems(I As ListViewItem)

        End Sub

    End Class

    ''' <summary>
    ''' Row builder for /Scripts/Script nodes; when built for a test folder it adds a Result column
    ''' that ShowFiles fills from pTestResults.
    ''' </summary>
    Private Class ScriptHandler
        Inherits UniversalHandler

        ''' <summary>
        ''' Set once in the constructor and read through IsTest; SynchronizeFiles builds its handler
        ''' without a path, so there it stays False.
        ''' </summary>
        Private _isTest As Boolean

        Sub New(ListView As ListView, Optional path As String = "")
            MyBase.New(ListView)

            ' Only a path containing "\Tests\" with a trailing separator counts, e.g. ShowFiles
            ' passing "\Database\Main\Tests\Orders" sets it, while "\Database\Main\Tests" does
            ' not.
            If path.Length > 0 AndAlso path.Contains("\Tests\") Then
                _isTest = True
            End If
        End Sub

        Overrides ReadOnly Property DisplayName As String
            Get
                Return GetAttributeValue("ScriptName", "")
            End Get
        End Property

        ''' <summary>
        ''' Script names are stored without extension, so ".sql" is appended for the local file
        ''' name; an empty name stays empty.
        ''' </summary>
        Overrides ReadOnly Property FileName As String
            Get
                Dim tFileName As String = GetAttributeValue("ScriptName", "")
                If tFileName <> "" Then
                    tFileName &= ".sql"
                End If
                Return tFileName
            End Get
        End Property

        ''' <summary>
        ''' Combines the Database and Folder attributes; with either one empty Path.Combine returns
        ''' the other, e.g. "" and "Tests\Orders" give "Tests\Orders".
        ''' </summary>
        Overrides ReadOnly Property FilePath As String
            Get
                Dim aDatabase As String = GetAttributeValue("Database", "")
                Dim aFolder As String = GetAttributeValue("Folder", "")
                Return Path.Combine(aDatabase, aFolder)
            End Get
        End Property

        Overrides ReadOnly Property LocalPath As String
            Get
                ' pLocalPath already ends in the database's Scripts folder, so the result joins
                ' that folder, FilePath and the .sql name.
                Return Path.Combine(pLocalPath & "\" & FilePath, FileName)
            End Get
        End Property

        Friend Overrides Sub CreateSubHeader()
            With pLW
                .Columns.Add("Name", 200, HorizontalAlignment.Left)
                ' The optional Result column is inserted right after Name, which is where
                ' CreateSubItems adds the Result subitem.
                If IsTest Then
                    .Columns.Add("Result", 60, HorizontalAlignment.Left)
                End If
                .Columns.Add("Status", 54, HorizontalAlignment.Center)
                .Columns.Add("Version", 50, HorizontalAlignment.Center)
            End With
        End Sub

        Public ReadOnly Property IsTest As Boolean
            Get
                Return _isTest
            End Get
        End Property

        Friend Overrides Sub CreateSubItems(I As ListViewItem)
            If IsTest Then
                I.SubItems.Add("").Name = "Result"
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Row builder for /Files/File nodes, where the stored file name serves as both the row text
    ''' and the local name.
    ''' </summary>
    Private Class FileHandler
        Inherits UniversalHandler

        Sub New(ListView As ListView)
            MyBase.New(ListView)
        End Sub

        Overrides ReadOnly Property DisplayName As String
            Get
                Return GetAttributeValue("FileName", "")
            End Get
        End Property

        Overrides ReadOnly Property FileName As String
            Get
                Return GetAttributeValue("FileName", "")
            End Get
        End Property

        Overrides ReadOnly Property FilePath As String
            Get
                Return GetAttributeValue("FilePath", "")
            End Get
        End Property

        Overrides ReadOnly Property LocalPath As String
            Get
                ' pLocalPath already ends in "\Files", so e.g. FilePath "Bin" and FileName "a.dll"
                ' give "<root>\Files\Bin\a.dll".
                Return Path.Combine(pLocalPath & "\" & FilePath, FileName)
            End Get
        End Property

        Friend Overrides Sub CreateSubHeader()
            With pLW
                .Columns.Add("Name", 180, HorizontalAlignment.Left)
                .Columns.Add("Status", 50, HorizontalAlignment.Center)
                .Columns.Add("Version", 50, HorizontalAlignment.Center)
            End With
        End Sub

        Friend Overrides Sub CreateSubItems(I As ListViewItem)

        End Sub

    End Class

    ''' <summary>
    ''' Twenty-two buttons, indexes 0 to 21 in the order New creates them; Activate and OnAction
    ''' address them by index, so changing that order changes which button each rule affects.
    ''' </summary>
    Private pButtons(21) As ToolStripButton
    ''' <summary>
    ''' Shown only when one of buttons 19, 20 or 21 is visible.
    ''' </summary>
    Private pLastSeparator As ToolStripSeparator

    ''' <summary>
    ''' pCurrentLogin is the lower-cased service login. Tree paths join pCurrentApp and pCurrentVer
    ''' without a space while local folders separate them with one, e.g.
    ''' "APP1.0\Database\Main\Views" maps to "&lt;SourceFiles&gt;\APP 1.0\Scripts\Main\Views".
    ''' pCurrentDB is taken from the selected path, pCurrentBuild is passed to GetFiles and
    ''' pCanBuild "1" allows builds.
    ''' </summary>
    Private pCurrentLogin, pCurrentPath, pCurrentApp, pCurrentVer, pCurrentDB As String, pCurrentBuild, pCanBuild As String
    ''' <summary>
    ''' Tree node of the chosen project; ShowFolders rebuilds its children.
    ''' </summary>
    Private pCurrentProject As TreeNode

    ''' <summary>
    ''' Test results keyed "group.name" with the tSQLt result text, written by SetTestResult, read
    ''' by ShowFiles and emptied on Login.
    ''' </summary>
    Private pTestResults As New Dictionary(Of String, String)

    ''' <summary>
    ''' Folder of the last generated script, offered again by the next save dialog.
    ''' </summary>
    Private pLastScriptTarget As String

    ''' <summary>
    ''' Cached service proxy created by ProjectService; Logout and the authentication branches of
    ''' HandleWseException set it back to Nothing so the next access builds a new one.
    ''' </summary>
    Private pProjectService As Dalroria.ProjectServiceWse
    ''' <summary>
    ''' Catalogue returned by GetFiles; the folder tree, the list rows and synchronisation all query
    ''' it with XPath.
    ''' </summary>
    Private pFiles As XmlElement
    ''' <summary>
    ''' Local files for which SynchronizeFiles found no catalogue entry; a new list is created at
    ''' the start of each synchronisation.
    ''' </summary>
    Private pRedundantFiles As List(Of IO.FileInfo)
    ''' <summary>
    ''' Source folder last used by UpdateFiles, offered again when _src.txt names none.
    ''' </summary>
    Private pLastSource As String

#End Region

    ''' <summary>
    ''' Registers the buttons with the host and keeps them in pButtons by index; Top buttons go to
    ''' the toolbar and Context buttons to the list's context menu.
    ''' </summary>
    Public Sub New(Parent As MainForm)
        pName = "Projets service"
        pIcon = "vb_solution"
        pTag = "proj"
        ConnectTo(Parent)
        AddSeparator()
        pButtons(0) = AddButton("login", "Login to project service", "user_green", MenuTypes.Top)
        pButtons(1) = AddButton("logout", "Logout", "user_red", MenuTypes.Top)
        pButtons(2) = AddButton("reload", "Select project", "vb_class", MenuTypes.Top)
        AddSeparator()
        pButtons(3) = AddButton("addfolder", "Add folder", "folder_add", MenuTypes.Top)
        pButtons(4) = AddButton("addfile", "Add file", "page_add", MenuTypes.Top)
        pButtons(5) = AddButton("removefile", "Remove file", "page_delete", MenuTypes.Top)
        pButtons(6) = AddButton("synchronize", "Synchronize files", "arrow_refresh", MenuTypes.Top)
        AddSeparator()
        pButtons(7) = AddButton("check", "Check for Edit", "lock", MenuTypes.Top)
        pButtons(8) = AddButton("commit", "Commit", "accept", MenuTypes.Top)
        pButtons(9) = AddButton("uncheck", "UnCheck", "lock_delete", MenuTypes.Top)
        AddSeparator()
        pButtons(10) = AddButton("flag", "Set build flags", "flag_red", MenuTypes.Top)
        pButtons(11) = AddButton("build", "Create build", "cog", MenuTypes.Top)
        pButtons(12) = AddButton("generate", "Generate script", "page_edit", MenuTypes.Top)
        AddSeparator()
        pButtons(13) = AddButton("openfile", "Open file", "page_edit", MenuTypes.Context)
        pButtons(14) = AddButton("openfolder", "Open folder", "folder_opened", MenuTypes.Context)
        pButtons(15) = AddButton("history", "View history", "script", MenuTypes.Context)
        pButtons(16) = AddButton("runscript", "Execute script", "run", MenuTypes.Context)
        pButtons(17) = AddButton("runtest", "Run test", "arrow_right2", MenuTypes.Context)
        pButtons(18) = AddButton("dependency", "Show dependencies", "chain", MenuTypes.Context)
        pButtons(19) = AddButton("runscripts", "Execute scripts", "run", MenuTypes.Top)
        pButtons(20) = AddButton("runtests", "Run tests", "arrow_right2", MenuTypes.Top)
        pButtons(21) = AddButton("updatefiles", "Update files", "arrow_down", MenuTypes.Top)
        pLastSeparator = AddSeparator()

    End Sub

#Region "Fire Event"
    ''' <summary>
    ''' Called with the tree path of the selected node: stores it, redraws the list, then decides
    ''' which buttons are visible and enabled for that path and login state.
    ''' </summary>
    Public Overrides Sub Activate(Path As String)
        pCurrentPath = Path

        Parent.ListView.Visible = True
        Parent.ListView.MultiSelect = True
        Parent.pnlToolbar.Visible = True
        Parent.pnlGap.Visible = True
        Parent.StatusLabel.Text = "Modul pro správu projektů"
        ' ShowFiles runs before the button rules because it sets pCurrentDB from the new path,
        ' which the database comparisons below rely on.
        ShowFiles()

        'Special
        If Path.Contains("\Special") Then
            ' Special views hide the toolbar and context buttons 13 to 20 and skip the remaining
            ' rules.
            Parent.pnlToolbar.Visible = False
            Parent.pnlGap.Visible = False

            For i As Byte = 13 To 20
                pButtons(i).Visible = False
            Next

            Return
        End If

        'Enable/DIsable buttons
        If pCurrentLogin = "" Then
            ' Logged out: buttons 2 to 11 stay visible but disabled, 12 and 16 to 21 are hidden,
            ' and 13 to 15 remain visible with whatever enabled state they had before.
            pButtons(0).Visible = True
            pButtons(1).Visible = False
            For i As Byte = 2 To 17
                pButtons(i).Visible = True
                If i < 12 Then
                    pButtons(i).Enabled = False
                End If
            Next
            pButtons(12).Visible = False
            pButtons(16).Visible = False
            pButtons(17).Visible = False
            pButtons(18).Visible = False
            pButtons(19).Visible = False
            pButtons(20).Visible = False
            pButtons(21).Visible = False
            pLastSeparator.Visible = False
        Else
            pButtons(0).Visible = False
            pButtons(1).Visible = True
            ' Inside the current project. E.g. with pCurrentDB "Main", the path
            ' "APP1.0\Database\Main" disables select, add folder and add file, while
            ' "APP1.0\Database\Main\Views" enables them. Remove, check, commit and uncheck start
            ' disabled and are enabled per selection by OnAction.
            If Path.StartsWith(pCurrentApp & pCurrentVer) Then
                'Top menu
                pButtons(2).Enabled = Not Path.EndsWith("Database\" & pCurrentDB)
                pButtons(3).Enabled = Not Path.EndsWith("Database\" & pCurrentDB)
                pButtons(4).Enabled = Not Path.EndsWith("Database\" & pCurrentDB)
                pButtons(5).Enabled = False
                pButtons(6).Enabled = True
                pButtons(7).Enabled = False
                pButtons(8).Enabled = False
                pButtons(9).Enabled = False
                pButtons(10).Enabled = True
                ' Build is offered only on the project node itself and only when the service
                ' reported CanBuild "1".
                pButtons(11).Enabled = pCanBuild = "1" AndAlso Path = pCurrentApp & pCurrentVer
                pButtons(12).Visible = Path.StartsWith(pCurrentApp & pCurrentVer & "\Database\" & pCurrentDB)
                pButtons(12).Enabled = pButtons(12).Visible

                'Context Menu
                pButtons(13).Visible = True
                pButtons(14).Visible = True
                pButtons(15).Visible = True
                ' Executing a single script is offered anywhere inside the current database and in
                ' the Files\Languages folder.
                pButtons(16).Visible = (Path.StartsWith(pCurrentApp & pCurrentVer & "\Database\" & pCurrentDB)) Or (Path = pCurrentApp & pCurrentVer & "\Files\Languages")
                pButtons(17).Visible = Path.StartsWith(pCurrentApp & pCurrentVer & "\Database\" & pCurrentDB & "\Tests")
                pButtons(18).Visible = Path.StartsWith(pCurrentApp & pCurrentVer & "\Database\" & pCurrentDB)

                pButtons(19).Visible = Path.StartsWith(pCurrentApp & pCurrentVer & "\Database\" & pCurrentDB)
                pButtons(20).Visible = Path.StartsWith(pCurrentApp & pCurrentVer & "\Database\" & pCurrentDB & "\Tests")
                pButtons(21).Visible = Path.StartsWith(pCurrentApp & pCurrentVer & "\Files")
                pLastSeparator.Visible = pButtons(19).Visible Or pButtons(20).Visible Or pButtons(21).Visible

                pButtons(13).Enabled = True
                pButtons(14).Enabled = True
                pButtons(15).Enabled = True
                pButtons(16).Enabled = True
                pButtons(17).Enabled = True
                pButtons(18).Enabled = True
                pButtons(19).Enabled = True
                pButtons(20).Enabled = True
                pButtons(21).Enabled = True
            Else
                ' Outside the current project everything from add folder on is disabled and the
                ' generate button hidden.
                For i As Byte = 3 To 21
                    pButtons(i).Enabled = False
                Next
                pButtons(12).Visible = False
                pLastSeparator.Visible = False
            End If
        End If

    End Sub

    Public Overrides Sub DeActivate() 'Do Nothing
    End Sub

    ''' <summary>
    ''' Returns True when the action was handled. Any exception, including
    ''' OperationCanceledException from a cancelled dialog, is written to the log and reported as
    ''' handled; double-click and form activation fall through and return False.
    ''' </summary>
    Public Overrides Function OnAction(Action As ActionTypes, Tag As String) As Boolean

        Try
            Select Case Action
                Case ActionTypes.StripButtonClick
                    ' The log is cleared before each toolbar action so it shows only that action's
                    ' output.
                    Parent.Log.Clear()

                    Select Case Tag
                        ' Reload reuses Login, so choosing another project also reloads the
                        ' catalogue and rebuilds the tree.
                        Case "login", "reload"
                            Login()
                            LoadFiles()
                            ShowFolders()
                            Return True
                        Case "logout"
                            Logout()
                            Return True
                        Case "addfolder"
                            AddFolder()
                            Return True
                        Case "addfile"
                            AddFiles()
                            Return True
                        Case "updatefiles"
                            UpdateFiles()
                            ShowFiles()
                            Return True
                        Case "check"
                            ' The list is reloaded only when Check reports that requests were
                            ' sent.
                            If Check() Then
                                LoadFiles()
                                ShowFiles()
                            End If
                            Return True
                        Case "commit"
                            Commit()
                            Return True
                        Case "uncheck"
                            UnCheck()
                            LoadFiles()
                            ShowFiles()
                            Return True
                        Case "flag"
                            Flag()
                            Return True
                        Case "build"
                            CreateBuild()
                            Return True
                        ' The catalogue is reloaded before synchronising so file states are judged
                        ' against current server dates.
                        Case "synchronize"
                            LoadFiles()
                            SynchronizeFiles()
                            ShowFiles()
                            Return True
                        Case "postmessage"
                            Return True
                        Case "removefile"
                            RemoveFiles()
                            Return True
                        Case "generate" 'Generate script
                            GenerateScript()
                            Return True
                        Case "openfile"
                            OpenFile(False)
                            Return True
                        Case "openfolder"
                            OpenFolder()
                            Return True
                        Case "history"
                            ViewHistory()
                            Return True
                        ' The database is asked for once, before the first selected item;
                        ' cancelling returns without running anything. Each selected script runs
                        ' through ExecuteScriptFile, which may ask about running without a
                        ' transaction.
                        Case "runscript"
                            Dim Db As String = ""
                            Dim Build As Version = Nothing
                            For Each item As ListViewItem In Parent.ListView.SelectedItems
                                If Db = "" Then
                                    Db = SelectDB()
                                End If
                                If Db = "" Then Return True

                                Dim pos1 As Int16 = item.Text.IndexOf(" ")
                                Dim pos2 As Int16 = item.Text.IndexOf(".")

                                ' A build number is taken from row text whose first space comes
                                ' after a dot, e.g. "1.2.3 Update" gives pos1 5 and pos2 1 and so
                                ' Version 1.2.3, while "Update 1.2" has its space first and gives
                                ' Nothing. Build is reset per item, so only the last selected row
                                ' decides.
                                If pos1 > 0 AndAlso pos2 > 0 AndAlso pos1 > pos2 Then
                                    Build = New Version(item.Text.Substring(0, pos1))
                                Else
                                    Build = Nothing
                                End If


                                Dim file As String = item.SubItems.Item("FileState").Tag
                                ExecuteScriptFile(Db, file, False)
                            Next

                            If Build IsNot Nothing Then
                                Dim aBuild As String = ""
                                ' The part after the first dot of pCurrentDB is passed to the
                                ' version lookup, e.g. "Main.Ext" gives "Ext"; without a dot it
                                ' stays "".
                                If pCurrentDB.Contains(".") Then
                                    aBuild = pCurrentDB.Split(".")(1)
                                End If

                                Dim CurrentVersion As Version = Updater.GetDbVersion(Parent.Config, Db, aBuild)
                                ' A database without a recorded version counts as 0.0.0, so any
                                ' parsed build is newer and the user is asked.
                                If CurrentVersion Is Nothing Then CurrentVersion = New Version(0, 0, 0)
                                If Build > CurrentVersion AndAlso MsgBox(String.Format("Set version of database {0}{1}to {2}?", Db, vbCrLf, Build), MsgBoxStyle.YesNo, "Update copleted") = MsgBoxResult.Yes Then
                                    If Updater.GetDbVersion(Parent.Config, Db, aBuild) Is Nothing Then
                                        Updater.SetDbVersion(Parent.Config, Db, aBuild, Build.ToString(3))
                                    Else
                                        Updater.SetDbVersion(Parent.Config, Db, aBuild, Build.ToString(3), True)
                                    End If

                                End If

                            End If
                            Return True
                        Case "runscripts"
                            ' Maps the tree path to the local scripts folder, e.g. SourceFiles
                            ' "C:\Src" and path "APP1.0\Database\Main\Views" give "C:\Src\APP
                            ' 1.0\Scripts\Main\Views"; every .sql file below it then runs in
                            ' silent mode.
                            Dim aFolderPath As String = Parent.Config.SourceFiles & "\" & pCurrentPath
                            aFolderPath = aFolderPath.Replace(pCurrentApp & pCurrentVer & "\Database\", pCurrentApp & " " & pCurrentVer & "\Scripts\")
                            Dim Db As String = SelectDB()
                            If Db <> "" Then
                                ExecuteScriptFolder(Db, aFolderPath)
                            End If
                            Return True
                        Case "runtest"
                            Dim aFile As String = Parent.ListView.SelectedItems(0).SubItems("FileState").Tag
                            ' The tSQLt class is "test" plus the current folder name and the test
                            ' is "Test" plus the script name, e.g. folder "Tests\Orders" and file
                            ' "Create.sql" give EXEC tSQLt.Run 'testOrders.[TestCreate]'. Quotes
                            ' in either name are doubled by SqlEscape.
                            Dim aSql As String = String.Format("EXEC tSQLt.Run 'test{0}.[Test{1}]'", SqlEscape(Path.GetFileName(pCurrentPath)), SqlEscape(Path.GetFileNameWithoutExtension(aFile)))
                            Dim Db As String = SelectDB()
                            If Db <> "" Then
                                ExecuteTest(Db, aSql)
                            End If
                            Return True
                        Case "runtests"
                            ' Runs every test in the current folder's tSQLt class.
                            Dim aSql As String = String.Format("EXEC tSQLt.Run 'test{0}'", SqlEscape(Path.GetFileName(pCurrentPath)))
                            Dim DB As String = SelectDB()
                            If DB <> "" Then
                                ExecuteTest(DB, aSql)
                            End If
                            Return True
                        Case "dependency"
                            ' Dependencies reuse the last chosen database and ask only when none
                            ' was chosen yet; SelectDB stores the choice in LastDB, so a cancelled
                            ' dialog leaves it empty and nothing is shown.
                            Dim aName As String = Parent.ListView.SelectedItems(0).SubItems(0).Text
                            If LastDB = "" Then
                                SelectDB()
                            End If
                            If LastDB <> "" Then
                                ShowDependency(LastDB, aName)
                            End If
                            Return True
                    End Select

                ' Commit and AddFiles start background uploads with these tags; when one finishes
                ' the catalogue and list are reloaded.
                Case ActionTypes.BackgroundProcessCompleted
                    Select Case Tag
                        Case "commit", "addfiles"
                            LoadFiles()
                            ShowFiles()
                            Return True
                    End Select

                Case ActionTypes.BackgroundProcessStarted
                    Return True

                Case ActionTypes.ListViewSelectionChanged
                    If Parent.ListView.SelectedItems.Count = 0 Then Return True
                    ' The CheckOwner subitem's Tag holds the CheckID, or Nothing for unchecked
                    ' rows, which compares equal to "". Only the first selected row decides:
                    ' unchecked rows enable remove and check, checked rows that are not linked
                    ' (-1) enable commit and uncheck.
                    Dim CheckOwner As String = Parent.ListView.SelectedItems(0).SubItems.Item("CheckOwner").Tag
                    pButtons(5).Enabled = CheckOwner = ""
                    pButtons(7).Enabled = CheckOwner = ""
                    pButtons(8).Enabled = CheckOwner <> "" AndAlso CheckOwner <> "-1"
                    pButtons(9).Enabled = CheckOwner <> "" AndAlso CheckOwner <> "-1"
                    Return True

                Case ActionTypes.ListViewItemDoubleClicked
                    ' A double-click opens the local copy without checking it out.
                    OpenFile(False)

                Case ActionTypes.FormActivated
                    ' Redraws the current folder whenever the form is activated again.
                    ShowFiles(pCurrentPath)

            End Select
        Catch bug As Exception
            ' The blank line separates the error from earlier output.
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Parent.Log.WriteLine(bug.Message, ILogWriter.LineStyle.Err)
            Return True
        End Try

    End Function

    ''' <summary>
    ''' Builds the proxy on first use. Stored credentials are used unless either is empty or Ctrl is
    ''' held, in which case a login dialog is shown and cancelling it throws
    ''' OperationCanceledException. If the login is still empty no proxy is created and Nothing is
    ''' returned.
    ''' </summary>
    Public ReadOnly Property ProjectService() As ProjectServiceWse
        Get
            If pProjectService Is Nothing Then
                'Get last login and password
                Dim aLogin As String = Parent.Config.ProjectServiceLogin
                Dim aPassword As String = Parent.Config.ProjectServicePassword

                If String.IsNullOrEmpty(aLogin) OrElse String.IsNullOrEmpty(aPassword) OrElse IsCtlrPressed() Then

                    Dim frm As New frmLogin
                    frm.txtLoginName.Text = aLogin
                    frm.txtPassword.Text = aPassword
                    If frm.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                        aLogin = frm.txtLoginName.Text
                        aPassword = frm.txtPassword.Text
                    Else
                        Throw New OperationCanceledException
                    End If
                    frm = Nothing
                End If
                Parent.Refresh()
                If aLogin <> "" Then

                    pProjectService = New Dalroria.ProjectServiceWse
                    ' Service endpoint on the configured web server over plain HTTP.
                    pProjectService.Url = "http://" & Parent.Config.WebServer & "/Xml/ProjectService.asmx"

                    ' WSE3 username token; SendHashed sends a password digest instead of the
                    ' password text.
                    Dim tok As New Microsoft.Web.Services3.Security.Tokens.UsernameToken(aLogin, aPassword, Microsoft.Web.Services3.Security.Tokens.PasswordOption.SendHashed)
                    pProjectService.SetClientCredential(tok)

                    ' The policy applies the username-over-transport assertion to every call made
                    ' through this proxy.
                    pProjectService.SetPolicy(New Microsoft.Web.Services3.Design.Policy(New Microsoft.Web.Services3.Design.UsernameOverTransportAssertion))

                    ' Stored lower-cased because row owners are compared lower-cased.
                    pCurrentLogin = LCase(aLogin)
                End If
            End If
            Return pProjectService
        End Get
    End Property

    ''' <summary>
    ''' Turns service exceptions into log lines by matching the start of the message text. The
    ''' authentication and role failures also drop the cached proxy so the next access creates a new
    ''' one; any other message is shortened as described below.
    ''' </summary>
    Private Sub HandleWseException(Ex As Exception)

        If Ex.Message.StartsWith("Microsoft.Web.Services3.Security.SecurityFault: The security token could not be authenticated or authorized") Then
            pProjectService = Nothing
            Parent.Log.WriteLine("Neplatné uživatelské jméno nebo heslo", ILogWriter.LineStyle.Err)

        ElseIf Ex.Message.StartsWith("System.Web.Services.Protocols.SoapException: Server nemohl zpracovat požadavek. ---> System.Exception: neplatná role") Then
            pProjectService = Nothing
            Parent.Log.WriteLine("uživatel nemá oprávnění k provedení operace", ILogWriter.LineStyle.Err)

        Else
            Dim msg As String = Ex.Message
            ' Shows only the text between "<<<<" and ">>>>" when present. For example
            ' "x<<<<File locked>>>>y" and "<<<<File locked>>>>" give "File locked".
            Dim bpos As Int32 = msg.IndexOf("<<<<")
            If bpos >= 0 Then
                msg = msg.Substring(bpos + 4)
                bpos = msg.IndexOf(">>>>")
                If bpos >= 0 Then
                    msg = Left(msg, bpos)
                End If
            End If
            Parent.Log.WriteLine(msg, ILogWriter.LineStyle.Err)
        End If

    End Sub

    ''' <summary>
    ''' Lists the applications and versions the service offers, picks one (automatically when there
    ''' is exactly one, otherwise by dialog), and rebuilds the tree root for it. Cancellation is
    ''' rethrown; other errors go to HandleWseException and end the method without changing the
    ''' project.
    ''' </summary>
    Public Sub Login()
        Try
            Dim aProjects As XmlElement = ProjectService.GetProjects
            Dim projects As New ArrayList
            Dim pos As Integer
            Dim DefaultProject As String = Parent.Config.ProjectServiceDefaultProject

            For Each aApp As XmlNode In aProjects.SelectNodes("/Application")
                For Each aVer As XmlNode In aApp.SelectNodes("Version")
                    ' Each entry is {code, name, version, latest beta, latest final, can-build};
                    ' indexes 0, 1, 2 and 5 are used below.
                    Dim Data As String() = {aApp.Attributes("ApplicationCode").Value, aApp.Attributes("ApplicationName").Value, aVer.Attributes("ApplicationVersion").Value, aVer.Attributes("LatestBeta").Value, aVer.Attributes("LatestFinal").Value, aVer.Attributes("CanBuild").Value}
                    projects.Add(Data)
                Next
            Next

            Select Case projects.Count
                Case 0
                    Throw New Exception("Není definován žadný dostupný projekt")

                Case 1
                    pos = 0
                Case Else
                    Dim frmS As New frmSelectProjet
                    frmS.Text &= " (" & pCurrentLogin.ToUpper & ")"
                    pos = 0
                    Dim DefaultPos As Int32 = -1
                    For Each Data As String() In projects
                        frmS.ListBox1.Items.Add(Data(1) & " " & Data(2))
                        ' The configured default is matched against code and version joined
                        ' without a space, case-insensitively, e.g. "app1.0" matches code "APP"
                        ' with version "1.0". With no match the index stays -1 and nothing is
                        ' preselected.
                        If Not String.IsNullOrEmpty(DefaultProject) AndAlso DefaultProject.Equals(Data(0) & Data(2), StringComparison.OrdinalIgnoreCase) Then
                            DefaultPos = pos
                        End If
                        pos += 1
                    Next
                    frmS.ListBox1.SelectedIndex = DefaultPos
                    If frmS.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                        pos = frmS.ListBox1.SelectedIndex
                    Else
                        Throw New OperationCanceledException
                    End If
                    frmS = Nothing
            End Select

            With RootNode
                .Nodes.Clear()
                Dim BaseIcon As Integer = IconIndex("vb_class")

                pCurrentApp = projects(pos)(0)
                pCurrentVer = projects(pos)(2)
                pCanBuild = projects(pos)(5)
                ' Assigning 0 to this String field stores "0", so the Select below takes its first
                ' case and adds no suffix; the other cases would label beta (-1), final (-2) or a
                ' numbered build.
                pCurrentBuild = 0

                Parent.Refresh()

                Dim aText As String = projects(pos)(1) & " " & projects(pos)(2)
                Select Case pCurrentBuild
                    Case 0
                    Case -1
                        aText &= " (Beta)"
                    Case -2
                        aText &= " (Final)"
                    Case Else
                        aText &= " (Build " & pCurrentBuild & ")"
                End Select
                ' The node's Tag joins code and version without a space, the prefix every tree
                ' path of this project starts with.
                Dim aNode As TreeNode = New TreeNode(aText, BaseIcon, BaseIcon) With {.Tag = pCurrentApp & pCurrentVer}

                .Nodes.Add(aNode)
                .Expand()
                Parent.TreeView.SelectedNode = aNode

            End With

            pCurrentProject = Parent.TreeView.SelectedNode
            ' Test results and the last database belong to the previous project, so they are
            ' reset.
            pTestResults.Clear()
            LastDB = ""

        Catch ex As OperationCanceledException
            Throw

        Catch ex As Exception
            HandleWseException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Activate runs twice: first with the old login still set and an empty path, which clears the
    ''' list and disables project buttons, then again after the fields are cleared, when the empty
    ''' pCurrentLogin brings up the logged-out button layout.
    ''' </summary>
    Public Sub Logout()
        Activate("")
        pCurrentLogin = ""
        pCurrentApp = ""
        pCurrentVer = ""
        pCurrentDB = ""
        pCurrentBuild = Nothing
        pCanBuild = ""
        pCurrentPath = ""
        pProjectService = Nothing
        RootNode.Nodes.Clear()
        Activate("")
    End Sub

    ''' <summary>
    ''' Fetches the catalogue for the current application, version and build into pFiles and logs
    ''' how long the request took and how many templates, scripts and files it holds; it must run
    ''' after Login and before ShowFolders, ShowFiles or SynchronizeFiles.
    ''' </summary>
    Public Sub LoadFiles()

        Dim LogIndex As Integer = Parent.Log.WriteLine("Loading file list:" & vbTab, ILogWriter.LineStyle.Title)
        Dim ProgressPos As Integer = Parent.Log.WriteLine("connecting server" & vbTab, ILogWriter.LineStyle.Proggress)
        Dim StartTime As Double = DateAndTime.Timer
        pFiles = ProjectService.GetFiles(pCurrentApp, pCurrentVer, pCurrentBuild)

        ' DateAndTime.Timer counts seconds since midnight, so the difference is the elapsed
        ' request time.
        StartTime = DateAndTime.Timer() - StartTime
        Parent.Log.WriteLine(Format(StartTime, "0.0 s"), ILogWriter.LineStyle.Proggress, ProgressPos)

        Parent.Log.WriteLine("reading " & pFiles.SelectNodes("/Templates/Template").Count & " templates" & vbTab & "OK", ILogWriter.LineStyle.Proggress, -1)
        Parent.Log.WriteLine("reading " & pFiles.SelectNodes("/Scripts/Script").Count & " scripts" & vbTab & "OK", ILogWriter.LineStyle.Proggress, -1)
        Parent.Log.WriteLine("reading " & pFiles.SelectNodes("/Files/File").Count & " files" & vbTab & "OK", ILogWriter.LineStyle.Proggress, -1)

        Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Title, LogIndex)
        Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)

    End Sub

    ''' <summary>
    ''' Recreates the project's children: the Templates branch, one node per database with its fixed
    ''' script folders, the Files branch and the Special views node, adding catalogue folders
    ''' through BuildPath.
    ''' </summary>
    Public Sub ShowFolders()

        With pCurrentProject
            .Nodes.Clear()
            Dim aNode As TreeNode = pCurrentProject.Nodes.Add("Templates", "Templates", "doc_xls", "doc_xls")
            aNode.Tag = "Templates"

            'add templates
            Dim Path As String = ""
            Dim LastPath As String = ""

            For Each Template As XmlNode In pFiles.SelectNodes("/Templates/Template")
                Path = Template.Attributes("FilePath").Value
                ' Consecutive entries with the same path are skipped cheaply; BuildPath also
                ' reuses nodes by key, so repeated paths further apart add nothing either.
                If Path <> LastPath Then
                    BuildPath(aNode, Path)
                    LastPath = Path
                End If
            Next

            'add scripts
            For Each DataBase As XmlNode In pFiles.SelectNodes("/Databases/Database")
                ' Database nodes are keyed by name directly under the project, and script paths
                ' are built from the project node (aNode.Parent), so a script path such as
                ' "Main\Views" walks into the database node "Main" and its "Views" child.
                Dim Db As String = DataBase.Attributes("DatabaseName").Value
                aNode = pCurrentProject.Nodes.Add(Db, Db, "Database", "Database")
                aNode.Tag = "Database\" & Db
                aNode.Nodes.Add("Tables", "Tables", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Data", "Data", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Triggers", "Triggers", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Formulas", "Formulas", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Scalar functions", "Scalar functions", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Views", "Views", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Functions", "Functions", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Stored procedures", "Stored procedures", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Builds", "Builds", "doc_sql", "doc_sql")
                aNode.Nodes.Add("Tests", "Tests", "doc_sql", "doc_sql")

                LastPath = ""
                ' Selects this database's scripts by DatabaseName, with the name placed inside the
                ' XPath literal.
                For Each Script As XmlNode In pFiles.SelectNodes("/Scripts/Script[@DatabaseName='" & Db & "']")
                    Path = Script.Attributes("FilePath").Value
                    If Path <> LastPath Then
                        BuildPath(aNode.Parent, Path, "doc_sql")
                        LastPath = Path
                    End If
                Next

            Next

            'Add files
            aNode = pCurrentProject.Nodes.Add("Files", "Files", "doc_dll", "doc_dll")
            aNode.Tag = "Files"
            LastPath = ""

            For Each AFile As XmlNode In pFiles.SelectNodes("/Files/File")
                Path = AFile.Attributes("FilePath").Value
                If Path <> LastPath Then
                    BuildPath(aNode, Path)
                    LastPath = Path
                End If
            Next

            'Add Special View
            aNode = pCurrentProject.Nodes.Add("Special views", "Special", "folder", "folder")
            aNode.Tag = "Special"
            aNode.Nodes.Add("Checked", "Checked", "view", "view")
            aNode.Nodes.Add("Last30", "Last30 days", "view", "view")

            pCurrentProject.Expand()
        End With

    End Sub

    ''' <summary>
    ''' Walks or creates one child per backslash-separated segment, matching existing nodes by key;
    ''' empty segments are dropped, e.g. "A\\B\" gives "A" then "B", and an empty path adds nothing.
    ''' New nodes take the given image or, without one, the parent's images, and get the segment
    ''' name as Tag.
    ''' </summary>
    Private Sub BuildPath(ByVal RootNode As TreeNode, ByVal path As String, Optional ByVal imagekey As String = "")
        Dim elements As String() = path.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)

        Dim parentNode As TreeNode = RootNode
        For Each element As String In elements
            If parentNode.Nodes.ContainsKey(element) Then
                parentNode = parentNode.Nodes(element)
            Else
                If imagekey = "" Then
                    parentNode = parentNode.Nodes.Add(element, element, parentNode.ImageKey, parentNode.SelectedImageKey)
                Else
                    parentNode = parentNode.Nodes.Add(element, element, imagekey, imagekey)
                End If
                parentNode.Tag = element
            End If
        Next

    End Sub

    ''' <summary>
    ''' Clears the list and rebuilds columns and rows for pCurrentPath (or for SetCurrentPath, which
    ''' also becomes the current path). The sorter is detached while rows are added and put back at
    ''' the end; when the path lies outside the project the list is left empty and the sorter stays
    ''' detached.
    ''' </summary>
    Public Sub ShowFiles(Optional ByVal SetCurrentPath As String = "")
        Dim aSorter As IComparer = Parent.ListView.ListViewItemSorter
        With Parent.ListView
            .Items.Clear()
            .Columns.Clear()
            .ListViewItemSorter = Nothing
        End With

        If SetCurrentPath <> "" Then pCurrentPath = SetCurrentPath

        If pCurrentPath.StartsWith(pCurrentApp & pCurrentVer) Then
            ' MidPath is the path below the project, e.g. "APP1.0\Templates\Reports" gives
            ' "\Templates\Reports".
            Dim PathPos As Integer = Len(pCurrentApp & pCurrentVer)
            Dim MidPath As String = pCurrentPath.Substring(PathPos)
            Dim aLocalPath As String = Parent.Config.SourceFiles()
            If aLocalPath = "" Then Throw New Exception("Není definováno lokální úložiště zdrojových souborů")
            If Not Directory.Exists(aLocalPath) Then Throw New Exception("Neexistuje lokální úložiště zdrojových souborů " & aLocalPath)

            If MidPath.StartsWith("\Templates") Then
                ' Mid is 1-based, so position 12 skips the 11 characters of "\Templates\", e.g.
                ' "\Templates\Reports" gives "Reports"; "\Templates" alone gives "" and lists
                ' templates with an empty FilePath.
                Dim aPath As String = Mid(MidPath, 12)
                Dim H As New TemplateHandler(Parent.ListView)
                H.pLogin = pCurrentLogin
                H.pBuild = pCurrentBuild
                H.pLocalPath = aLocalPath & "\" & pCurrentApp & " " & pCurrentVer
                H.CreateHeader()
                For Each aFile As XmlNode In pFiles.SelectNodes("/Templates/Template")
                    If aPath = aFile.Attributes("FilePath").Value Then
                        H.SourceNode = aFile
                        H.CreateItem()
                    End If
                Next
                H = Nothing

            ElseIf MidPath.StartsWith("\Database\") Then
                ' Position 11 skips the ten characters of "\Database\", e.g.
                ' "\Database\Main\Views" gives "Main\Views".
                Dim DbPath As String = Mid(MidPath, 11)
                Dim pos As Integer = DbPath.IndexOf("\")
                ' With a subfolder, the part before the first backslash becomes pCurrentDB and the
                ' rest the folder: IndexOf gives 4 for "Main\Views", and Mid from 6 gives "Views".
                ' A bare database path such as "Main" only sets pCurrentDB and lists nothing.
                If pos > 0 Then
                    pCurrentDB = Left(DbPath, pos)
                    DbPath = Mid(DbPath, pos + 2)
                    Dim H As New ScriptHandler(Parent.ListView, MidPath)

                    H.pLogin = pCurrentLogin
                    H.pBuild = pCurrentBuild
                    H.pLocalPath = aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Scripts\" & pCurrentDB
                    H.CreateHeader()

                    For Each aFile As XmlNode In pFiles.SelectNodes("/Scripts/Script")
                        ' Only scripts whose Folder equals the selected folder are listed;
                        ' subfolders are not included.
                        If pCurrentDB = aFile.Attributes("DatabaseName").Value AndAlso DbPath = aFile.Attributes("Folder").Value Then
                            H.SourceNode = aFile
                            Dim aLvi As ListViewItem = H.CreateItem
                            If H.IsTest Then
                                ' Substring(6) drops the first six characters of FilePath, e.g.
                                ' "Tests\Orders" gives "Orders", so the key reads "Orders.<script
                                ' name>", the group.name form SetTestResult stores.
                                Dim TestName As String = H.FilePath.Substring(6) & "." & H.DisplayName
                                If pTestResults.ContainsKey(TestName) Then
                                    Dim testResult As String = pTestResults(TestName)
                                    aLvi.SubItems("Result").Text = testResult
                                    If testResult = "Success" Then
                                        aLvi.SubItems("Result").ForeColor = Color.Green
                                    Else
                                        aLvi.SubItems("Result").ForeColor = Color.Red
                                    End If
                                End If
                            End If
                        End If

                    Next

                    H = Nothing
                Else
                    pCurrentDB = DbPath
                End If

                If MidPath.Contains("Builds") Then _
                    Parent.ListView.ListViewItemSorter = New MainForm.ListViewItemComparer(0, False)

            ElseIf MidPath.StartsWith("\Files") Then
                ' Position 8 skips "\Files\", e.g. "\Files\Bin" gives "Bin".
                Dim aPath As String = Mid(MidPath, 8)
                Dim H As New FileHandler(Parent.ListView)

                H.pLogin = pCurrentLogin
                H.pBuild = pCurrentBuild
                H.pLocalPath = aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Files"
                H.CreateHeader()
                For Each aFile As XmlNode In pFiles.SelectNodes("/Files/File")
                    If aPath = aFile.Attributes("FilePath").Value Then
                        H.SourceNode = aFile
                        H.CreateItem()
                    End If
                Next
                H = Nothing

            ElseIf MidPath.StartsWith("\Special\Checked") Then
                With Parent.ListView
                    .Columns.Add("Type").Width = 80
                    .Columns.Add("Path").Width = 250
                    .Columns.Add("Name").Width = 150
                    .Columns.Add("CheckOwner").Width = 80
                    .Columns.Add("CheckDate").Width = 120
                    ' Any catalogue element with a positive CheckID, which leaves out linked (-1)
                    ' and unchecked entries.
                    For Each aFile As XmlNode In pFiles.SelectNodes("//*[@CheckID>0]")
                        With .Items.Add(aFile.Name)
                            .SubItems.Add(aFile.Attributes("FilePath").Value)
                            .SubItems.Add(aFile.Attributes("FileName").Value)
                            .SubItems.Add(aFile.Attributes("CheckOwner").Value)
                            .SubItems.Add(CDate(aFile.Attributes("CheckDate").Value).ToString)
                        End With
                    Next
                End With

            ElseIf MidPath.StartsWith("\Special\Last30") Then
                With Parent.ListView
                    .Columns.Add("Type").Width = 80
                    .Columns.Add("Path").Width = 250
                    .Columns.Add("Name").Width = 150
                    .Columns.Add("FileDate").Width = 120
                    For Each aFile As XmlNode In pFiles.SelectNodes("//*[@FileDate]")
                        ' Keeps entries whose FileDate is later than midnight 30 days ago.
                        If CDate(aFile.Attributes("FileDate").Value) > Today.AddDays(-30) Then
                            With .Items.Add(aFile.Name)
                                .SubItems.Add(aFile.Attributes("FilePath").Value)
                                .SubItems.Add(aFile.Attributes("FileName").Value)
                                .SubItems.Add(CDate(aFile.Attributes("FileDate").Value).ToString)
                            End With
                        End If
                    Next
                End With
            End If

            Parent.ListView.ListViewItemSorter = aSorter
        End If
    End Sub


    ''' <summary>
    ''' Depth-first: subfolders are searched before the folder's own files. A local file is added to
    ''' pRedundantFiles when no child of N has the same FileName and a FilePath equal to the file's
    ''' folder relative to RootPath, e.g. RootPath "...\Files" and "...\Files\Bin\a.dll" look for
    ''' FileName "a.dll" with FilePath "Bin". pRedundantFiles must exist before the call.
    ''' </summary>
    Public Sub FindRedundantFiles(RootPath As String, Folder As IO.DirectoryInfo, N As XmlNode)
        If Not Directory.Exists(RootPath) Then Return

        For Each aFolder As DirectoryInfo In Folder.GetDirectories
            FindRedundantFiles(RootPath, aFolder, N)
        Next

        Dim Filter As String = ""
        For Each aFile As IO.FileInfo In Folder.GetFiles
            ' Mid from RootPath.Length + 2 skips the root and its separator; a file directly in
            ' the root gives "".
            Filter = String.Format("*[@FileName=""{0}"" and @FilePath=""{1}""]", aFile.Name, Mid(aFile.DirectoryName, RootPath.Length + 2).Replace(Path.DirectorySeparatorChar, "\"c))
            If N.SelectNodes(Filter).Count = 0 Then
                pRedundantFiles.Add(aFile)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scope follows the selected path: an empty MidPath synchronises templates, scripts and files,
    ''' otherwise only the matching section and subfolder. LocalPos counts catalogue entries
    ''' considered, FilePos downloads and ErrPos failed downloads; local files without a catalogue
    ''' entry are then listed and may be deleted.
    ''' </summary>
    Public Sub SynchronizeFiles()

        If pCurrentPath.StartsWith(pCurrentApp & pCurrentVer) Then
            Dim PathPos As Integer = Len(pCurrentApp & pCurrentVer)
            Dim MidPath As String = pCurrentPath.Substring(PathPos)
            Dim aLocalPath As String = Parent.Config.SourceFiles()
            If aLocalPath = "" Then Throw New Exception("Není definováno lokální úložiště zdrojových souborů")
            If Not Directory.Exists(aLocalPath) Then Throw New Exception("Neexistuje lokální úložiště zdrojových souborů " & aLocalPath)

            Dim LogIndex As Integer
            Dim LocalPos As Integer = 0
            Dim FilePos As Integer = 0
            Dim ErrPos As Integer = 0
            Dim StartTime As Double = DateAndTime.Timer

            pRedundantFiles = New List(Of IO.FileInfo)

            'Synchronize Templates
            If MidPath = "" OrElse MidPath.StartsWith("\Templates") Then
                LogIndex = Parent.Log.WriteLine("Synchronize templates:" & vbTab, ILogWriter.LineStyle.Title)
                ' Position 12 skips "\Templates\"; the StartsWith test below includes subfolders,
                ' and an empty prefix includes every template.
                Dim aPath As String = Mid(MidPath, 12)
                Dim SQL As New StringBuilder

                With SQL 'Build SQL script
                    ' The application's templates table is rewritten in one batch: rows whose
                    ' Folder starts with the selected prefix are deleted, then one INSERT per
                    ' template is appended with the template's full local folder. A failure in
                    ' that batch is logged and synchronisation continues.
                    .AppendFormat("DELETE Templates WHERE ApplicationCode='{0}' AND Folder like '{1}%'", SqlEscape(pCurrentApp), SqlEscape(aPath))
                    .AppendLine()
                    Dim H As New TemplateHandler(Parent.ListView)
                    H.pLocalPath = aLocalPath & "\" & pCurrentApp & " " & pCurrentVer


                    For Each aTemplate As XmlNode In pFiles.SelectNodes("/Templates/Template")
                        If aTemplate.Attributes("FilePath").Value.StartsWith(aPath) Then
                            H.SourceNode = aTemplate
                            LocalPos += 1
                            ' UpdateFile returns 1 for a download, -1 for a failed one and 0 when
                            ' nothing was fetched.
                            Select Case UpdateFile(H.FileState, "Templates", H.FileSource, H.LocalPath)
                                Case 1
                                    FilePos += 1
                                Case -1
                                    ErrPos += 1
                            End Select

                            .AppendLine("INSERT INTO Templates(ApplicationCode,Folder,TemplateCode,Language,Version,FileName,FileNameUID)")
                            .AppendFormat("VALUES('{0}','{1}','{2}','{3}','{4}','{5}','{6}')", SqlEscape(pCurrentApp), SqlEscape(Path.Combine(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Templates", H.FilePath)), SqlEscape(H.DisplayName), "CZ", SqlEscape(H.Version), SqlEscape(H.FileName), SqlEscape(H.FileNameUID))
                            .AppendLine()
                        End If
                    Next
                    H = Nothing

                    Dim aComd As SqlClient.SqlCommand = Parent.Config.SqlCommand

                    Try
                        With aComd
                            .CommandType = CommandType.Text
                            .CommandText = SQL.ToString()
                            .Connection.Open()
                            .ExecuteNonQuery()
                        End With
                    Catch ex As Exception
                        Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                    Finally
                        ' The Finally closes the connection whether the batch succeeded or not.
                        aComd.Connection.Close()
                    End Try
                    aComd = Nothing
                End With

                Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Title, LogIndex)
                Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)

                ' Redundant templates are searched from the selected folder, or the whole
                ' Templates folder, with paths taken relative to Templates.
                FindRedundantFiles(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Templates", New DirectoryInfo(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & IIf(MidPath = "", "\Templates", MidPath)), pFiles.SelectSingleNode("/Templates"))
            End If

            'Synchronize Scripts
            If MidPath = "" OrElse MidPath.StartsWith("\Database") Then
                LogIndex = Parent.Log.WriteLine("Synchronize scripts:" & vbTab, ILogWriter.LineStyle.Title)
                ' Position 11 skips "\Database\": "" means every database, "\Database\Main" gives
                ' database "Main" with folder "", and "\Database\Main\Views" gives "Main" and
                ' "Views".
                Dim aFolder As String = Mid(MidPath, 11)
                Dim pos As Integer = aFolder.IndexOf("\")
                If pos > 0 Then
                    pCurrentDB = Left(aFolder, pos)
                    aFolder = Mid(aFolder, pos + 2)
                Else
                    pCurrentDB = aFolder
                    aFolder = ""
                End If
                Dim aDatabases As New List(Of String)
                Dim H As ScriptHandler

                If pCurrentDB = "" Then
                    For Each ADatabase As XmlNode In pFiles.SelectNodes("/Databases/Database")
                        aDatabases.Add(ADatabase.Attributes("DatabaseName").Value)
                    Next
                Else
                    aDatabases.Add(pCurrentDB)
                End If

                ' One handler serves every database; only its pLocalPath changes per database.
                H = New ScriptHandler(Parent.ListView)

                For Each ADb As String In aDatabases
                    H.pLocalPath = aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Scripts\" & ADb
                    For Each aScript As XmlNode In pFiles.SelectNodes("/Scripts/Script")
                        If ADb = aScript.Attributes("DatabaseName").Value AndAlso aScript.Attributes("Folder").Value.StartsWith(aFolder) Then
                            H.SourceNode = aScript
                            LocalPos += 1
                            Select Case UpdateFile(H.FileState, "Scripts", H.FileSource, H.LocalPath)
                                Case 1
                                    FilePos += 1
                                Case -1
                                    ErrPos += 1
                            End Select
                        End If
                    Next

                    If Directory.Exists(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Scripts\" & ADb) Then
                        ' Paths are taken relative to the Scripts folder, so they begin with the
                        ' database name like the catalogue's FilePath. The search covers the whole
                        ' database folder even when only a subfolder was synchronised.
                        FindRedundantFiles(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Scripts", New DirectoryInfo(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Scripts\" & ADb & "\"), pFiles.SelectSingleNode("/Scripts"))
                    End If
                Next
                H = Nothing

                Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Title, LogIndex)
                Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            End If

            'Synchronize Files
            If MidPath = "" OrElse MidPath.StartsWith("\Files") Then
                LogIndex = Parent.Log.WriteLine("Synchronize files:" & vbTab, ILogWriter.LineStyle.Title)

                ' Position 8 skips "\Files\"; the prefix test below includes subfolders.
                Dim aFolder As String = Mid(MidPath, 8)
                Dim H As New FileHandler(Parent.ListView)
                H.pLocalPath = aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Files"

                For Each aFile As XmlNode In pFiles.SelectNodes("/Files/File")
                    If aFile.Attributes("FilePath").Value.StartsWith(aFolder) Then
                        H.SourceNode = aFile
                        LocalPos += 1
                        Select Case UpdateFile(H.FileState, "Files", H.FileSource, H.LocalPath)
                            Case 1
                                FilePos += 1
                            Case -1
                                ErrPos += 1
                        End Select
                    End If
                Next

                H = Nothing

                If Directory.Exists(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & IIf(MidPath = "", "\Files", MidPath)) Then
                    FindRedundantFiles(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & "\Files", New DirectoryInfo(aLocalPath & "\" & pCurrentApp & " " & pCurrentVer & IIf(MidPath = "", "\Files", MidPath)), pFiles.SelectSingleNode("/Files"))
                End If

                Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Title, LogIndex)
                Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            End If

            ' Elapsed time is taken before the delete prompt, so waiting for the user is not
            ' counted.
            StartTime = DateAndTime.Timer() - StartTime

            'Delete redundant files
            If pRedundantFiles.Count > 0 Then
                Parent.Log.WriteLine("Files to delete", ILogWriter.LineStyle.Err)
                For Each afile As IO.FileInfo In pRedundantFiles
                    Parent.Log.WriteLine(afile.FullName, ILogWriter.LineStyle.Err)
                Next

                ' After each deletion the file's folder is removed, with anything below it, once
                ' no files remain anywhere under it; e.g. two redundant files in one folder keep
                ' it after the first deletion and remove it after the second.
                If MsgBox("Delete redundant files?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                    For Each afile As IO.FileInfo In pRedundantFiles
                        Dim Path As String = afile.DirectoryName
                        afile.Delete()
                        If Directory.GetFiles(Path, "*.*", SearchOption.AllDirectories).Length = 0 Then
                            Directory.Delete(Path, True)
                        End If
                    Next
                End If
            End If

            Parent.Log.WriteLine("Synchronize completed", ILogWriter.LineStyle.Title)
            If ErrPos > 0 Then
                Parent.Log.WriteLine("Failed " & ErrPos & " files", ILogWriter.LineStyle.Err)
            End If
            Parent.Log.WriteLine("Updated  " & FilePos & " from " & LocalPos & " files in " & StartTime.ToString("0.0s"), ILogWriter.LineStyle.Description)

        End If

    End Sub

    ''' <summary>
    ''' Doubles single quotes for use inside a T-SQL string literal, e.g. "a'b" becomes "a''b";
    ''' Nothing becomes "".
    ''' </summary>
    Private Function SqlEscape(Value As String) As String
        If Value Is Nothing Then Return ""
        Return Value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Downloads the named file from the server's files URL into Target when State is "Old" or
    ''' "Missing" and returns 1, or -1 when the download throws; "OK" only logs. Other states, such
    ''' as "New" or "Upload error", change nothing and return 0, so local copies newer than the
    ''' server are kept.
    ''' </summary>
    Private Function UpdateFile(State As String, Folder As String, File As String, Target As String) As Integer

        Dim ProggresPos As Integer = Parent.Log.WriteLine(Target & vbTab, ILogWriter.LineStyle.Proggress)
        Dim StartTime As Double = DateAndTime.Timer
        Dim aResult As Integer = 0

        Dim aUrl As String = "http://" & Parent.Config.WebServer & "/files"

        Select Case State
            Case "Old", "Missing"
                Parent.Log.WriteLine("downloading", ILogWriter.LineStyle.Proggress, ProggresPos, True)
                Try
                    Tools.DownloadFile(aUrl, Folder, File, Target, Nothing, False)
                    StartTime = DateAndTime.Timer() - StartTime
                    Parent.Log.WriteLine(StartTime.ToString("downloaded (0.0 s.)"), ILogWriter.LineStyle.Description, ProggresPos, True)
                    aResult = 1
                Catch ex As Exception
                    Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
                    Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                    Parent.Log.WriteLine("download " & File & " failed", ILogWriter.LineStyle.Proggress)
                    aResult = -1
                End Try

            Case "OK"
                Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Proggress, ProggresPos, True)

            Case Else
        End Select

        Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
        Return aResult

    End Function

    ''' <summary>
    ''' Adds a child with an empty key under the selected node, inheriting its images, and starts
    ''' label editing so the user can type the name.
    ''' </summary>
    Public Sub AddFolder()
        Dim Src As TreeNode = Parent.TreeView.SelectedNode
        If Src Is Nothing Then Return
        Dim aNode As TreeNode = Src.Nodes.Add("", "Nová složka", Src.ImageKey, Src.SelectedImageKey)
        Parent.TreeView.SelectedNode = aNode
        Parent.TreeView.LabelEdit = True
        aNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' Picks files for the current branch, normalises their names, registers them with the service
    ''' by type and then uploads them in the background. The completion tag "addfiles" makes
    ''' OnAction reload the catalogue and list when the upload ends. Registration comes first
    ''' because it fixes the names the upload uses.
    ''' </summary>
    Public Sub AddFiles()
        Try
            Dim U As Uploader = New Uploader(ProjectService, Parent)

            With U
                If pCurrentPath.StartsWith(pCurrentApp & pCurrentVer & "\Templates") Then
                    .SelectFiles(Parent.Config.NewFiles, "Templates", "*.xlt;*.xls;*.xlsx")
                ElseIf pCurrentPath.StartsWith(pCurrentApp & pCurrentVer & "\Database\" & pCurrentDB & "\") Then
                    .SelectFiles(Parent.Config.NewFiles, "SQL scripts", "*.sql")
                Else
                    .SelectFiles(Parent.Config.NewFiles, "All files", "*.*")
                End If

                ' Names are shortened and cleaned before registration because the registered names
                ' are the ones sent to the service.
                ClearFileNames(U)

                Select Case .FileTypeName
                    Case "Templates"
                        RegisterTemplates(U)

                    Case "SQL scripts"
                        RegisterScripts(U)

                    Case "All files"
                        RegisterFiles(U)

                End Select
            End With

            Parent.Refresh()
            Parent.Log.WriteLine("Upload files:", ILogWriter.LineStyle.Title)
            Parent.RunBackgroundProces(U, Me, "addfiles")

        Catch Ex As Exception
            HandleWseException(Ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sends one TemplateInfo per selected file and afterwards copies each TemplateInfo's FileName
    ''' onto the matching upload, so the upload uses the name found there after NewTemplates
    ''' returns.
    ''' </summary>
    Private Sub RegisterTemplates(U As Uploader)

        Dim aCount As Integer = U.UploadInfos.Count
        Dim T(aCount - 1) As TemplateInfo

        For i As Integer = 0 To aCount - 1
            T(i) = New TemplateInfo
            With T(i)
                .ApplicationCode = pCurrentApp
                .ApplicationVersion = pCurrentVer
                .TemplateCode = ParseTemplateCode(U.UploadInfos(i).FileName)

                ' Folder relative to Templates, e.g. "APP1.0\Templates\Reports" gives "\Reports"
                ' and then "Reports"; the Templates node itself gives "".
                .Folder = Replace(pCurrentPath, pCurrentApp & pCurrentVer & "\Templates", "")
                If .Folder.StartsWith("\") Then .Folder = Mid(.Folder, 2)

                .Major = 2022
                .Minor = 0
                .Build = 0
                .Language = "CZ"
                ' The source file's extension without its dot, e.g. ".xlsx" becomes "xlsx".
                .Description = U.UploadInfos(i).SourceFileType.Replace(".", "")
                .FileNameUID = U.UploadInfos(i).FileNameUID
            End With
        Next

        ProjectService.NewTemplates(T)
        For i As Integer = 0 To aCount - 1
            U.UploadInfos(i).FileName = T(i).FileName
        Next
    End Sub

    ''' <summary>
    ''' Names longer than 90 characters are cut first and then stripped of diacritics with
    ''' Tools.RemoveDiacritics; each change is logged, e.g. a 95-character name is logged as cut and
    ''' continues with 90 characters.
    ''' </summary>
    Public Sub ClearFileNames(U As Uploader)
        For Each UI As UploadInfo In U.UploadInfos

            If UI.FileName.Length > 90 Then
                Parent.Log.WriteLine(String.Format("'{0}' cutted  to 90 chars", UI.FileName), ILogWriter.LineStyle.Proggress)
                UI.FileName = UI.FileName.Substring(0, 90)
            End If

            Dim newFileName As String = Tools.RemoveDiacritics(UI.FileName)
            If newFileName <> UI.FileName Then
                Parent.Log.WriteLine(String.Format("'{0}' renamed to '{1}'", UI.FileName, newFileName), ILogWriter.LineStyle.Proggress)
                UI.FileName = newFileName
            End If
        Next

    End Sub

    ''' <summary>
    ''' Strips a trailing " cz " plus four digits, compared case-insensitively, e.g. "Invoice CZ
    ''' 0001" gives "Invoice"; names without that suffix are returned unchanged.
    ''' </summary>
    Private Function ParseTemplateCode(FileName As String) As String
        Dim aTemplate As String = LCase(FileName)
        If aTemplate = "" Then Return FileName
        aTemplate = Right(aTemplate, 8)
        If Left(aTemplate, 4) = " cz " And IsNumeric(Right(aTemplate, 4)) Then
            Return Left(FileName, Len(FileName) - 8)
        Else
            Return FileName
        End If
    End Function

    Private Sub RegisterScripts(U As Uploader)
        Dim aCount As Integer = U.UploadInfos.Count
        Dim S(aCount - 1) As ScriptInfo
        For i As Integer = 0 To aCount - 1
            S(i) = New ScriptInfo
            S(i).ApplicationCode = pCurrentApp
            S(i).ApplicationVersion = pCurrentVer
            S(i).DatabaseName = pCurrentDB
            S(i).ScriptName = U.UploadInfos(i).FileName
            ' The start position skips the project prefix, "\Database\", the database name and its
            ' separator, e.g. for "APP1.0\Database\Main\Views" it is 6 + 4 + 12 = 22, where
            ' "Views" starts.
            S(i).Folder = Mid(pCurrentPath, Len(pCurrentApp & pCurrentVer & pCurrentDB) + 12)
            S(i).FileNameUID = U.UploadInfos(i).FileNameUID
            S(i).Description = ""
            ' ScriptName was taken before ".sql" is added, so the registered name has no extension
            ' while the upload's does.
            U.UploadInfos(i).FileName = U.UploadInfos(i).FileName & ".sql"
        Next

        ProjectService.NewScripts(S)
    End Sub

    ''' <summary>
    ''' Registers generic files; the extension is appended first so the registered FileName and the
    ''' upload name both carry it.
    ''' </summary>
    Private Sub RegisterFiles(U As Uploader)
        Dim aCount As Integer = U.UploadInfos.Count
        Dim S(aCount - 1) As Dalroria.FileInfo

        For i As Integer = 0 To aCount - 1
            U.UploadInfos(i).FileName &= U.UploadInfos(i).SourceFileType
            S(i) = New Dalroria.FileInfo
            S(i).ApplicationCode = pCurrentApp
            S(i).ApplicationVersion = pCurrentVer
            S(i).FileName = U.UploadInfos(i).FileName
            ' The start position skips the project prefix and "\Files\", e.g. "APP1.0\Files\Bin"
            ' gives Mid from 14, "Bin".
            S(i).FilePath = Mid(pCurrentPath, Len(pCurrentApp & pCurrentVer) + 8)
            S(i).FileNameUID = U.UploadInfos(i).FileNameUID
            S(i).Description = ""
            S(i).StorageName = "Files"
        Next

        ProjectService.NewFiles(S)
    End Sub

    ''' <summary>
    ''' Copies changed files from a source folder into the local folder of the current tree path.
    ''' The source is the first non-blank line of _src.txt in the target folder, or a chosen folder
    ''' when that line is empty. Holding Ctrl makes it a preview that logs without copying. Only
    ''' files already present in the target are considered; files found only in the source are
    ''' reported as not found.
    ''' </summary>
    Public Sub UpdateFiles()
        ' E.g. SourceFiles "C:\Src" and path "APP1.0\Files\Bin" give "C:\Src\APP 1.0\Files\Bin".
        ' File.ReadAllText throws when _src.txt does not exist, and OnAction logs that exception.
        Dim Target As String = Path.Combine(Parent.Config.SourceFiles, pCurrentApp & " " & pCurrentVer & pCurrentPath.Substring(Len(pCurrentApp & pCurrentVer)))
        Dim Source As String = GetFirstLine(File.ReadAllText(Path.Combine(Target, "_src.txt")))

        Dim Copy As Boolean = IsCtlrPressed()

        If String.IsNullOrEmpty(Source) Then
            If String.IsNullOrEmpty(pLastSource) Then pLastSource = Parent.Config.ApplicationPath
            With New FolderBrowserDialog
                .ShowNewFolderButton = False
                .SelectedPath = pLastSource

                If .ShowDialog(Parent) = DialogResult.OK Then
                    Source = .SelectedPath
                Else
                    Return
                End If
            End With
        End If
        pLastSource = Source

        Parent.Log.WriteLine("Update files" & If(Copy, " PREVIEW", ""), ILogWriter.LineStyle.Title)
        Parent.Log.WriteLine("from: " + Source, ILogWriter.LineStyle.Description)
        Parent.Log.WriteLine("to: " + Target, ILogWriter.LineStyle.Description)

        Dim counter As Integer = 0

        ' Only the top level of the source folder is compared.
        For Each fileSrc As String In Directory.GetFiles(Source)
            Dim fileName As String = Path.GetFileName(fileSrc)
            Dim fileTarget As String = Path.Combine(Target, fileName)

            If File.Exists(fileTarget) Then
                Dim srcHash As String = Tools.GetFileMD5(fileSrc)
                Dim dstHash As String = Tools.GetFileMD5(fileTarget)

                ' Equal MD5 hashes mean identical content; otherwise the source is copied unless
                ' its minute-normalised write time is older than the target's, so equal times with
                ' different content still count as updated.
                If srcHash = dstHash Then
                    Parent.Log.WriteLine(fileName & vbTab & "identic", ILogWriter.LineStyle.Proggress)
                Else

                    Dim srcFileDate As DateTime = Tools.FixDate(New IO.FileInfo(fileSrc).LastWriteTime, Tools.DateAccuracy.Minute)
                    Dim tgtFileDate As DateTime = Tools.FixDate(New IO.FileInfo(fileTarget).LastWriteTime, Tools.DateAccuracy.Minute)
                    If srcFileDate < tgtFileDate Then
                        Parent.Log.WriteLine(fileName & vbTab & "older", ILogWriter.LineStyle.Err)
                    Else
                        Parent.Log.WriteLine(fileName & vbTab & "updated", ILogWriter.LineStyle.Message)
                        If Not Copy Then
                            File.Copy(fileSrc, fileTarget, True)
                        End If
                        counter += 1
                    End If
                End If
            Else
                Parent.Log.WriteLine(fileName & vbTab & "not found", ILogWriter.LineStyle.Err)
            End If
        Next

        Parent.Log.WriteLine("Updated files: " & vbTab & counter.ToString(), ILogWriter.LineStyle.Description)

    End Sub

    ''' <summary>
    ''' Sends check-out requests for the selected rows. A row checked out by someone else aborts
    ''' before any request; disabled rows are skipped after that test, and rows already held by this
    ''' user are sent again. Returns True whenever a request was attempted, including when
    ''' HandleWseException handled a service error, and False for an empty selection or when nothing
    ''' was left to send.
    ''' </summary>
    Public Function Check() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Return False

        Dim aList As New ArrayList
        Dim aTag As String
        Dim LogIndex As Integer
        Parent.Log.WriteLine("Check files:" & vbTab, ILogWriter.LineStyle.Title)
        LogIndex = Parent.Log.WriteLine("Collecting informations:" & vbTab, ILogWriter.LineStyle.Message)
        For Each I As ListViewItem In Parent.ListView.SelectedItems
            aTag = LCase(I.SubItems.Item("CheckOwner").Text)
            If aTag <> "" AndAlso aTag <> pCurrentLogin Then Throw New Exception("Unable to check item checked with some one else")
            If Left(I.Tag, 9) = "DISABLED_" Then Continue For
            aList.Add(I.Tag)
            Parent.Log.WriteLine(I.SubItems.Item("FileState").Tag, ILogWriter.LineStyle.Proggress)
        Next
        Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)

        If aList.Count > 0 Then
            LogIndex = Parent.Log.WriteLine("Sending check requests:" & vbTab, ILogWriter.LineStyle.Message)
            Try
                ProjectService.CheckFiles(aList.ToArray(GetType(String)))
            Catch Ex As Exception
                HandleWseException(Ex)
            End Try
            Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Return True
        Else
            Parent.Log.WriteLine("No files to check", ILogWriter.LineStyle.Message, LogIndex)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Every selected row must be checked out by the current user or the whole action throws;
    ''' disabled rows pass that test and are logged but not sent.
    ''' </summary>
    Public Function UnCheck() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Return False

        Dim aList As New ArrayList
        Dim aTag As String
        Dim LogIndex As Integer
        Parent.Log.WriteLine("UnCheck files:" & vbTab, ILogWriter.LineStyle.Title)
        LogIndex = Parent.Log.WriteLine("Collecting informations:" & vbTab, ILogWriter.LineStyle.Message)
        For Each I As ListViewItem In Parent.ListView.SelectedItems
            aTag = LCase(I.SubItems.Item("CheckOwner").Text)
            If aTag = "" Then Throw New Exception("Unable to uncheck unchecked item")
            If aTag <> pCurrentLogin Then Throw New Exception("Unable to uncheck item checked with some one else")
            If Left(I.Tag, 9) <> "DISABLED_" Then
                aList.Add(I.Tag)
            End If
            Parent.Log.WriteLine(I.SubItems.Item("FileState").Tag, ILogWriter.LineStyle.Proggress)
        Next
        Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)
        If aList.Count > 0 Then
            LogIndex = Parent.Log.WriteLine("Sending uncheck requests:" & vbTab, ILogWriter.LineStyle.Message)
            Try
                ProjectService.UnCheckFiles(aList.ToArray(GetType(String)))
            Catch Ex As Exception
                HandleWseException(Ex)
            End Try
            Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Return True
        Else
            Parent.Log.WriteLine("No files to uncheck", ILogWriter.LineStyle.Message, LogIndex)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Only unchecked rows may be removed; the confirmation lists the names to be sent, and
    ''' answering No throws OperationCanceledException, which OnAction logs. After a successful call
    ''' the rows are removed from the list by key, which equals the Tag sent; a service error
    ''' returns False and keeps them.
    ''' </summary>
    Public Function RemoveFiles() As Boolean
        If Parent.ListView.SelectedItems.Count = 0 Then Return False

        Dim aMessage As New StringBuilder
        aMessage.AppendLine("Delete selected files?")
        aMessage.AppendLine()
        Dim aList As New ArrayList
        Dim aTag As String
        Dim LogIndex As Integer
        Parent.Log.WriteLine("Remove files:" & vbTab, ILogWriter.LineStyle.Title)
        LogIndex = Parent.Log.WriteLine("Collecting informations:" & vbTab, ILogWriter.LineStyle.Message)
        For Each I As ListViewItem In Parent.ListView.SelectedItems
            aTag = LCase(I.SubItems.Item("CheckOwner").Text)
            If aTag <> "" Then Throw New Exception("Unable to remove checked file")
            If Left(I.Tag, 9) <> "DISABLED_" Then
                aList.Add(I.Tag)
                aMessage.AppendLine(I.Text)
            End If
            Parent.Log.WriteLine(I.SubItems.Item("FileState").Tag, ILogWriter.LineStyle.Proggress)
        Next
        Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)
        If aList.Count > 0 Then
            If MsgBox(aMessage.ToString(), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.No Then Throw New OperationCanceledException
            LogIndex = Parent.Log.WriteLine("Sending remove requests:" & vbTab, ILogWriter.LineStyle.Message)
            Try
                ProjectService.RemoveFiles(aList.ToArray(GetType(String)))
            Catch Ex As Exception
                HandleWseException(Ex)
                Return False
            End Try
            Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)
            For Each D As String In aList
                Parent.ListView.Items.RemoveByKey(D)
            Next
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Return True
        Else
            Parent.Log.WriteLine("No files to remove", ILogWriter.LineStyle.Message, LogIndex)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds one UploadInfo per selected, non-disabled row, taking every field from the row: the
    ''' Guid from the FileName Tag, the CheckID from the CheckOwner Tag, the local path from the
    ''' FileState Tag and the base build from the Actual text. A linked row's owner text is
    ''' "Linked", so it fails the owner test. The upload then runs in the background with the tag
    ''' "commit".
    ''' </summary>
    Public Sub Commit()
        If Parent.ListView.SelectedItems.Count = 0 Then Return
        Dim U As New Uploader(ProjectService, Parent)
        Dim aTag As String
        For Each I As ListViewItem In Parent.ListView.SelectedItems

            If Left(I.Tag, 9) = "DISABLED_" Then Continue For

            aTag = LCase(I.SubItems.Item("CheckOwner").Text)
            If aTag = "" Then Throw New Exception("Unable to commit out unchecked item")
            If aTag <> pCurrentLogin Then Throw New Exception("Unable to commit out item checked with some one else")
            Dim UI As New UploadInfo
            UI.FileNameUID = New Guid(I.SubItems("FileName").Tag.ToString)
            UI.CheckID = I.SubItems.Item("CheckOwner").Tag
            UI.SourceFile = I.SubItems.Item("FileState").Tag
            UI.FileName = I.SubItems.Item("FileName").Text
            ' The size is read from the local copy, so a missing local file makes Commit throw
            ' here.
            UI.FileSize = New IO.FileInfo(UI.SourceFile).Length
            UI.BasedOnBuild = I.SubItems.Item("Actual").Text
            U.UploadInfos.Add(UI)
        Next
        U.DescribeFiles()
        Parent.Log.WriteLine("Commit files:", ILogWriter.LineStyle.Title)
        Parent.RunBackgroundProces(U, Me, "commit")
    End Sub

    ''' <summary>
    ''' Shows the flag dialog with host events suspended. With Parameter 1 and a non-zero Operation
    ''' the selected, unchecked, non-disabled rows are flagged; with another parameter a non-zero
    ''' Operation is applied to the whole application version through ChangeFlags; Operation 0 does
    ''' nothing. Parameter 1 with no selection sends nothing.
    ''' </summary>
    Public Sub Flag()
        Dim FFlag As New frmSetFlag
        Parent.StopEvents = True
        FFlag.ShowDialog(Parent)
        Parent.StopEvents = False
        Dim Oper As Integer = FFlag.Operation
        If FFlag.Parameter = 1 AndAlso FFlag.Operation <> 0 Then
            Dim aList As New ArrayList
            Dim LogIndex As Integer
            Parent.Log.WriteLine("Flag files:" & vbTab, ILogWriter.LineStyle.Title)
            LogIndex = Parent.Log.WriteLine("Collecting informations:" & vbTab, ILogWriter.LineStyle.Message)
            If Parent.ListView.SelectedItems.Count > 0 Then
                For Each I As ListViewItem In Parent.ListView.SelectedItems
                    If Left(I.Tag, 9) = "DISABLED_" Then Continue For

                    If LCase(I.SubItems("CheckOwner").Text) <> "" Then Throw New Exception("Build flag can be set only for unchecked files")
                    aList.Add(I.Tag)
                    Parent.Log.WriteLine(I.SubItems.Item("FileState").Tag, ILogWriter.LineStyle.Proggress)
                Next
                Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)
                LogIndex = Parent.Log.WriteLine("Sending flag requests:" & vbTab, ILogWriter.LineStyle.Message)
                Try
                    ProjectService.FlagFiles(aList.ToArray(GetType(String)), Oper)
                Catch Ex As Exception
                    HandleWseException(Ex)
                End Try
                Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Message, LogIndex)
                Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            End If
        ElseIf FFlag.Operation <> 0 Then
            ProjectService.ChangeFlags(pCurrentApp, pCurrentVer, FFlag.Operation, FFlag.Parameter)
        End If
        FFlag = Nothing
    End Sub

    ''' <summary>
    ''' Opens the single selected row's local copy through its shell association and falls back to
    ''' the Open With dialog when that throws. With CheckBefore the file is checked out and the list
    ''' reloaded first, and nothing opens when Check sends no request.
    ''' </summary>
    Public Sub OpenFile(ByVal CheckBefore As Boolean)
        If Parent.ListView.SelectedItems.Count <> 1 Then Return
        Dim aPath As String = Parent.ListView.SelectedItems(0).SubItems("FileState").Tag
        If aPath = "" Then Return
        If CheckBefore Then
            If Check() Then
                LoadFiles()
                ShowFiles()
                Try
                    Process.Start(aPath)
                Catch ex As Exception
                    Shell("rundll32.exe shell32.dll,OpenAs_RunDLL " & aPath, AppWinStyle.MinimizedFocus)
                End Try
            End If
        Else
            Try
                Process.Start(aPath)
            Catch ex As Exception
                Shell("rundll32.exe shell32.dll,OpenAs_RunDLL " & aPath, AppWinStyle.MinimizedFocus)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the folder holding the selected row's local copy, with the same fallback as OpenFile.
    ''' </summary>
    Public Sub OpenFolder()
        If Parent.ListView.SelectedItems.Count <> 1 Then Return
        Dim aPath As String = Parent.ListView.SelectedItems(0).SubItems("FileState").Tag
        If aPath = "" Then Return
        aPath = Path.GetDirectoryName(aPath)
        Try
            Process.Start(aPath)
        Catch ex As Exception
            Shell("rundll32.exe shell32.dll,OpenAs_RunDLL " & aPath, AppWinStyle.MinimizedFocus)
        End Try
    End Sub

    Public Sub ViewHistory()
        If Parent.ListView.SelectedItems.Count = 0 Then Return
        Dim I As ListViewItem = Parent.ListView.SelectedItems(0)
        Dim FileName As String = I.SubItems.Item("FileName").Tag
        Dim FileState As String = I.SubItems.Item("FileState").Tag
        ' The second segment of the tree path names the storage root, e.g. "APP1.0\Database\Main"
        ' gives "Database", passed to the history form as "Scripts"; "APP1.0\Templates" gives
        ' "Templates".
        Dim RootName As String = pCurrentPath.Split("\")(1)
        If RootName = "Database" Then RootName = "Scripts"

        Dim D As New XmlDocument
        D.XmlResolver = Nothing
        ' The history document is fetched from the web server by FileNameUID; it needs a FileName
        ' root with a Name attribute and File elements.
        D.Load("http://" & Parent.Config.WebServer & "/Xml/FileHistory.aspx?FileNameUID=" & FileName)

        Dim frm As New frmHistory
        frm.Text = D.SelectSingleNode("/FileName").Attributes("Name").Value
        frm.txtPath.Text = Path.GetDirectoryName(FileState)
        frm.Root = RootName
        frm.Config = Parent.Config

        For Each V As XmlNode In D.SelectNodes("//File")
            Dim aLvi As ListViewItem = frm.ListView1.Items.Add(V.Attributes("Build").Value)
            aLvi.Tag = V.Attributes("UID").Value
            ' A version flagged both beta and final shows the beta icon, since IsBeta is tested
            ' first.
            If V.Attributes("IsBeta").Value = "1" Then
                aLvi.ImageKey = "red"
            ElseIf V.Attributes("IsFinal").Value = "1" Then
                aLvi.ImageKey = "green"
            Else
                aLvi.ImageKey = "none"
            End If
            aLvi.SubItems.Add(CDate(V.Attributes("Date").Value).ToString).Name = "Date"
            aLvi.SubItems.Add(V.Attributes("User").Value)
            aLvi.SubItems.Add(V.Attributes("Description").Value)
        Next

        frm.ShowDialog(Parent)
        frm = Nothing

    End Sub

    ''' <summary>
    ''' Asks whether the build is beta or final, throws OperationCanceledException on cancel, and
    ''' then asks the service to create the build for the current application and version.
    ''' </summary>
    Public Sub CreateBuild()
        Dim IsBeta As Boolean
        Dim frm As New frmBuild

        If frm.ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
            IsBeta = frm.IsBeta
        Else
            Throw New OperationCanceledException
        End If
        frm = Nothing

        Parent.Refresh()
        ProjectService.CreateBuild(pCurrentApp, pCurrentVer, IsBeta)
    End Sub

    ''' <summary>
    ''' Concatenates local .sql files into one script file chosen through a save dialog. At the
    ''' database folder itself the Formulas, Scalar functions, Views, Functions and Stored
    ''' procedures folders are written in that order; anywhere below, only the current folder and
    ''' its subfolders are. Errors are logged instead of thrown.
    ''' </summary>
    Public Sub GenerateScript()
        Try
            Dim LocalFolder As String = Parent.Config.SourceFiles & "\" & pCurrentApp & " " & pCurrentVer & "\Scripts\" & pCurrentDB
            Dim aFolder As String = Parent.Config.SourceFiles & "\" & pCurrentPath
            Dim sFile As String = Parent.Config.NewFiles & "\Build " & Now.ToString("yyyy-MM-dd") & ".sql"

            If String.IsNullOrEmpty(pLastScriptTarget) Then pLastScriptTarget = Parent.Config.NewFiles

            ' Same tree-to-local mapping as runscripts, e.g. "C:\Src\APP1.0\Database\Main" becomes
            ' "C:\Src\APP 1.0\Scripts\Main", which equals LocalFolder and selects the five-folder
            ' list.
            aFolder = aFolder.Replace(pCurrentApp & pCurrentVer & "\Database\", pCurrentApp & " " & pCurrentVer & "\Scripts\")
            Dim aFolders As New List(Of String)
            If LocalFolder = aFolder Then
                aFolders.Add(LocalFolder & "\Formulas")
                aFolders.Add(LocalFolder & "\Scalar functions")
                aFolders.Add(LocalFolder & "\Views")
                aFolders.Add(LocalFolder & "\Functions")
                aFolders.Add(LocalFolder & "\Stored procedures")
            Else
                aFolders.Add(aFolder)
            End If

            Dim Dlg As New SaveFileDialog
            Dlg.InitialDirectory = pLastScriptTarget
            Dlg.FileName = Path.GetFileName(sFile)
            If Dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                sFile = Dlg.FileName
                pLastScriptTarget = Path.GetDirectoryName(sFile)
            Else
                Return
            End If
            Dlg = Nothing

            Dim Messages As New StringBuilder

            Dim FilesCount As Integer

            Dim aLogIndex As Integer
            Parent.Log.WriteLine("Generování scriptu", ILogWriter.LineStyle.Title)
            aLogIndex = Parent.Log.WriteLine("Create file " & sFile, ILogWriter.LineStyle.Proggress)
            Dim aFile As StreamWriter
            ' CreateText returns a UTF-8 writer that writes no byte order mark, so the 3-byte
            ' preamble is written straight to the base stream before any text is buffered, making
            ' it the first bytes of the file.
            aFile = New IO.FileInfo(sFile).CreateText
            Parent.Log.WriteLine("Create file " & sFile & vbTab & "OK", ILogWriter.LineStyle.Proggress, -2, True)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            aFile.BaseStream.Write(New UTF8Encoding(True).GetPreamble, 0, 3)
            aFile.WriteLine("/****************************************************************************************************************************************************")
            aFile.WriteLine("/")
            aFile.WriteLine("/    Generated by BridaTia 2022 " & Now.ToString("yyyy-MM-dd HH:mm:ss"))
            aFile.WriteLine("/")
            aFile.WriteLine("****************************************************************************************************************************************************/")
            aFile.WriteLine()
            aFile.WriteLine()

            Dim FlPos As Integer = 0
            Dim StartTime As Double = DateAndTime.Timer

            ' Folders that do not exist locally are skipped.
            For Each aPath As String In aFolders
                If Directory.Exists(aPath) Then
                    FlPos += ScriptFolder(aFile, aPath, LocalFolder)
                End If
            Next

            aFile.WriteLine("--done")
            aFile.Close()
            StartTime = DateAndTime.Timer() - StartTime

            Dim aFI As New IO.FileInfo(sFile)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
            Parent.Log.WriteLine(sFile & vbTab & "Completed in " & StartTime.ToString("0.0 s"), ILogWriter.LineStyle.Title)
            Parent.Log.WriteLine("files count:" & vbTab & FlPos.ToString("# ##0").Trim, ILogWriter.LineStyle.Description)
            Parent.Log.WriteLine("total size:" & vbTab & (aFI.Length / 1024).ToString("# ##0 kB").Trim, ILogWriter.LineStyle.Description)
            If MsgBox("Open generated file?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "") = MsgBoxResult.Yes Then Process.Start(sFile)
        Catch ex As Exception
            Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every .sql file of Path and then of each subfolder to SW, each with a banner and a
    ''' closing GO, and returns how many files were counted. A folder whose name starts with "_" is
    ''' written as skipped and not descended into; files starting with "_" get a skipped banner but
    ''' still count. Root only shortens folder names for the log.
    ''' </summary>
    Public Function ScriptFolder(SW As StreamWriter, Path As String, Root As String) As Integer
        Dim tabs As Integer = Path.Length + 2
        Dim aLastFolder As String = ""
        Dim aFolder As String
        Dim FlPos As Integer = 0
        Dim Dir As New IO.DirectoryInfo(Path)

        If Dir.Name.StartsWith("_") Then
            SW.WriteLine("/****************************************************************************************************************************************************")
            SW.WriteLine("/    " & Dir.FullName)
            SW.WriteLine("/    skipped")
            SW.WriteLine("****************************************************************************************************************************************************/")
            Parent.Log.WriteLine(Dir.Name & vbTab & "skipped" & vbTab, ILogWriter.LineStyle.Proggress, -2, True)
            Return 0
        End If

        Dim Scripts As Array = Dir.GetFiles("*.sql", SearchOption.TopDirectoryOnly)
        Dim BuildFilePath As String = System.IO.Path.Combine(Path, "build_order.sql")
        ' When build_order.sql exists its lines decide the order through
        ' PriorizedFileInfoComparer; the file itself is left out of the output below.
        If File.Exists(BuildFilePath) Then
            Dim BuildOrder As String() = File.ReadAllLines(BuildFilePath)
            Array.Sort(Scripts, New PriorizedFileInfoComparer(BuildOrder))
        Else
            Array.Sort(Scripts, New FileInfoComparer)
        End If

        Dim codePage As String

        For Each aScript As System.IO.FileInfo In Scripts
            If aScript.Name.ToLower = "build_order.sql" Then Continue For
            FlPos += 1


            aFolder = Mid(aScript.DirectoryName, Root.Length + 2)
            If aFolder <> aLastFolder Then
                Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
                Parent.Log.WriteLine(aFolder, ILogWriter.LineStyle.Description)
                aLastFolder = aFolder
            End If

            Parent.Log.WriteLine(aScript.Name, ILogWriter.LineStyle.Proggress)
            If aScript.Name.StartsWith("_") Then
                SW.WriteLine("/****************************************************************************************************************************************************")
                SW.WriteLine("/    " & aScript.FullName)
                SW.WriteLine("/    skipped")
                SW.WriteLine("****************************************************************************************************************************************************/")
                Parent.Log.WriteLine(aScript.Name & vbTab & "skipped" & vbTab, ILogWriter.LineStyle.Proggress, -2, True)
            Else
                SW.WriteLine("/****************************************************************************************************************************************************")
                SW.WriteLine("/    " & aScript.FullName)
                SW.WriteLine("****************************************************************************************************************************************************/")
                Dim ScriptText As String = ""
                Dim Row As String = ""
                ' Code page 1250 is the default, but detection from byte order marks is on, so a
                ' file with a UTF-8 or UTF-16 mark is read in that encoding; CurrentEncoding
                ' reflects the result once reading has started.
                Dim aReader As System.IO.StreamReader = New System.IO.StreamReader(aScript.FullName, System.Text.Encoding.GetEncoding(1250), True)
                While Not aReader.EndOfStream
                    ' Lines are trimmed on the right only, so indentation is kept.
                    Row = RTrim(aReader.ReadLine)
                    SW.WriteLine(Row)
                End While

                Select Case aReader.CurrentEncoding.CodePage
                    Case 65001
                        codePage = "UTF-8"
                    Case 1200
                        codePage = "UTF-16"
                    Case Else
                        codePage = "CP-" & aReader.CurrentEncoding.CodePage
                End Select
                aReader.Close()

                ' Row still holds the last line read, so a file whose last line already ends with
                ' GO gets a blank line instead of a second GO.
                If UCase(Row).EndsWith("GO") Then SW.WriteLine("") Else SW.WriteLine("GO")
                SW.WriteLine("")
                SW.WriteLine("")
                Parent.Log.WriteLine(aScript.Name & vbTab & codePage & vbTab & (aScript.Length / 1024).ToString("0.0 kB"), ILogWriter.LineStyle.Proggress, -2, True)
            End If
        Next

        ' Subfolders follow all files of this folder, each through the same rules.
        For Each DS As DirectoryInfo In Dir.GetDirectories
            FlPos += ScriptFolder(SW, DS.FullName, Root)
        Next

        Return FlPos
    End Function 'Collecting of all database scripts in one file

    ''' <summary>
    ''' Database last chosen in SelectDB; preselected in the next dialog and cleared by Login.
    ''' </summary>
    Dim LastDB As String

    ''' <summary>
    ''' Lists databases whose names start with the part of pCurrentDB before its first dot, e.g.
    ''' "Main.Ext" gives LIKE 'Main%' and "" lists all. Query errors are ignored and leave the list
    ''' empty. The OK button starts disabled unless LastDB was found. Returns the chosen name, also
    ''' stored in LastDB, or "" when the dialog is cancelled.
    ''' </summary>
    Public Function SelectDB() As String
        Dim frmSelect As New frmSelectDB

        Dim aCmd As SqlCommand = Parent.Config.SqlCommand

        Try
            'Collection of databases
            aCmd.CommandText = String.Format("select [name] from sysdatabases where [name] like '{0}%'", SqlEscape(pCurrentDB.Split(".")(0)))
            aCmd.Connection.Open()
            ' Switches to master, where sysdatabases lists every database on the server.
            aCmd.Connection.ChangeDatabase("Master")
            Dim aReader As SqlDataReader = aCmd.ExecuteReader
            Dim aName As String
            While aReader.Read()
                aName = aReader.GetString(0)
                frmSelect.ComboBox1.Items.Add(aName)
                If aName = LastDB Then frmSelect.ComboBox1.SelectedItem = aName
            End While

        Catch
            'Continue
        Finally
            aCmd.Connection.Close()
        End Try

        aCmd = Nothing

        With frmSelect
            If .ComboBox1.SelectedIndex = -1 Then
                .btnOK.Enabled = False
            End If
            If .ShowDialog(Parent) = Windows.Forms.DialogResult.OK Then
                LastDB = .ComboBox1.SelectedItem
                Return LastDB
            End If
        End With
        frmSelect = Nothing

        Return ""
    End Function

    ''' <summary>
    ''' Runs every .sql file below FolderPath in silent mode, which always uses a transaction; an
    ''' exception from one file stops the loop and propagates.
    ''' </summary>
    Public Sub ExecuteScriptFolder(DBName As String, FolderPath As String)
        For Each aFile As String In Directory.GetFiles(FolderPath, "*.sql", SearchOption.AllDirectories)
            ExecuteScriptFile(DBName, aFile, True)
            Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)
        Next
    End Sub

    ''' <summary>
    ''' Holding Ctrl on a non-silent run asks whether to run without a transaction; OK runs without
    ''' one, Cancel runs nothing.
    ''' </summary>
    Public Sub ExecuteScriptFile(DBName As String, FilePath As String, silent As Boolean)
        Dim userTransaction As Boolean = True

        If Not silent AndAlso IsCtlrPressed() Then
            If MsgBox("Execute script without transaction?", MsgBoxStyle.OkCancel, Path.GetFileNameWithoutExtension(FilePath)) <> MsgBoxResult.Ok Then
                Return
            End If
            userTransaction = False

        End If

        ExecuteScriptFile(DBName, FilePath, silent, userTransaction)
    End Sub

    ''' <summary>
    ''' Reads the modifier state at the moment of the call, so it reflects Ctrl being held while the
    ''' action runs.
    ''' </summary>
    Public Function IsCtlrPressed() As Boolean
        Return ((Control.ModifierKeys And Keys.Control) = Keys.Control)
    End Function

    ''' <summary>
    ''' Reads the file (code page 1250 unless a byte order mark says otherwise), splits it at lines
    ''' consisting only of GO, and runs each non-blank batch on one connection. With a transaction
    ''' the first failing batch rolls everything back; without one each failure is logged and the
    ''' next batch runs. Failures surface as an exception naming the batch number and its text.
    ''' </summary>
    Public Sub ExecuteScriptFile(DBName As String, FilePath As String, silent As Boolean, useTransaction As Boolean)
        Parent.Log.WriteLine(FilePath, ILogWriter.LineStyle.Message)

        Dim Script As String
        Dim Reader As New StreamReader(FilePath, System.Text.Encoding.GetEncoding(1250), True)
        Script = Reader.ReadToEnd()
        Reader.Close()

        Dim Batchs() As String
        ' Multiline makes ^ and $ match at line boundaries, so GO separates batches only when
        ' alone on its line, in any case; e.g. "A\r\nGO\r\nB" yields the text before and after the
        ' GO line, while "SELECT 'GO'" is not split.
        Dim Splitter As New Regex("^\s*GO\s*$", RegexOptions.IgnoreCase Or RegexOptions.Multiline)
        Batchs = Splitter.Split(Script)

        Dim strBatch As String = ""
        ' The count includes blank pieces, which are skipped below, so the progress numbers may
        ' end below this total.
        Dim BatchCount As Int32 = Batchs.Length
        Dim Pos As Int32 = 0

        Dim aCmd As SqlCommand = Parent.Config.SqlCommand
        With aCmd
            .CommandType = CommandType.Text
            Try
                .Connection.Open()
                If DBName <> "" Then Parent.Log.WriteLine("USE " & DBName.ToUpper, ILogWriter.LineStyle.Description)
                .Connection.ChangeDatabase(DBName)
                If useTransaction Then
                    If Not silent Then Parent.Log.WriteLine("BEGIN TRAN", ILogWriter.LineStyle.Description)
                    ' Once a local transaction is open SqlClient requires the command's
                    ' Transaction property to be set, so it is assigned here.
                    .Transaction = .Connection.BeginTransaction
                End If

                If Not silent Then Parent.Log.WriteLine("EXECUTING", ILogWriter.LineStyle.Description)
                If Not silent Then Parent.Log.WriteLine("", ILogWriter.LineStyle.Description)

                For Each strBatch In Batchs '- provedeni
                    ' Pieces that are empty once CR-LF pairs and surrounding spaces are removed
                    ' are not sent.
                    If Trim(Replace(strBatch, vbCrLf, "")) = "" Then
                        '-- zadny script
                    Else
                        .CommandText = strBatch
                        Pos += 1
                        Parent.Log.WriteLine("batch " & Pos & "/" & BatchCount, ILogWriter.LineStyle.Proggress, -2, True)
                        Try
                            .ExecuteNonQuery()
                        Catch ex As Exception
                            If useTransaction Then
                                Throw
                            Else
                                Parent.Log.WriteLine(GetFirstLine(strBatch), ILogWriter.LineStyle.Proggress)
                                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
                            End If
                        End Try
                    End If
                Next
                If useTransaction Then
                    If Not silent Then Parent.Log.WriteLine("COMMIT TRAN", ILogWriter.LineStyle.Description)
                    .Transaction.Commit()
                End If
                Parent.Log.WriteLine("OK", ILogWriter.LineStyle.Description)

            Catch ex As Exception
                ' Rollback runs only when a transaction was started; the new exception reports Pos
                ' and the batch being run, with tabs replaced by spaces.
                If useTransaction AndAlso .Transaction IsNot Nothing Then .Transaction.Rollback()
                Throw New Exception("Error in batch no. " & Pos & vbCrLf & Trim(strBatch.Replace(vbTab, "    ")) & vbCrLf & vbCrLf & ex.Message)

            Finally
                .Connection.Close()
            End Try

        End With
        aCmd = Nothing
    End Sub

    ''' <summary>
    ''' Returns the first line with non-space content, untrimmed; splitting on CR and LF separately
    ''' turns CRLF into empty pieces that are skipped, e.g. "\r\n  \r\nSELECT 1" gives "SELECT 1",
    ''' and text without content gives "".
    ''' </summary>
    Private Function GetFirstLine(script As String) As String

        For Each l As String In script.Split(New Char() {ControlChars.Lf, ControlChars.Cr})
            If Not String.IsNullOrEmpty(l) AndAlso Len(Trim(l)) > 0 Then Return l
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' Runs sp_depends for the name in the chosen database, skips its first result set and logs the
    ''' first column of each row of the second; "not found" is logged when no row was read,
    ''' including after an error.
    ''' </summary>
    Public Sub ShowDependency(DBName As String, Name As String)
        Dim FlPos As Integer

        Parent.Log.WriteLine(String.Format("Depends on {0}:", Name), ILogWriter.LineStyle.Proggress, -1, False, True)

        Dim aCmd As SqlCommand = Parent.Config.SqlCommand
        With aCmd
            .CommandType = CommandType.Text
            Try
                .Connection.Open()
                If DBName <> "" Then .Connection.ChangeDatabase(DBName)
                .CommandText = String.Format("EXEC sp_depends '{0}'", SqlEscape(Name))
                Dim aReader As SqlDataReader = .ExecuteReader()
                If aReader.NextResult Then
                    While aReader.Read
                        Parent.Log.WriteLine(aReader.GetString(0), ILogWriter.LineStyle.Proggress, -1, False, True)
                        FlPos += 1
                    End While
                End If
            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, True)
            Finally
                .Connection.Close()
            End Try
        End With
        aCmd = Nothing
        If FlPos = 0 Then Parent.Log.WriteLine("not found", ILogWriter.LineStyle.Proggress)

    End Sub

    ''' <summary>
    ''' Runs the tSQLt statement with the connection's info messages copied to the log; an error
    ''' from the run is logged, not thrown. A second command then reads tsqlt.TestResult into
    ''' pTestResults and redraws the list so the Result column shows each outcome. Errors in that
    ''' second step are ignored.
    ''' </summary>
    Public Sub ExecuteTest(DBName As String, Sql As String)
        Parent.Log.WriteLine(Sql, ILogWriter.LineStyle.Title, -1, False, True)
        Parent.Log.WriteLine("", ILogWriter.LineStyle.Description, -1, False, True)
        Dim aCmd As SqlCommand = Parent.Config.SqlCommand

        With aCmd
            .CommandType = CommandType.Text
            Try
                .Connection.Open()
                If DBName <> "" Then .Connection.ChangeDatabase(DBName)
                .CommandText = Sql

                ' The handler is attached before the command runs so its messages reach the log
                ' while it executes.
                AddHandler .Connection.InfoMessage, AddressOf Me.OnSqlInfoMessage

                .ExecuteNonQuery()
            Catch ex As Exception
                Parent.Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err, -1, False, True)
            Finally
                .Connection.Close()
            End Try
        End With

        aCmd = Nothing
        aCmd = Parent.Config.SqlCommand

        With aCmd
            .CommandType = CommandType.Text
            Try
                .Connection.Open()
                If DBName <> "" Then .Connection.ChangeDatabase(DBName)
                .CommandText = "select Class,TestCase,Result from tsqlt.TestResult"
                ' CloseConnection closes the connection together with the reader; the Finally
                ' closes it as well.
                Dim aReader As SqlDataReader = .ExecuteReader(CommandBehavior.CloseConnection)

                While aReader.Read
                    SetTestResult(aReader.GetString(0), aReader.GetString(1), aReader.GetString(2))
                End While

                ShowFiles()

            Catch e As Exception
            Finally
                .Connection.Close()
            End Try
        End With
        aCmd = Nothing

    End Sub

    ''' <summary>
    ''' Drops a lower-case "test" prefix from both parts and stores the result under "group.name",
    ''' replacing an earlier value, e.g. ("testOrders", "testCreate") is stored as "Orders.Create";
    ''' the check is case-sensitive, so "TestCreate" keeps its prefix.
    ''' </summary>
    Private Sub SetTestResult(group As String, name As String, result As String)
        If group.StartsWith("test") Then group = group.Substring(4)
        If name.StartsWith("test") Then name = name.Substring(4)
        Dim testName As String = group & "." & name

        If pTestResults.ContainsKey(testName) Then
            pTestResults(testName) = result
        Else
            pTestResults.Add(testName, result)
        End If
    End Sub

    ''' <summary>
    ''' Copies each SQL Server info message, such as PRINT output, to the log.
    ''' </summary>
    Public Sub OnSqlInfoMessage(sender As Object, e As System.Data.SqlClient.SqlInfoMessageEventArgs)
        Parent.Log.WriteLine(e.Message, ILogWriter.LineStyle.Proggress, -1, False, True)
    End Sub

#End Region

End Class
