<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
  Inherits System.Windows.Forms.Form

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub

  'Required by the Windows Form Designer
  Private components As System.ComponentModel.IContainer

  'NOTE: The following procedure is required by the Windows Form Designer
  'It can be modified using the Windows Form Designer.  
  'Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
    Me.splVertical = New System.Windows.Forms.SplitContainer
    Me.Panel2 = New System.Windows.Forms.Panel
    Me.TreeView = New System.Windows.Forms.TreeView
    Me.ImageList = New System.Windows.Forms.ImageList(Me.components)
    Me.pnlRight = New System.Windows.Forms.Panel
    Me.splHorizontal = New System.Windows.Forms.SplitContainer
    Me.Panel5 = New System.Windows.Forms.Panel
    Me.WebBrowser = New System.Windows.Forms.WebBrowser
    Me.PropertyGrid = New System.Windows.Forms.PropertyGrid
    Me.ListView = New System.Windows.Forms.ListView
    Me.ContextStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.pnlGap = New System.Windows.Forms.Panel
    Me.pnlToolbar = New System.Windows.Forms.Panel
    Me.ToolStrip = New System.Windows.Forms.ToolStrip
    Me.Panel1 = New System.Windows.Forms.Panel
    Me.RichTextBox = New System.Windows.Forms.RichTextBox
    Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel
    Me.StatusLabelPC = New System.Windows.Forms.ToolStripStatusLabel
    Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel
    Me.BackgroundWorker = New System.ComponentModel.BackgroundWorker
    Me.ImageListEdit = New System.Windows.Forms.ImageList(Me.components)
    Me.splVertical.Panel1.SuspendLayout()
    Me.splVertical.Panel2.SuspendLayout()
    Me.splVertical.SuspendLayout()
    Me.Panel2.SuspendLayout()
    Me.pnlRight.SuspendLayout()
    Me.splHorizontal.Panel1.SuspendLayout()
    Me.splHorizontal.Panel2.SuspendLayout()
    Me.splHorizontal.SuspendLayout()
    Me.Panel5.SuspendLayout()
    Me.pnlToolbar.SuspendLayout()
    Me.Panel1.SuspendLayout()
    Me.SuspendLayout()
    '
    'splVertical
    '
    Me.splVertical.Dock = System.Windows.Forms.DockStyle.Fill
    Me.splVertical.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
    Me.splVertical.Location = New System.Drawing.Point(3, 3)
    Me.splVertical.Margin = New System.Windows.Forms.Padding(0)
    Me.splVertical.Name = "splVertical"
    '
    'splVertical.Panel1
    '
    Me.splVertical.Panel1.Controls.Add(Me.Panel2)
    Me.splVertical.Panel1MinSize = 100
    '
    'splVertical.Panel2
    '
    Me.splVertical.Panel2.Controls.Add(Me.pnlRight)
    Me.splVertical.Panel2MinSize = 100
    Me.splVertical.Size = New System.Drawing.Size(1172, 738)
    Me.splVertical.SplitterDistance = 200
    Me.splVertical.TabIndex = 0
    '
    'Panel2
    '
    Me.Panel2.BackColor = System.Drawing.SystemColors.Window
    Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.Panel2.Controls.Add(Me.TreeView)
    Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel2.Location = New System.Drawing.Point(0, 0)
    Me.Panel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.Panel2.Name = "Panel2"
    Me.Panel2.Padding = New System.Windows.Forms.Padding(8, 8, 0, 0)
    Me.Panel2.Size = New System.Drawing.Size(200, 738)
    Me.Panel2.TabIndex = 1
    '
    'TreeView
    '
    Me.TreeView.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.TreeView.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TreeView.FullRowSelect = True
    Me.TreeView.HideSelection = False
    Me.TreeView.ImageIndex = 0
    Me.TreeView.ImageList = Me.ImageList
    Me.TreeView.Location = New System.Drawing.Point(8, 8)
    Me.TreeView.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.TreeView.Name = "TreeView"
    Me.TreeView.SelectedImageIndex = 0
    Me.TreeView.ShowRootLines = False
    Me.TreeView.Size = New System.Drawing.Size(190, 728)
    Me.TreeView.TabIndex = 0
    '
    'ImageList
    '
    Me.ImageList.ImageStream = CType(resources.GetObject("ImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.ImageList.TransparentColor = System.Drawing.Color.Transparent
    Me.ImageList.Images.SetKeyName(0, "add")
    Me.ImageList.Images.SetKeyName(1, "application")
    Me.ImageList.Images.SetKeyName(2, "applications")
    Me.ImageList.Images.SetKeyName(3, "arrow_left2")
    Me.ImageList.Images.SetKeyName(4, "arrow_left")
    Me.ImageList.Images.SetKeyName(5, "arrow_right2")
    Me.ImageList.Images.SetKeyName(6, "arrow_right")
    Me.ImageList.Images.SetKeyName(7, "arrow_rightright")
    Me.ImageList.Images.SetKeyName(8, "book_closed")
    Me.ImageList.Images.SetKeyName(9, "book_help")
    Me.ImageList.Images.SetKeyName(10, "book_library")
    Me.ImageList.Images.SetKeyName(11, "book_opened")
    Me.ImageList.Images.SetKeyName(12, "bullet_blue")
    Me.ImageList.Images.SetKeyName(13, "bullet_gray")
    Me.ImageList.Images.SetKeyName(14, "bullet_green")
    Me.ImageList.Images.SetKeyName(15, "bullet_red")
    Me.ImageList.Images.SetKeyName(16, "computer")
    Me.ImageList.Images.SetKeyName(17, "computers")
    Me.ImageList.Images.SetKeyName(18, "database.old")
    Me.ImageList.Images.SetKeyName(19, "delete")
    Me.ImageList.Images.SetKeyName(20, "design")
    Me.ImageList.Images.SetKeyName(21, "designmode")
    Me.ImageList.Images.SetKeyName(22, "disable")
    Me.ImageList.Images.SetKeyName(23, "doc_docs")
    Me.ImageList.Images.SetKeyName(24, "doc_edit2")
    Me.ImageList.Images.SetKeyName(25, "doc_edit")
    Me.ImageList.Images.SetKeyName(26, "doc_export")
    Me.ImageList.Images.SetKeyName(27, "doc_import")
    Me.ImageList.Images.SetKeyName(28, "doc_new")
    Me.ImageList.Images.SetKeyName(29, "doc_save")
    Me.ImageList.Images.SetKeyName(30, "earth2")
    Me.ImageList.Images.SetKeyName(31, "earth")
    Me.ImageList.Images.SetKeyName(32, "exit")
    Me.ImageList.Images.SetKeyName(33, "flag_blue")
    Me.ImageList.Images.SetKeyName(34, "flag_disabled")
    Me.ImageList.Images.SetKeyName(35, "flag_green")
    Me.ImageList.Images.SetKeyName(36, "flag_red")
    Me.ImageList.Images.SetKeyName(37, "flag_yelow9768")
    Me.ImageList.Images.SetKeyName(38, "folder")
    Me.ImageList.Images.SetKeyName(39, "folders")
    Me.ImageList.Images.SetKeyName(40, "hand")
    Me.ImageList.Images.SetKeyName(41, "help")
    Me.ImageList.Images.SetKeyName(42, "home")
    Me.ImageList.Images.SetKeyName(43, "chain")
    Me.ImageList.Images.SetKeyName(44, "chain_broken")
    Me.ImageList.Images.SetKeyName(45, "chb_blank")
    Me.ImageList.Images.SetKeyName(46, "chb_err")
    Me.ImageList.Images.SetKeyName(47, "chb_ok")
    Me.ImageList.Images.SetKeyName(48, "info")
    Me.ImageList.Images.SetKeyName(49, "key")
    Me.ImageList.Images.SetKeyName(50, "keys")
    Me.ImageList.Images.SetKeyName(51, "lock")
    Me.ImageList.Images.SetKeyName(52, "mail_closed")
    Me.ImageList.Images.SetKeyName(53, "mail_opened")
    Me.ImageList.Images.SetKeyName(54, "mail_send")
    Me.ImageList.Images.SetKeyName(55, "module")
    Me.ImageList.Images.SetKeyName(56, "nav_first")
    Me.ImageList.Images.SetKeyName(57, "nav_last")
    Me.ImageList.Images.SetKeyName(58, "nav_next")
    Me.ImageList.Images.SetKeyName(59, "nav_prev")
    Me.ImageList.Images.SetKeyName(60, "properties")
    Me.ImageList.Images.SetKeyName(61, "script")
    Me.ImageList.Images.SetKeyName(62, "run2")
    Me.ImageList.Images.SetKeyName(63, "run")
    Me.ImageList.Images.SetKeyName(64, "stop")
    Me.ImageList.Images.SetKeyName(65, "tools")
    Me.ImageList.Images.SetKeyName(66, "user_gray")
    Me.ImageList.Images.SetKeyName(67, "user_green")
    Me.ImageList.Images.SetKeyName(68, "user_red")
    Me.ImageList.Images.SetKeyName(69, "users")
    Me.ImageList.Images.SetKeyName(70, "vb_class")
    Me.ImageList.Images.SetKeyName(71, "vb_module")
    Me.ImageList.Images.SetKeyName(72, "vb_package")
    Me.ImageList.Images.SetKeyName(73, "vb_solution")
    Me.ImageList.Images.SetKeyName(74, "vb_x")
    Me.ImageList.Images.SetKeyName(75, "vw_details")
    Me.ImageList.Images.SetKeyName(76, "vw_icons")
    Me.ImageList.Images.SetKeyName(77, "vw_list")
    Me.ImageList.Images.SetKeyName(78, "vw_small")
    Me.ImageList.Images.SetKeyName(79, "folder_opened")
    Me.ImageList.Images.SetKeyName(80, "folder_closed")
    Me.ImageList.Images.SetKeyName(81, "chb_grey")
    Me.ImageList.Images.SetKeyName(82, "doc_dll")
    Me.ImageList.Images.SetKeyName(83, "doc_sql")
    Me.ImageList.Images.SetKeyName(84, "doc_xls")
    Me.ImageList.Images.SetKeyName(85, "database")
    Me.ImageList.Images.SetKeyName(86, "cog")
    Me.ImageList.Images.SetKeyName(87, "folder_add")
    Me.ImageList.Images.SetKeyName(88, "page_add2")
    Me.ImageList.Images.SetKeyName(89, "page_refresh")
    Me.ImageList.Images.SetKeyName(90, "page_delete2")
    Me.ImageList.Images.SetKeyName(91, "chb_err_grey")
    Me.ImageList.Images.SetKeyName(92, "database_add")
    Me.ImageList.Images.SetKeyName(93, "database_save")
    Me.ImageList.Images.SetKeyName(94, "database_go")
    Me.ImageList.Images.SetKeyName(95, "shield")
    Me.ImageList.Images.SetKeyName(96, "database3")
    Me.ImageList.Images.SetKeyName(97, "database2")
    Me.ImageList.Images.SetKeyName(98, "server_add")
    Me.ImageList.Images.SetKeyName(99, "server_go")
    Me.ImageList.Images.SetKeyName(100, "arrow_down")
    Me.ImageList.Images.SetKeyName(101, "page_add")
    Me.ImageList.Images.SetKeyName(102, "page_delete")
    Me.ImageList.Images.SetKeyName(103, "page_edit")
    Me.ImageList.Images.SetKeyName(104, "arrow_refresh")
    Me.ImageList.Images.SetKeyName(105, "go_top")
    Me.ImageList.Images.SetKeyName(106, "go_bottom")
    Me.ImageList.Images.SetKeyName(107, "go_down")
    Me.ImageList.Images.SetKeyName(108, "database_gear")
    Me.ImageList.Images.SetKeyName(109, "database_lightning")
    Me.ImageList.Images.SetKeyName(110, "accept")
    Me.ImageList.Images.SetKeyName(111, "exclamation")
    Me.ImageList.Images.SetKeyName(112, "information")
    Me.ImageList.Images.SetKeyName(113, "error")
    Me.ImageList.Images.SetKeyName(114, "key2")
    Me.ImageList.Images.SetKeyName(115, "lock")
    Me.ImageList.Images.SetKeyName(116, "lock_delete")
    Me.ImageList.Images.SetKeyName(117, "user_edit")
    Me.ImageList.Images.SetKeyName(118, "user")
    Me.ImageList.Images.SetKeyName(119, "user_delete")
    Me.ImageList.Images.SetKeyName(120, "view")
    '
    'pnlRight
    '
    Me.pnlRight.Controls.Add(Me.splHorizontal)
    Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
    Me.pnlRight.Location = New System.Drawing.Point(0, 0)
    Me.pnlRight.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.pnlRight.Name = "pnlRight"
    Me.pnlRight.Size = New System.Drawing.Size(968, 738)
    Me.pnlRight.TabIndex = 1
    '
    'splHorizontal
    '
    Me.splHorizontal.Dock = System.Windows.Forms.DockStyle.Fill
    Me.splHorizontal.Location = New System.Drawing.Point(0, 0)
    Me.splHorizontal.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.splHorizontal.Name = "splHorizontal"
    Me.splHorizontal.Orientation = System.Windows.Forms.Orientation.Horizontal
    '
    'splHorizontal.Panel1
    '
    Me.splHorizontal.Panel1.Controls.Add(Me.Panel5)
    Me.splHorizontal.Panel1.Controls.Add(Me.pnlGap)
    Me.splHorizontal.Panel1.Controls.Add(Me.pnlToolbar)
    Me.splHorizontal.Panel1MinSize = 50
    '
    'splHorizontal.Panel2
    '
    Me.splHorizontal.Panel2.Controls.Add(Me.Panel1)
    Me.splHorizontal.Panel2MinSize = 50
    Me.splHorizontal.Size = New System.Drawing.Size(968, 738)
    Me.splHorizontal.SplitterDistance = 528
    Me.splHorizontal.SplitterWidth = 5
    Me.splHorizontal.TabIndex = 0
    '
    'Panel5
    '
    Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.Panel5.Controls.Add(Me.WebBrowser)
    Me.Panel5.Controls.Add(Me.PropertyGrid)
    Me.Panel5.Controls.Add(Me.ListView)
    Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel5.Location = New System.Drawing.Point(0, 41)
    Me.Panel5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.Panel5.Name = "Panel5"
    Me.Panel5.Size = New System.Drawing.Size(968, 487)
    Me.Panel5.TabIndex = 4
    '
    'WebBrowser
    '
    Me.WebBrowser.AllowWebBrowserDrop = False
    Me.WebBrowser.IsWebBrowserContextMenuEnabled = False
    Me.WebBrowser.Location = New System.Drawing.Point(678, 23)
    Me.WebBrowser.MinimumSize = New System.Drawing.Size(20, 20)
    Me.WebBrowser.Name = "WebBrowser"
    Me.WebBrowser.ScriptErrorsSuppressed = True
    Me.WebBrowser.Size = New System.Drawing.Size(250, 334)
    Me.WebBrowser.TabIndex = 2
    '
    'PropertyGrid
    '
    Me.PropertyGrid.CategoryForeColor = System.Drawing.SystemColors.InactiveCaptionText
    Me.PropertyGrid.LineColor = System.Drawing.SystemColors.Control
    Me.PropertyGrid.Location = New System.Drawing.Point(414, 23)
    Me.PropertyGrid.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.PropertyGrid.Name = "PropertyGrid"
    Me.PropertyGrid.Size = New System.Drawing.Size(195, 200)
    Me.PropertyGrid.TabIndex = 1
    Me.PropertyGrid.ToolbarVisible = False
    '
    'ListView
    '
    Me.ListView.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.ListView.ContextMenuStrip = Me.ContextStrip
    Me.ListView.FullRowSelect = True
    Me.ListView.HideSelection = False
    Me.ListView.Location = New System.Drawing.Point(38, 23)
    Me.ListView.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.ListView.Name = "ListView"
    Me.ListView.ShowItemToolTips = True
    Me.ListView.Size = New System.Drawing.Size(340, 334)
    Me.ListView.SmallImageList = Me.ImageList
    Me.ListView.TabIndex = 0
    Me.ListView.UseCompatibleStateImageBehavior = False
    Me.ListView.View = System.Windows.Forms.View.Details
    '
    'ContextStrip
    '
    Me.ContextStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
    Me.ContextStrip.Name = "ListViewContextMenu"
    Me.ContextStrip.Size = New System.Drawing.Size(61, 4)
    '
    'pnlGap
    '
    Me.pnlGap.Dock = System.Windows.Forms.DockStyle.Top
    Me.pnlGap.Location = New System.Drawing.Point(0, 36)
    Me.pnlGap.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.pnlGap.Name = "pnlGap"
    Me.pnlGap.Size = New System.Drawing.Size(968, 5)
    Me.pnlGap.TabIndex = 5
    '
    'pnlToolbar
    '
    Me.pnlToolbar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.pnlToolbar.Controls.Add(Me.ToolStrip)
    Me.pnlToolbar.Dock = System.Windows.Forms.DockStyle.Top
    Me.pnlToolbar.Location = New System.Drawing.Point(0, 0)
    Me.pnlToolbar.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.pnlToolbar.Name = "pnlToolbar"
    Me.pnlToolbar.Size = New System.Drawing.Size(968, 36)
    Me.pnlToolbar.TabIndex = 3
    '
    'ToolStrip
    '
    Me.ToolStrip.AllowMerge = False
    Me.ToolStrip.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
          Or System.Windows.Forms.AnchorStyles.Left) _
          Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.ToolStrip.AutoSize = False
    Me.ToolStrip.BackColor = System.Drawing.SystemColors.ButtonFace
    Me.ToolStrip.Dock = System.Windows.Forms.DockStyle.None
    Me.ToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.ToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
    Me.ToolStrip.Location = New System.Drawing.Point(-2, -2)
    Me.ToolStrip.Name = "ToolStrip"
    Me.ToolStrip.Padding = New System.Windows.Forms.Padding(0)
    Me.ToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
    Me.ToolStrip.Size = New System.Drawing.Size(971, 38)
    Me.ToolStrip.Stretch = True
    Me.ToolStrip.TabIndex = 0
    '
    'Panel1
    '
    Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.Panel1.Controls.Add(Me.RichTextBox)
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel1.Location = New System.Drawing.Point(0, 0)
    Me.Panel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(968, 205)
    Me.Panel1.TabIndex = 1
    '
    'RichTextBox
    '
    Me.RichTextBox.BackColor = System.Drawing.SystemColors.Window
    Me.RichTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.RichTextBox.DetectUrls = False
    Me.RichTextBox.Dock = System.Windows.Forms.DockStyle.Fill
    Me.RichTextBox.Location = New System.Drawing.Point(0, 0)
    Me.RichTextBox.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.RichTextBox.Name = "RichTextBox"
    Me.RichTextBox.ReadOnly = True
    Me.RichTextBox.Size = New System.Drawing.Size(966, 203)
    Me.RichTextBox.TabIndex = 0
    Me.RichTextBox.Text = ""
    Me.RichTextBox.WordWrap = False
    '
    'StatusLabel
    '
    Me.StatusLabel.AutoSize = False
    Me.StatusLabel.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
    Me.StatusLabel.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
    Me.StatusLabel.Name = "StatusLabel"
    Me.StatusLabel.Size = New System.Drawing.Size(500, 17)
    Me.StatusLabel.Text = "ToolStripStatusLabel1"
    Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    '
    'StatusLabelPC
    '
    Me.StatusLabelPC.AutoSize = False
    Me.StatusLabelPC.BorderStyle = System.Windows.Forms.Border3DStyle.Etched
    Me.StatusLabelPC.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
    Me.StatusLabelPC.Name = "StatusLabelPC"
    Me.StatusLabelPC.Size = New System.Drawing.Size(219, 17)
    Me.StatusLabelPC.Spring = True
    '
    'ToolStripStatusLabel2
    '
    Me.ToolStripStatusLabel2.AutoSize = False
    Me.ToolStripStatusLabel2.BorderStyle = System.Windows.Forms.Border3DStyle.RaisedInner
    Me.ToolStripStatusLabel2.Margin = New System.Windows.Forms.Padding(0, 3, 0, 2)
    Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
    Me.ToolStripStatusLabel2.Size = New System.Drawing.Size(150, 17)
    Me.ToolStripStatusLabel2.Text = "(c) Ing. TalneDor"
    '
    'BackgroundWorker
    '
    Me.BackgroundWorker.WorkerReportsProgress = True
    Me.BackgroundWorker.WorkerSupportsCancellation = True
    '
    'ImageListEdit
    '
    Me.ImageListEdit.ImageStream = CType(resources.GetObject("ImageListEdit.ImageStream"), System.Windows.Forms.ImageListStreamer)
    Me.ImageListEdit.TransparentColor = System.Drawing.Color.Transparent
    Me.ImageListEdit.Images.SetKeyName(0, "format_Underline.gif")
    Me.ImageListEdit.Images.SetKeyName(1, "format_Bold.gif")
    Me.ImageListEdit.Images.SetKeyName(2, "format_H1.gif")
    Me.ImageListEdit.Images.SetKeyName(3, "format_H2.gif")
    Me.ImageListEdit.Images.SetKeyName(4, "format_H3.gif")
    Me.ImageListEdit.Images.SetKeyName(5, "format_Indent.gif")
    Me.ImageListEdit.Images.SetKeyName(6, "format_InsertOrderedList.gif")
    Me.ImageListEdit.Images.SetKeyName(7, "format_InsertUnorderedList.gif")
    Me.ImageListEdit.Images.SetKeyName(8, "format_Italic.gif")
    Me.ImageListEdit.Images.SetKeyName(9, "format_JustifyCenter.gif")
    Me.ImageListEdit.Images.SetKeyName(10, "format_JustifyLeft.gif")
    Me.ImageListEdit.Images.SetKeyName(11, "format_JustifyRight.gif")
    Me.ImageListEdit.Images.SetKeyName(12, "format_Outdent.gif")
    Me.ImageListEdit.Images.SetKeyName(13, "format_StrikeThrough.gif")
    Me.ImageListEdit.Images.SetKeyName(14, "format_Subscript.gif")
    Me.ImageListEdit.Images.SetKeyName(15, "format_Superscript.gif")
    '
    'MainForm
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1178, 744)
    Me.Controls.Add(Me.splVertical)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
    Me.MinimumSize = New System.Drawing.Size(600, 400)
    Me.Name = "MainForm"
    Me.Padding = New System.Windows.Forms.Padding(3)
    Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "BridaTia 2022.14"
    Me.splVertical.Panel1.ResumeLayout(False)
    Me.splVertical.Panel2.ResumeLayout(False)
    Me.splVertical.ResumeLayout(False)
    Me.Panel2.ResumeLayout(False)
    Me.pnlRight.ResumeLayout(False)
    Me.splHorizontal.Panel1.ResumeLayout(False)
    Me.splHorizontal.Panel2.ResumeLayout(False)
    Me.splHorizontal.ResumeLayout(False)
    Me.Panel5.ResumeLayout(False)
    Me.pnlToolbar.ResumeLayout(False)
    Me.Panel1.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
  Friend WithEvents splVertical As System.Windows.Forms.SplitContainer
  Friend WithEvents splHorizontal As System.Windows.Forms.SplitContainer
  Friend WithEvents ListView As System.Windows.Forms.ListView
  Friend WithEvents RichTextBox As System.Windows.Forms.RichTextBox
  Friend WithEvents TreeView As System.Windows.Forms.TreeView
  Friend WithEvents PropertyGrid As System.Windows.Forms.PropertyGrid
  Friend WithEvents ImageList As System.Windows.Forms.ImageList
  Friend WithEvents BackgroundWorker As System.ComponentModel.BackgroundWorker
  Friend WithEvents ImageListEdit As System.Windows.Forms.ImageList
  Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents StatusLabelPC As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents pnlRight As System.Windows.Forms.Panel
  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents ContextStrip As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents Panel2 As System.Windows.Forms.Panel
  Friend WithEvents pnlToolbar As System.Windows.Forms.Panel
  Friend WithEvents Panel5 As System.Windows.Forms.Panel
  Friend WithEvents pnlGap As System.Windows.Forms.Panel
  Friend WithEvents WebBrowser As System.Windows.Forms.WebBrowser
End Class
