<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HtmlBrowser
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(HtmlBrowser))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.pgBowser = New System.Windows.Forms.TabPage()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbBug = New System.Windows.Forms.ToolStripButton()
        Me.tsbInfo = New System.Windows.Forms.ToolStripButton()
        Me.tsbQuestion = New System.Windows.Forms.ToolStripButton()
        Me.tsbTask = New System.Windows.Forms.ToolStripButton()
        Me.tsbBuild = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbauto = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnReload = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbNew = New System.Windows.Forms.ToolStripButton()
        Me.tsbCanceled = New System.Windows.Forms.ToolStripButton()
        Me.tsbInProgress = New System.Windows.Forms.ToolStripButton()
        Me.tsbPaused = New System.Windows.Forms.ToolStripButton()
        Me.tsbFinished = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.tstxtBy = New System.Windows.Forms.ToolStripTextBox()
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripLabel5 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.TabControl1.SuspendLayout()
        Me.pgBowser.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.pgBowser)
        Me.TabControl1.Location = New System.Drawing.Point(15, 14)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(684, 122)
        Me.TabControl1.TabIndex = 0
        '
        'pgBowser
        '
        Me.pgBowser.Controls.Add(Me.WebBrowser1)
        Me.pgBowser.Controls.Add(Me.ToolStrip1)
        Me.pgBowser.Location = New System.Drawing.Point(4, 22)
        Me.pgBowser.Name = "pgBowser"
        Me.pgBowser.Padding = New System.Windows.Forms.Padding(3)
        Me.pgBowser.Size = New System.Drawing.Size(676, 96)
        Me.pgBowser.TabIndex = 0
        Me.pgBowser.Text = "Discussion"
        Me.pgBowser.UseVisualStyleBackColor = True
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WebBrowser1.Location = New System.Drawing.Point(3, 28)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(670, 65)
        Me.WebBrowser1.TabIndex = 0
        Me.WebBrowser1.Url = New System.Uri("", System.UriKind.Relative)
        '
        'ToolStrip1
        '
        Me.ToolStrip1.BackColor = System.Drawing.Color.Transparent
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripSeparator3, Me.tsbBug, Me.tsbInfo, Me.tsbQuestion, Me.tsbTask, Me.tsbBuild, Me.ToolStripSeparator4, Me.ToolStripLabel2, Me.ToolStripSeparator7, Me.tsbNew, Me.tsbInProgress, Me.tsbPaused, Me.tsbCanceled, Me.tsbFinished, Me.ToolStripSeparator6, Me.ToolStripLabel3, Me.ToolStripLabel4, Me.tstxtBy, Me.ToolStripLabel5, Me.ToolStripSeparator5, Me.tsbauto, Me.ToolStripSeparator8, Me.ToolStripLabel1, Me.ToolStripSeparator1, Me.btnReload, Me.ToolStripSeparator2})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(670, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'tsbBug
        '
        Me.tsbBug.Checked = True
        Me.tsbBug.CheckOnClick = True
        Me.tsbBug.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbBug.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbBug.Image = CType(resources.GetObject("tsbBug.Image"), System.Drawing.Image)
        Me.tsbBug.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBug.Name = "tsbBug"
        Me.tsbBug.Size = New System.Drawing.Size(23, 22)
        Me.tsbBug.Tag = "1"
        Me.tsbBug.Text = "ToolStripButton1"
        Me.tsbBug.ToolTipText = "Show bugs"
        '
        'tsbInfo
        '
        Me.tsbInfo.Checked = True
        Me.tsbInfo.CheckOnClick = True
        Me.tsbInfo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbInfo.Image = CType(resources.GetObject("tsbInfo.Image"), System.Drawing.Image)
        Me.tsbInfo.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbInfo.Name = "tsbInfo"
        Me.tsbInfo.Size = New System.Drawing.Size(23, 22)
        Me.tsbInfo.Tag = "2"
        Me.tsbInfo.Text = "ToolStripButton1"
        Me.tsbInfo.ToolTipText = "Show infos"
        '
        'tsbQuestion
        '
        Me.tsbQuestion.Checked = True
        Me.tsbQuestion.CheckOnClick = True
        Me.tsbQuestion.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbQuestion.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbQuestion.Image = CType(resources.GetObject("tsbQuestion.Image"), System.Drawing.Image)
        Me.tsbQuestion.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbQuestion.Name = "tsbQuestion"
        Me.tsbQuestion.Size = New System.Drawing.Size(23, 22)
        Me.tsbQuestion.Tag = "3"
        Me.tsbQuestion.Text = "ToolStripButton2"
        Me.tsbQuestion.ToolTipText = "Show questions"
        '
        'tsbTask
        '
        Me.tsbTask.Checked = True
        Me.tsbTask.CheckOnClick = True
        Me.tsbTask.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbTask.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbTask.Image = CType(resources.GetObject("tsbTask.Image"), System.Drawing.Image)
        Me.tsbTask.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbTask.Name = "tsbTask"
        Me.tsbTask.Size = New System.Drawing.Size(23, 22)
        Me.tsbTask.Tag = "4"
        Me.tsbTask.Text = "ToolStripButton3"
        Me.tsbTask.ToolTipText = "Show tasks"
        '
        'tsbBuild
        '
        Me.tsbBuild.Checked = True
        Me.tsbBuild.CheckOnClick = True
        Me.tsbBuild.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbBuild.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbBuild.Image = CType(resources.GetObject("tsbBuild.Image"), System.Drawing.Image)
        Me.tsbBuild.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbBuild.Name = "tsbBuild"
        Me.tsbBuild.Size = New System.Drawing.Size(23, 22)
        Me.tsbBuild.Tag = "0"
        Me.tsbBuild.Text = "ToolStripButton1"
        Me.tsbBuild.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.tsbBuild.ToolTipText = "Show builds"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'tsbauto
        '
        Me.tsbauto.Checked = True
        Me.tsbauto.CheckOnClick = True
        Me.tsbauto.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbauto.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbauto.Image = CType(resources.GetObject("tsbauto.Image"), System.Drawing.Image)
        Me.tsbauto.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbauto.Name = "tsbauto"
        Me.tsbauto.Size = New System.Drawing.Size(70, 22)
        Me.tsbauto.Text = "Autoexpand"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoSize = False
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(100, 22)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnReload
        '
        Me.btnReload.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnReload.Image = CType(resources.GetObject("btnReload.Image"), System.Drawing.Image)
        Me.btnReload.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnReload.Name = "btnReload"
        Me.btnReload.Size = New System.Drawing.Size(23, 22)
        Me.btnReload.Text = "Refresh (filter na typ zpávy zatím nefunguje)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'tsbNew
        '
        Me.tsbNew.Checked = True
        Me.tsbNew.CheckOnClick = True
        Me.tsbNew.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbNew.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbNew.Image = CType(resources.GetObject("tsbNew.Image"), System.Drawing.Image)
        Me.tsbNew.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbNew.Name = "tsbNew"
        Me.tsbNew.Size = New System.Drawing.Size(23, 22)
        Me.tsbNew.Text = "ToolStripButton1"
        Me.tsbNew.ToolTipText = "Show new"
        '
        'tsbCanceled
        '
        Me.tsbCanceled.Checked = True
        Me.tsbCanceled.CheckOnClick = True
        Me.tsbCanceled.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbCanceled.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbCanceled.Image = CType(resources.GetObject("tsbCanceled.Image"), System.Drawing.Image)
        Me.tsbCanceled.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCanceled.Name = "tsbCanceled"
        Me.tsbCanceled.Size = New System.Drawing.Size(23, 22)
        Me.tsbCanceled.Text = "ToolStripButton2"
        Me.tsbCanceled.ToolTipText = "Show canceled"
        '
        'tsbInProgress
        '
        Me.tsbInProgress.Checked = True
        Me.tsbInProgress.CheckOnClick = True
        Me.tsbInProgress.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbInProgress.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbInProgress.Image = CType(resources.GetObject("tsbInProgress.Image"), System.Drawing.Image)
        Me.tsbInProgress.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbInProgress.Name = "tsbInProgress"
        Me.tsbInProgress.Size = New System.Drawing.Size(23, 22)
        Me.tsbInProgress.Text = "ToolStripButton3"
        Me.tsbInProgress.ToolTipText = "Show inprogress"
        '
        'tsbPaused
        '
        Me.tsbPaused.Checked = True
        Me.tsbPaused.CheckOnClick = True
        Me.tsbPaused.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbPaused.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbPaused.Image = CType(resources.GetObject("tsbPaused.Image"), System.Drawing.Image)
        Me.tsbPaused.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbPaused.Name = "tsbPaused"
        Me.tsbPaused.Size = New System.Drawing.Size(23, 22)
        Me.tsbPaused.Text = "ToolStripButton4"
        Me.tsbPaused.ToolTipText = "Show paused"
        '
        'tsbFinished
        '
        Me.tsbFinished.Checked = True
        Me.tsbFinished.CheckOnClick = True
        Me.tsbFinished.CheckState = System.Windows.Forms.CheckState.Checked
        Me.tsbFinished.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbFinished.Image = CType(resources.GetObject("tsbFinished.Image"), System.Drawing.Image)
        Me.tsbFinished.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbFinished.Name = "tsbFinished"
        Me.tsbFinished.Size = New System.Drawing.Size(23, 22)
        Me.tsbFinished.Text = "ToolStripButton5"
        Me.tsbFinished.ToolTipText = "Show finished"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.AutoSize = False
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(25, 22)
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(25, 22)
        '
        'tstxtBy
        '
        Me.tstxtBy.Name = "tstxtBy"
        Me.tstxtBy.Size = New System.Drawing.Size(40, 25)
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripLabel4.Text = "By:"
        '
        'ToolStripLabel5
        '
        Me.ToolStripLabel5.AutoSize = False
        Me.ToolStripLabel5.Name = "ToolStripLabel5"
        Me.ToolStripLabel5.Size = New System.Drawing.Size(25, 22)
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'HtmlBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "HtmlBrowser"
        Me.Size = New System.Drawing.Size(751, 183)
        Me.TabControl1.ResumeLayout(False)
        Me.pgBowser.ResumeLayout(False)
        Me.pgBowser.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents pgBowser As System.Windows.Forms.TabPage
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents btnReload As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbBug As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbInfo As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbQuestion As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbTask As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbBuild As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsbauto As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbInProgress As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbPaused As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCanceled As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbFinished As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents tstxtBy As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents ToolStripLabel5 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator

End Class
