<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdateApp
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chbLanguages = New System.Windows.Forms.CheckBox
        Me.chbDatabases = New System.Windows.Forms.CheckBox
        Me.chbFiles = New System.Windows.Forms.CheckBox
        Me.chbTemplates = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chbLanguages)
        Me.Panel1.Controls.Add(Me.chbDatabases)
        Me.Panel1.Controls.Add(Me.chbFiles)
        Me.Panel1.Controls.Add(Me.chbTemplates)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(275, 161)
        Me.Panel1.TabIndex = 0
        '
        'chbLanguages
        '
        Me.chbLanguages.AutoSize = True
        Me.chbLanguages.Checked = True
        Me.chbLanguages.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbLanguages.Location = New System.Drawing.Point(37, 111)
        Me.chbLanguages.Name = "chbLanguages"
        Me.chbLanguages.Size = New System.Drawing.Size(115, 24)
        Me.chbLanguages.TabIndex = 0
        Me.chbLanguages.Text = "Languages"
        Me.chbLanguages.UseVisualStyleBackColor = True
        '
        'chbDatabases
        '
        Me.chbDatabases.AutoSize = True
        Me.chbDatabases.Checked = True
        Me.chbDatabases.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbDatabases.Location = New System.Drawing.Point(37, 81)
        Me.chbDatabases.Name = "chbDatabases"
        Me.chbDatabases.Size = New System.Drawing.Size(113, 24)
        Me.chbDatabases.TabIndex = 0
        Me.chbDatabases.Text = "Databases"
        Me.chbDatabases.UseVisualStyleBackColor = True
        '
        'chbFiles
        '
        Me.chbFiles.AutoSize = True
        Me.chbFiles.Checked = True
        Me.chbFiles.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbFiles.Location = New System.Drawing.Point(37, 51)
        Me.chbFiles.Name = "chbFiles"
        Me.chbFiles.Size = New System.Drawing.Size(68, 24)
        Me.chbFiles.TabIndex = 0
        Me.chbFiles.Text = "Files"
        Me.chbFiles.UseVisualStyleBackColor = True
        '
        'chbTemplates
        '
        Me.chbTemplates.AutoSize = True
        Me.chbTemplates.Checked = True
        Me.chbTemplates.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chbTemplates.Location = New System.Drawing.Point(37, 21)
        Me.chbTemplates.Name = "chbTemplates"
        Me.chbTemplates.Size = New System.Drawing.Size(109, 24)
        Me.chbTemplates.TabIndex = 0
        Me.chbTemplates.Text = "Templates"
        Me.chbTemplates.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(306, 12)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(96, 35)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(306, 53)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(96, 35)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Storno"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmUpdateApp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(414, 185)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.Panel1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmUpdateApp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Application update"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Public WithEvents chbTemplates As System.Windows.Forms.CheckBox
    Public WithEvents chbLanguages As System.Windows.Forms.CheckBox
    Public WithEvents chbDatabases As System.Windows.Forms.CheckBox
    Public WithEvents chbFiles As System.Windows.Forms.CheckBox
End Class
