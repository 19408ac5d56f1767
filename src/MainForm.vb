Imports System.IO
Imports System.Xml
Imports System.Text

''' <summary>
''' Hosts the plugins that each own a top-level branch of the tree; the selected node decides which
''' plugin is active, and every toolbar, context menu and list event is passed to that plugin by
''' tag.
''' </summary>
Public Class MainForm

  ''' <summary>
  ''' Selects which server query OpenXmlDoc builds and what it writes back into its ByRef Path
  ''' argument.
  ''' </summary>
  Public Enum DocTypes
    ApplicationUpdate
    DataFiles
    Licences
    SignedHash
    LicenceId
  End Enum

  Public Config As Config

  Public WithEvents Log As LogWriter
  Public Uploader As Uploader

  ''' <summary>
  ''' While True, the list double-click, item check, tab change and form activation handlers do not
  ''' forward anything to plugins; MainForm_Activated sets it itself around its own plugin call and
  ''' contact dialog.
  ''' </summary>
  Public StopEvents As Boolean
  Public Applications As Applications
  Public Licences As Licences

  Private pConfigName As String
  ''' <summary>
  ''' Keyed by Plugin.Tag; AddPlugin keeps the keys unique, and GetPlugin throws for an empty or
  ''' unknown key.
  ''' </summary>
  Private pPlugins As New Hashtable
  ''' <summary>
  ''' Tag of the plugin owning the selected node; pCurrentPath holds the backslash-joined path below
  ''' it that TreeView_AfterSelect passed to Activate.
  ''' </summary>
  Private pCurrentTag As String
  Private pCurrentPath As String
  ''' <summary>
  ''' Tag active before the latest selection, used to call DeActivate only when the selection moves
  ''' to a different plugin.
  ''' </summary>
  Private pOldTag As String
  ''' <summary>
  ''' Makes the contact prompt in MainForm_Activated run only on the first activation in which a
  ''' plugin is current.
  ''' </summary>
  Private firstRun As Boolean = True

  ''' <summary>
  ''' The caller and tag are kept here between RunBackgroundProces and RunWorkerCompleted, because
  ''' only the completion handler knows when to report back.
  ''' </summary>
  Private pBackgroundProcesCaller As Plugin
  Private pBackgroundProcesTag As String

  Private pLastItem As ListViewItem 'uchovava posledni vybrany prvek pro test zda se vybra projekt nemeni

  ''' <summary>
  ''' Sorts list items by the text of one column, reading leading version numbers as versions so
  ''' that "1.10 x" comes after "1.9 x" rather than before it.
  ''' </summary>
  Public Class ListViewItemComparer
    Implements IComparer
    Private col As Integer
    Private inv As Boolean

    Public Sub New(ByVal Invert As Boolean)
      MyBase.New()
      col = 0
      inv = Invert
    End Sub

    Public Sub New(ByVal column As Integer, ByVal Invert As Boolean)
      col = column
      inv = Invert
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
      Dim sx As String = ""
      Dim sy As String = ""
      Dim lvx As ListViewItem = CType(x, ListViewItem)
      Dim lvy As ListViewItem = CType(y, ListViewItem)

      ' An item with fewer subitems than the column index sorts as an empty string instead of
      ' throwing.
      If col <= lvx.SubItems.Count - 1 Then
        sx = lvx.SubItems(col).Text
      End If

      If col <= lvy.SubItems.Count - 1 Then
        sy = lvy.SubItems(col).Text
      End If

      ' Version comparison is tried only when both texts contain a space and a dot; the part
      ' before the first space must parse as a Version with at least major and minor, e.g. "2.3.1
      ' (x64)".
      If sx.Contains(" ") AndAlso sx.Contains(".") AndAlso sy.Contains(" ") AndAlso sy.Contains(".") Then
        Try
          Dim vx As New Version(sx.Split(" ")(0))
          Dim vy As New Version(sy.Split(" ")(0))
          If inv Then
            Return vy.CompareTo(vx)
          Else
            Return vx.CompareTo(vy)
          End If
        Catch ex As Exception
        End Try
      End If

      ' String.Compare(String, String) is culture-sensitive; Invert simply swaps the operands to
      ' reverse the order.
      If inv Then
        Return String.Compare(sy, sx)
      Else
        Return String.Compare(sx, sy)
      End If
    End Function

  End Class

  ''' <summary>
  ''' Only stores the configuration name; the Config object itself is built in MainForm_Load once
  ''' the log exists.
  ''' </summary>
  Public Sub New(ByVal ConfigName As String)
    MyBase.New()

    pConfigName = ConfigName

    'This call is required by the Windows Form Designer.
    Me.InitializeComponent()

    'Add any initialization after the InitializeComponent() call.
    WindowHelper.SetCorners(Me)
  End Sub

  ''' <summary>
  ''' Startup order matters: the log must exist before Config, which receives it; the install wizard
  ''' must finish before Config.Load; and plugins are registered before the first tree selection
  ''' activates one. Any exception logs its message and skips every remaining step.
  ''' </summary>
  Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    ToolStrip.ImageScalingSize = New System.Drawing.Size(16, 16)
    ContextStrip.ImageScalingSize = New System.Drawing.Size(16, 16)
    ToolStrip.ImageList = ImageList
    ContextStrip.ImageList = ImageList
    With PropertyGrid
      .Dock = DockStyle.Fill
      .Visible = False
    End With
    With ListView
      .Dock = DockStyle.Fill
      .Visible = False
      .SmallImageList = ImageList
      .Sorting = SortOrder.None
    End With
    With WebBrowser
      .Dock = DockStyle.Fill
      .Visible = False
    End With
    With splHorizontal
      ' Gives the upper pane the available height divided by 1.1, e.g. (600 - 4 - 25) / 1.1 =
      ' 519.09, rounded to 519 pixels, leaving the rest to the log pane.
      .SplitterDistance = CInt((.Height - .SplitterWidth - .Panel2MinSize) / 1.1)
    End With
    StatusLabelPC.Text = My.Resources.Resource.ColumnComputer & ": " & My.Computer.Name
    Log = New LogWriter(RichTextBox)
    Log.Clear()
    Me.Config = New Config(Log, Me, pConfigName)
    Try
      ' OrElse keeps InstallStatus from being read when the configuration document cannot be
      ' opened; either case opens the wizard.
      If Not Me.Config.Doc.Open() OrElse Me.Config.InstallStatus <> "Done" Then
        ' Any wizard result other than OK ends the whole process immediately with End.
        If (New frmInstallWizard With {.Cfg = Me.Config}).ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then
          End
        End If
      End If
      Me.Config.Load(False)
      ' Language resources are extracted and the culture applied before the title is built and
      ' before any plugin is created.
      LngTools.ExtractResource(Me.Config.DefaultLanguage)
      LngTools.ApplyCulture(Me.Config.DefaultLanguage)
      Dim Ver As Version = Reflection.Assembly.GetExecutingAssembly().GetName().Version
      Me.Text = String.Format("{0} {1}", My.Resources.Resource.BridaTia, Ver.ToString(2))
      AddPlugin(New Root(Me))
      AddPlugin(New Users(Me))
      AddPlugin(New Computers(Me))
      ' Licences is kept in a field because UpdateDB needs it for one migration step and it must
      ' be registered before that runs.
      Me.Licences = New Licences(Me)
      AddPlugin(Me.Licences)
      ' Clears the plugin startup output so the log shows the database upgrade from a clean state.
      Log.Clear()
      UpdateDB(Me.Licences)
      Me.Applications = New Applications(Me)
      AddPlugin(Me.Applications)
      If Me.Config.ProjectServiceEnabled Then
        AddPlugin(New ProjectManager(Me))
      End If
      ' Saves the configuration document after all plugins have been created.
      Me.Config.Doc.Save()
      ' Clearing the selection first forces AfterSelect to fire for node 0 even if it was already
      ' selected, so the root plugin is always activated.
      TreeView.SelectedNode = Nothing
      TreeView.SelectedNode = TreeView.Nodes(0)
      UpdateApp()
      Me.Focus()
      ' A null SqlVersion skips this check; otherwise a major version below 14 is only logged as
      ' an error and startup continues.
      If Me.Config.DalroriaVersion = BridaTia.Config.DalroriaVersions.Dalroria22 AndAlso Me.Config.SqlVersion IsNot Nothing AndAlso Me.Config.SqlVersion.Major < 14 Then
        Log.WriteLine("CHYBA KONFIGURACE: Pro Dalroria 22 je vyžadován SQL Server 2017 a novější", ILogWriter.LineStyle.Err)
      End If
      ' ToLower makes the %appcode% placeholder check case-insensitive in both paths; it is an
      ' error only for versions other than Dalroria25.
      If Me.Config.ApplicationPath.ToLower().Contains("%appcode%") OrElse Me.Config.TemplatePath.ToLower().Contains("%appcode%") Then
        If Me.Config.DalroriaVersion <> BridaTia.Config.DalroriaVersions.Dalroria25 Then
          Log.WriteLine("CHYBA KONFIGURACE: Proměnná %appcode% je podporována až od Dalroriau 25", ILogWriter.LineStyle.Err)
        End If
      End If
      If Me.Config.DalroriaVersion = BridaTia.Config.DalroriaVersions.Dalroria25 Then
        If Me.Config.SqlVersion IsNot Nothing AndAlso Me.Config.SqlVersion.Major < 14 Then
          Log.WriteLine("CHYBA KONFIGURACE: Pro Dalroria 25 je vyžadován SQL Server 2017 a novější", ILogWriter.LineStyle.Err)
        End If
        If Not Me.Config.IsNET9Installed Then
          Log.WriteLine("CHYBA KONFIGURACE: Pro Dalroria 25 je vyžadován NET9", ILogWriter.LineStyle.Err)
        End If
      End If
    Catch ex As Exception
      Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
    End Try
  End Sub

  ''' <summary>
  ''' Renders the start page once the form is visible; it needs the Config created in MainForm_Load.
  ''' </summary>
  Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    WebBrowser.DocumentText = CStr(Tools.GetHtml(My.Resources.Resource.Main, Me.Config))
  End Sub

#Region " plugins "
  ''' <summary>
  ''' A duplicate tag throws, which during MainForm_Load lands in its catch and stops the rest of
  ''' the startup sequence.
  ''' </summary>
  Public Sub AddPlugin(ByVal P As Plugin)
    If pPlugins.ContainsKey(P.Tag) Then
      Throw New Exception(String.Format("plugin with tag {0} already exists", P.Tag))
    End If
    pPlugins.Add(P.Tag, P)
  End Sub
  ''' <summary>
  ''' Null or empty tags and unknown tags both throw, so callers that do not catch will propagate
  ''' the error out of their event handler.
  ''' </summary>
  Public Function GetPlugin(ByVal tag As String) As Plugin
    Dim R As Plugin
    If String.IsNullOrEmpty(tag) Then Throw New Exception(String.Format("plugin not found"))
    If pPlugins.ContainsKey(tag) Then
      R = pPlugins(tag)
    Else
      Throw New Exception(String.Format("plugin {0} not found", tag))
    End If
    Return R
  End Function
#End Region

#Region " ToolStrip "
  ''' <summary>
  ''' A toolbar item's Tag must be "pluginTag\command" with exactly one backslash, e.g.
  ''' "abc\Refresh" sends StripButtonClick with "Refresh" to plugin "abc"; other shapes are logged
  ''' as an unknown format.
  ''' </summary>
  Private Sub ToolStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip.ItemClicked
    Try
      Dim s() As String = e.ClickedItem.Tag.ToString.Split("\")
      If s.Length = 2 Then
        Me.GetPlugin(s(0)).HandleAction(Plugin.ActionTypes.StripButtonClick, s(1))
      Else
        Throw New Exception("unknown command format")
      End If
    Catch ex As Exception
      Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
    End Try
  End Sub
#End Region

#Region " context strip "
  ''' <summary>
  ''' Same routing as the toolbar, and context menu commands are also reported to the plugin as
  ''' StripButtonClick.
  ''' </summary>
  Private Sub ContextStrip_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ContextStrip.ItemClicked
    Try
      Dim s() As String = e.ClickedItem.Tag.ToString.Split("\")
      If s.Length = 2 Then
        Me.GetPlugin(s(0)).HandleAction(Plugin.ActionTypes.StripButtonClick, s(1))
      Else
        Throw New Exception("unknown command format")
      End If
    Catch ex As Exception
      Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
    End Try
  End Sub
#End Region

#Region " treeview "
  ''' <summary>
  ''' Stores the edited label in Tag so path building uses the new text, turns editing back off,
  ''' then reruns the selection logic so the plugin is reactivated with the new path. If the edit is
  ''' cancelled, Label is Nothing, and because VB treats Nothing as equal to "", path building falls
  ''' back to the node Name.
  ''' </summary>
  Private Sub TreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles TreeView.AfterLabelEdit
    e.Node.Tag = e.Label
    TreeView.LabelEdit = False
    TreeView_AfterSelect(sender, New TreeViewEventArgs(e.Node, TreeViewAction.Unknown))
  End Sub

  ''' <summary>
  ''' Turns the selected node into a plugin tag and a path. Each node contributes its Tag, or its
  ''' Name when Tag is empty. For a deeper node, the nodes below level 1 form the path and the
  ''' level-1 node gives the tag. A tag with a backslash is split further, e.g. level-1 "X\A" above
  ''' level-2 "B" gives tag "X" and path "A\B".
  ''' </summary>
  Private Sub TreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect
    Try
      Dim N As TreeNode
      Dim s As String
      Dim i As Integer

      pOldTag = pCurrentTag
      N = e.Node
      ' A root node selects its own plugin with an empty path.
      If e.Node.Level = 0 Then
        pCurrentTag = IIf(N.Tag = "", N.Name, N.Tag)
        s = ""
      Else
        s = ""
        ' The walk stops at level 1, so the root node never contributes to the tag or the path.
        While N.Level > 1
          If s = "" Then
            s = IIf(N.Tag = "", N.Name, N.Tag)
          Else
            s = IIf(N.Tag = "", N.Name, N.Tag) & "\" & s
          End If
          N = N.Parent
        End While
        pCurrentTag = IIf(N.Tag = "", N.Name, N.Tag)
        If pCurrentTag.Contains("\") Then
          i = pCurrentTag.IndexOf("\")
          s = pCurrentTag.Substring(i + 1) & IIf(s = "", "", "\" & s)
          pCurrentTag = pCurrentTag.Substring(0, i)
        End If
      End If
      pCurrentPath = s

      'nastavi viditelnost menu
      For Each tsi As ToolStripItem In ToolStrip.Items
        Dim t() As String
        t = tsi.Tag.ToString.Split("\")
        ' A command whose name starts with "!" stays visible for every plugin; all others show
        ' only while their plugin is current. Every item Tag must contain a backslash, or t(1)
        ' throws and the catch below skips the rest of the selection handling.
        If t(1).StartsWith("!") OrElse t(0) = pCurrentTag Then
          tsi.Visible = True
        Else
          tsi.Visible = False
        End If
      Next
      For Each tsi As ToolStripItem In ContextStrip.Items
        Dim t() As String
        t = tsi.Tag.ToString.Split("\")
        If t(1).StartsWith("!") OrElse t(0) = pCurrentTag Then
          tsi.Visible = True
        Else
          tsi.Visible = False
        End If
      Next

      'nastavi listview
      With ListView
        ' The list, browser, property grid and status text are emptied and hidden before Activate,
        ' so each plugin starts from a blank view.
        .Clear()
        .CheckBoxes = False
        .Visible = False
        .MultiSelect = False
      End With

      'nastavi browser
      WebBrowser.DocumentText = ""
      WebBrowser.Visible = False

      PropertyGrid.Visible = False
      StatusLabel.Text = ""
      ' Selecting another node of the same plugin only calls Activate again with the new path;
      ' pOldTag is empty on the very first selection.
      If pOldTag <> "" AndAlso pOldTag <> pCurrentTag Then
        GetPlugin(pOldTag).DeActivate()
      End If
      GetPlugin(pCurrentTag).Activate(s)

      'vymaze posledni vybrany prvek
      pLastItem = Nothing
    Catch ex As Exception
      Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
    End Try

  End Sub

  ''' <summary>
  ''' Passes the current path rather than the clicked item; the plugin reads the selection from the
  ''' list itself.
  ''' </summary>
  Private Sub ListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.DoubleClick
    If Not StopEvents Then
      Me.GetPlugin(pCurrentTag).OnAction(Plugin.ActionTypes.ListViewItemDoubleClicked, pCurrentPath)
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Notifies the current plugin on every activation. StopEvents is raised while the contact dialog
  ''' runs, so the reactivation caused by closing that dialog is ignored. While no plugin is current
  ''' nothing runs and firstRun stays True.
  ''' </summary>
  Private Sub MainForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    If Not StopEvents AndAlso pCurrentTag <> "" Then
      GetPlugin(pCurrentTag).OnAction(Plugin.ActionTypes.FormActivated, pCurrentPath)
      StopEvents = True
      If firstRun Then
        ' Asks only when consent has never been recorded; with an existing contact, True switches
        ' the dialog's heading to the confirmation text.
        If Not Config.IsContactConsentSet Then
          If Config.IsContactSet Then
            EditContact(True)
          Else
            EditContact(False)
          End If
        End If
      End If
      firstRun = False
      StopEvents = False
    End If
  End Sub

  ''' <summary>
  ''' An item Tag of "abc\12" gives plugin "abc" and sub-tag "12" (InStr and Mid are 1-based);
  ''' without a backslash the whole Tag is the plugin tag and the sub-tag is empty.
  ''' </summary>
  Private Sub ListView_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView.ItemCheck
    If Not StopEvents Then
      Try
        Dim s As String = CStr(ListView.Items(e.Index).Tag)
        Dim tag, sub_tag As String
        Dim pos As Integer = InStr(s, "\")
        If pos = 0 Then
          tag = s
          sub_tag = ""
        Else
          tag = Mid(s, 1, pos - 1)
          sub_tag = Mid(s, pos + 1)
        End If

        ' NewValue is the state the item is about to take; the Indeterminate state is not
        ' forwarded.
        Select Case e.NewValue
          Case CheckState.Checked
            GetPlugin(tag).HandleAction(Plugin.ActionTypes.ListViewItemChecked, sub_tag)
          Case CheckState.Unchecked
            GetPlugin(tag).HandleAction(Plugin.ActionTypes.ListViewItemUnChecked, sub_tag)
        End Select

      Catch ex As Exception
        Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Static variables keep the last column and direction across clicks and across list reloads. The
  ''' flag is passed as Invert, so the first click on a new column sorts in reverse text order and
  ''' each further click on it flips the order.
  ''' </summary>
  Private Sub ListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView.ColumnClick
    ' Determine whether the column is the same as the last column clicked.
    Static lastSortColumn As Integer = 0
    Static lastSortOrder As Boolean = True

    If e.Column = lastSortColumn Then
      ' Reverse the current sort direction for this column.
      lastSortOrder = Not (lastSortOrder)
    Else
      ' Set the column number that is to be sorted; default to ascending.
      lastSortColumn = e.Column
      lastSortOrder = True
    End If

    ' Perform the sort with these new sort options.
    Me.ListView.ListViewItemSorter = New ListViewItemComparer(e.Column, lastSortOrder)
  End Sub

#Region " data files "
  ''' <summary>
  ''' Builds the request URL for the chosen DocType, loads the XML, and throws with the text of the
  ''' root element's Err attribute when that is non-empty. The root element must carry an Err
  ''' attribute. Path receives the base address for file downloads, or "#save#" whenever
  ''' Config.DownloadFiles is set.
  ''' </summary>
  Public Function OpenXmlDoc(ByRef Path As String, ByVal DocType As DocTypes, Optional ByVal s1 As String = "", Optional ByVal s2 As String = "", Optional ByVal s3 As String = "") As XmlDocument
    Dim ret As XmlDocument = New XmlDocument
    Dim url As String = String.Empty
    Dim msg As String
    Dim i As Integer
    Dim s As String = ""

    Log.Clear()
    Log.WriteLine(My.Resources.Resource.LogReadingFileList, ILogWriter.LineStyle.Title)

    'sestav adresu 
    Select Case DocType
      Case DocTypes.Licences
        With Config
          ' s1 is sent as Stat for licences; for ApplicationUpdate s1, s2 and s3 are App, Ver and
          ' Sql, for DataFiles s1 is db, and for SignedHash s1 and s2 are value and description.
          s = String.Format("http://{0}/xml/install.aspx?id={1}&pwd={2}&PM={3}&Stat={4}", .WebServer, .SiteId, .SitePwd, .ApiVersion, s1)
          Path = ""
        End With
      Case DocTypes.LicenceId
        With Config
          s = String.Format("http://{0}/xml/LicenceId.aspx?id={1}&pwd={2}", .WebServer, .SiteId, .SitePwd)
          Path = ""
        End With
      Case DocTypes.ApplicationUpdate
        s = String.Format("http://{0}/xml/update.aspx?SiteID={1}&App={2}&Ver={3}&Sql={4}&PM={5}", Me.Config.WebServer, Me.Config.SiteId, s1, s2, s3, Me.Config.ApiVersion)
        Path = String.Format("http://{0}/files", Me.Config.WebServer)
      Case DocTypes.DataFiles
        With Config
          s = String.Format("http://{0}/xml/datafiles.aspx?id={1}&pwd={2}&db={3}", .WebServer, .SiteId, .SitePwd, s1)
        End With
        Path = String.Format("http://{0}/files", Me.Config.WebServer)
      Case DocTypes.SignedHash
        With Config
          ' SignedHash fills url directly, so the connecting message below is skipped and the
          ' progress index i stays 0.
          url = String.Format("http://{0}/xml/GetSignedHash.aspx?id={1}&pwd={2}&value={3}&description={4}", .WebServer, .SiteId, .SitePwd, s1, s2)
        End With
        Path = ""
      Case Else
        s = ""
    End Select
    If Config.DownloadFiles Then Path = "#save#"

    If String.IsNullOrEmpty(url) Then
      url = s
      msg = My.Resources.Resource.MsgConnectingWith & " " & Me.Config.WebServer
      Me.Refresh()
      i = Log.WriteLine(msg & vbTab, ILogWriter.LineStyle.Proggress)
    End If

    ' A URL ending in "\*.data" is read as a local folder: the last six characters are cut off,
    ' e.g. "C:\d\*.data" becomes "C:\d\". Every line that starts with "<DataFile Site=" is wrapped
    ' in a root with an empty Err. Each such line must hold a complete element for LoadXml to
    ' succeed.
    If url.EndsWith("\*.data") Then
      Dim b As System.Text.StringBuilder = New Text.StringBuilder
      Dim buf As String
      Dim f As String
      b.AppendLine("<DataFiles Database=""PIGMATIC"" Err="""">")
      Dim ff() As String = IO.Directory.GetFiles(url.Substring(0, Len(url) - 6), "*.data")
      For Each f In ff
        Dim sr As IO.StreamReader = IO.File.OpenText(f)
        Do While sr.EndOfStream = False
          buf = sr.ReadLine()
          If LTrim(buf).StartsWith("<DataFile Site=") Then
            b.AppendLine(buf)
          End If
        Loop
        sr.Close()
      Next
      b.AppendLine("</DataFiles>")
      ret.LoadXml(b.ToString)
    Else
      ret.Load(url)
    End If

    s = ret.SelectSingleNode("/*").Attributes("Err").Value
    If s <> "" Then
      Throw New Exception(s)
    Else
      Log.WriteLine("OK", ILogWriter.LineStyle.Proggress, i)
      Log.WriteLine("", ILogWriter.LineStyle.Description)
    End If

    Return ret
  End Function
#End Region

#Region " BackgroundWorker "
  ''' <summary>
  ''' Stores the caller and tag, then notifies the caller, and only then starts the single shared
  ''' worker. If RunWorkerAsync throws, for example because the worker is still busy, the error is
  ''' only logged and the stored caller has already been replaced.
  ''' </summary>
  Public Sub RunBackgroundProces(ByRef P As BackgroundProcess, ByVal Caller As Plugin, ByVal Tag As String)
    Me.BackgroundWorker.WorkerSupportsCancellation = True
    Me.BackgroundWorker.WorkerReportsProgress = True
    Try
      pBackgroundProcesCaller = Caller
      pBackgroundProcesTag = Tag
      If Caller IsNot Nothing Then
        Caller.HandleAction(Plugin.ActionTypes.BackgroundProcessStarted, Tag)
      End If
      Me.BackgroundWorker.RunWorkerAsync(P)
    Catch ex As Exception
      Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
    End Try
  End Sub
  ''' <summary>
  ''' Runs on the worker thread and receives the worker as sender; an exception from Start reaches
  ''' RunWorkerCompleted as e.Error.
  ''' </summary>
  Private Sub BackgroundWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker.DoWork
    Dim P As BackgroundProcess = CType(e.Argument, BackgroundProcess)
    P.Start(sender)
    e.Result = True
  End Sub
  ''' <summary>
  ''' Runs on the UI thread; a non-null UserState must be a ProgressInfo, and its text is written at
  ''' its own log position.
  ''' </summary>
  Private Sub BackgroundWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker.ProgressChanged
    If e.UserState IsNot Nothing Then
      Dim p As BackgroundProcess.ProgressInfo
      p = CType(e.UserState, BackgroundProcess.ProgressInfo)
      Log.WriteLine(p.Text, p.Style, p.Position, True, False)
    End If
  End Sub
  ''' <summary>
  ''' Only a run that succeeded and was not cancelled reports BackgroundProcessCompleted, and an
  ''' exception from the caller is logged. In every case the worker is then disposed and replaced.
  ''' </summary>
  Private Sub BackgroundWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker.RunWorkerCompleted
    If e.Error IsNot Nothing Then
      Log.WriteLine(e.Error.Message, ILogWriter.LineStyle.Err)
    Else
      If e.Cancelled Then
        Log.WriteLine("canceled", ILogWriter.LineStyle.Err)
      Else
        If pBackgroundProcesCaller IsNot Nothing Then
          Try
            pBackgroundProcesCaller.HandleAction(Plugin.ActionTypes.BackgroundProcessCompleted, pBackgroundProcesTag)
          Catch ex As Exception
            Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
          End Try
        End If
      End If
    End If
    pBackgroundProcesCaller = Nothing
    BackgroundWorker.Dispose()
    ' BackgroundWorker has Handles clauses, so it is a WithEvents field, and assigning the new
    ' instance re-attaches the three handlers.
    Me.BackgroundWorker = New System.ComponentModel.BackgroundWorker
    With BackgroundWorker
      .WorkerReportsProgress = True
      .WorkerSupportsCancellation = True
    End With
  End Sub
#End Region

  ''' <summary>
  ''' Before each log line the log pane is expanded so the message is visible, even if the pane was
  ''' collapsed.
  ''' </summary>
  Private Sub Log_BeforeWriteLine() Handles Log.BeforeWriteLine
    TreeView.Focus()
    Me.splHorizontal.Panel2Collapsed = False
  End Sub

  ''' <summary>
  ''' Also fires on deselection, which is ignored. The plugin is notified only when the selected
  ''' item's Tag differs from the last one, so reselecting the same item does not repeat the
  ''' notification.
  ''' </summary>
  Private Sub ListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView.SelectedIndexChanged
    If Me.ListView.SelectedItems.Count = 0 Then Exit Sub
    Dim li As ListViewItem = Me.ListView.SelectedItems(0)
    If pLastItem Is Nothing OrElse pLastItem.Tag <> li.Tag Then
      Me.GetPlugin(pCurrentTag).OnAction(Plugin.ActionTypes.ListViewSelectionChanged, "")
    End If
    pLastItem = li
  End Sub

#Region " databáze "
  ''' <summary>
  ''' Reads the database version from an extended property and applies migration scripts one step at
  ''' a time until it reaches "2026.1". Each step runs its script and then writes the new version as
  ''' a separate transaction, so the version advances only after the script has committed. Any
  ''' failure is logged and stops the chain.
  ''' </summary>
  Public Sub UpdateDB(ByVal licences As Licences)
    Dim buf As Object
    Dim v As String = ""

    With Me.Config.SqlCommand
      Try
        .CommandText = "select value from sys.extended_properties where class=0 and name='version'"
        .Connection.Open()
        buf = .ExecuteScalar()
        ' A missing property gives Nothing and is treated like "0.0.0"; an unreadable database
        ' becomes "???", which the Case Else below rejects.
        If buf Is Nothing Then
          v = ""
        Else
          v = CType(buf, String)
        End If
      Catch ex As Exception
        Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        v = "???"
      Finally
        .Connection.Close()
      End Try
    End With


    Try
      Do While v <> "2026.1"
        Select Case v
          ' Example: a database at "2022.10" runs Update11 through Update15 in turn and ends at
          ' "2026.1".
          Case "", "0.0.0"
            RunScript(My.Resources.Resource.Update1)
            v = "2007.2.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
          Case "2007.2.0"
            RunScript(My.Resources.Resource.Update2)
            v = "2007.3.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
          ' "2.14.0" is accepted as an alias and joins the chain at the same step as "2007.3.0".
          Case "2007.3.0", "2.14.0"
            RunScript(My.Resources.Resource.Update3)
            v = "2012.2.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
          Case "2012.2.0"
            ' The only step that asks the user; declining records "2012.2.0" and leaves the loop
            ' without raising an error.
            If MsgBox(String.Format(My.Resources.Resource.UdateDalroriaDatabase, vbCrLf & vbCrLf, vbCrLf), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
              RunScript(My.Resources.Resource.Update4)
              v = "2012.3.0"
              RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
              Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
              Me.Config.PDbVersion = "2012.3.0"
            Else
              Log.WriteLine(String.Format(My.Resources.Resource.UpdateDalroriaDatabazeCanceled, "2012.3.0"), ILogWriter.LineStyle.Description)
              Me.Config.PDbVersion = "2012.2.0"
              Exit Do
            End If
          Case "2012.3.0"
            RunScript(My.Resources.Resource.Update5)
            v = "2013.4.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2013.4.0"
            RunScript(My.Resources.Resource.Update6)
            v = "2014.5.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2014.5.0"
            RunScript(My.Resources.Resource.Update7)
            v = "2016.0.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
            ' The licences plugin is updated right after this step reaches "2016.0.0".
            licences.Update()
          Case "2016.0.0"
            RunScript(My.Resources.Resource.Update8)
            v = "2018.0.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2018.0.0"
            RunScript(My.Resources.Resource.Update9)
            v = "2019.0.0"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2019.0.0"
            RunScript(My.Resources.Resource.Update10)
            v = "2022.10"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          ' "2022.0.0" runs the same script as "2019.0.0" and reaches the same target, "2022.10".
          Case "2022.0.0"
            RunScript(My.Resources.Resource.Update10)
            v = "2022.10"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2022.10"
            RunScript(My.Resources.Resource.Update11)
            v = "2023.1"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2023.1"
            RunScript(My.Resources.Resource.Update12)
            v = "2024.1"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2024.1"
            RunScript(My.Resources.Resource.Update13)
            v = "2024.2"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2024.2"
            RunScript(My.Resources.Resource.Update14)
            v = "2025.1"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case "2025.1"
            RunScript(My.Resources.Resource.Update15)
            v = "2026.1"
            RunScript(String.Format("exec sp_updateextendedproperty 'Version', '{0}'", v))
            Log.WriteLine(String.Format(My.Resources.Resource.UpdateDatabaseCompleted, v), ILogWriter.LineStyle.Description)
            Me.Config.PDbVersion = v
          Case Else
            Throw New Exception("Unexpected database version " & v)
        End Select
      Loop
    Catch ex As Exception
      Log.WriteLine(My.Resources.Resource.UpdateDalroriaDatabaseFailed, ILogWriter.LineStyle.Err)
      Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
    End Try
  End Sub
#End Region

  ''' <summary>
  ''' Fills the contact dialog from the configuration; cancelling changes nothing. The configuration
  ''' document is saved before SaveContact, so a failure there is only logged and the values stay
  ''' stored locally.
  ''' </summary>
  Private Sub EditContact(ByVal addSouhlas As Boolean)
    Dim F As New frmContact
    F.Text = My.Resources.Resource.Cfg_7
    F.lblName.Text = My.Resources.Resource.Cfg_7_1
    F.lblEmail.Text = My.Resources.Resource.Cfg_7_2
    F.lblPhone.Text = My.Resources.Resource.Cfg_7_3
    F.rbtYes.Text = My.Resources.Resource.Cfg_7_Yes
    F.rbtNo.Text = My.Resources.Resource.Cfg_7_No
    If addSouhlas Then F.lblTop.Text = My.Resources.Resource.Cfg_7_Confirm Else F.lblTop.Text = My.Resources.Resource.Cfg_7_top
    F.lblBottom.Text = My.Resources.Resource.Cfg_7_bottom
    F.txtName.Text = Config.ContactName
    F.txtPhone.Text = Config.ContactPhone
    F.txtEmail.Text = Config.ContactEmail
    If F.ShowDialog = Windows.Forms.DialogResult.OK Then
      Config.ContactName = F.txtName.Text
      Config.ContactPhone = F.txtPhone.Text
      Config.ContactEmail = F.txtEmail.Text
      Config.ContactConsent = F.rbtYes.Checked
      Config.Doc.Save()
      Try
        Config.SaveContact()
      Catch ex As Exception
        Log.WriteLine("Unable save contact.", ILogWriter.LineStyle.Err)
        Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Splits the script into batches at lines holding only GO, ignoring case and surrounding
  ''' whitespace. All non-blank batches run in one transaction. On failure the message is logged,
  ''' the transaction rolled back and a new exception thrown, so UpdateDB stops at that step; the
  ''' connection is closed in every case.
  ''' </summary>
  Private Sub RunScript(ByVal s As String)
    Dim cmd As SqlClient.SqlCommand
    Dim sc() As String
    Dim buf As String

    ' Multiline makes ^ and $ match at each line, so GO inside other text does not split a batch.
    Dim rx As New RegularExpressions.Regex("^\s*GO\s*$", RegularExpressions.RegexOptions.Multiline Or RegularExpressions.RegexOptions.IgnoreCase)
    sc = rx.Split(s)
    buf = ""
    cmd = Config.SqlCommand
    With cmd
      Try
        .Connection.Open()
        .Transaction = .Connection.BeginTransaction
        For Each buf In sc
          If Trim(buf) <> "" Then
            .CommandText = buf
            .ExecuteNonQuery()
          End If
        Next
        .Transaction.Commit()
      Catch ex As Exception
        Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
        If .Transaction IsNot Nothing Then .Transaction.Rollback()
        Throw New Exception()
      Finally
        .Connection.Close()
      End Try
    End With
  End Sub

#Region " tab events "
  ''' <summary>
  ''' Forwards tab changes to the current plugin unless events are suppressed.
  ''' </summary>
  Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    If Not StopEvents Then
      Me.GetPlugin(pCurrentTag).OnAction(Plugin.ActionTypes.TabControlSelectedIndexChanged, pCurrentPath)
    End If
  End Sub
#End Region

  Private Sub ToolStrip_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ToolStrip.Paint
    ' The width and height are reduced so the border lies inside the toolbar's client area.
    e.Graphics.DrawRectangle(Pens.DarkGray, 0, 0, Me.ToolStrip.Width - 1, Me.ToolStrip.Height - 2)
  End Sub

#Region " AutoUpdate "
  ''' <summary>
  ''' Runs only with a positive interval. When the next-check day is reached, that day is moved
  ''' forward by the interval before checking, e.g. an interval of 7 sets it to today plus 7 days,
  ''' so a failed check waits for the next interval. The configuration document is saved either way.
  ''' </summary>
  Public Sub UpdateApp()
    Try
      With Config
        If .AutoUpdateInterval > 0 Then
          .AutoUpdateInterval = .AutoUpdateInterval
          If Today >= .AutoUpdateNextCheck Then
            .AutoUpdateNextCheck = Today.AddDays(.AutoUpdateInterval)
            RunUpdateApp(False)
          End If
        End If
        .Doc.Save()
      End With
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical, "Unexpected error")
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when no newer build exists. It returns False when the connection fails, no
  ''' final entry is found, the user declines or the download fails. A successful update ends the
  ''' process with End and never returns.
  ''' </summary>
  Public Function RunUpdateApp(ByVal ClearLog As Boolean) As Boolean
    Dim XmlDoc As XmlDocument = New XmlDocument
    Dim filename As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName
    Dim node As XmlNode
    Dim Preview As Boolean = False

    If ClearLog Then Log.Clear()

    Try
      Log.WriteLine(My.Resources.Resource.LogNewVersionTesting, ILogWriter.LineStyle.Proggress)
      XmlDoc.Load("http://" & Config.WebServer & "/Xml/FileHistory.aspx?FileNameUID=1AC8E5D2-8297-4578-9F08-AC4C84D1585B")
    Catch ex As Exception
      Log.WriteLine(My.Resources.Resource.ConnectionFailed, ILogWriter.LineStyle.Proggress)
      Return False
    End Try

    ' Takes the first File entry marked IsFinal='1'; its Build, UID and Date attributes drive the
    ' comparison and the download.
    node = XmlDoc.SelectSingleNode("/FileName/File[@IsFinal='1']")

    If node Is Nothing Then
      Log.WriteLine(My.Resources.Resource.LogNewVersionTestingFailed, ILogWriter.LineStyle.Err)
      Return False
    End If

    If CDbl(node.Attributes("Build").Value) > Config.AutoUpdateCurrentBuild Then
      If MsgBox(My.Resources.Resource.NewVersionQuestion, MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.Yes Then
        ' The running executable is renamed to ".old" before the new one is downloaded under the
        ' original name; the catch below renames it back if the download fails.
        File.Move(filename & ".exe", filename & ".old")
        Try
          Log.WriteLine(My.Resources.Resource.NewVersionDownloading, ILogWriter.LineStyle.Proggress)
          Tools.DownloadFile("http://" & Config.WebServer & "/files", "files", node.Attributes("UID").Value & ".zip", filename & ".exe", node.Attributes("Date").Value, Preview)
          Log.WriteLine(My.Resources.Resource.NewVersionDownloading & vbTab & "OK", ILogWriter.LineStyle.Proggress, -2, True, False)
          Config.AutoUpdateCurrentBuild = node.Attributes("Build").Value
          Config.Doc.Save()
          Log.WriteLine(My.Resources.Resource.LogUpdateCompleted, ILogWriter.LineStyle.Proggress)
          MsgBox(My.Resources.Resource.LogRestart, MsgBoxStyle.Information, Tools.FirstUpper(My.Resources.Resource.LogCompleted))
          End
        Catch ex As Exception
          File.Move(filename & ".old", filename & ".exe")
          Log.WriteLine(ex.Message, ILogWriter.LineStyle.Err)
          MsgBox(My.Resources.Resource.MsgUpdateFailed, MsgBoxStyle.Information)
          Return False
        End Try
      Else
        Log.WriteLine(My.Resources.Resource.LogInterupted, ILogWriter.LineStyle.Proggress)
        Return False
      End If
    Else
      Log.WriteLine(My.Resources.Resource.LogUpadesNotFound, ILogWriter.LineStyle.Proggress)
      Return True
    End If
  End Function
#End Region
End Class
