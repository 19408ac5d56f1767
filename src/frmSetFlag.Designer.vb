<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetFlag
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSetFlag))
        Me.rbClear2 = New System.Windows.Forms.RadioButton
        Me.rbClear1 = New System.Windows.Forms.RadioButton
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.numBuild = New System.Windows.Forms.NumericUpDown
        Me.btnSetBeta = New System.Windows.Forms.Button
        Me.btnSetFinal = New System.Windows.Forms.Button
        Me.btnCancel1 = New System.Windows.Forms.Button
        Me.rbSet5 = New System.Windows.Forms.RadioButton
        Me.rbSet4 = New System.Windows.Forms.RadioButton
        Me.rbSet3 = New System.Windows.Forms.RadioButton
        Me.rbSet2 = New System.Windows.Forms.RadioButton
        Me.rbSet1 = New System.Windows.Forms.RadioButton
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.btnCancel2 = New System.Windows.Forms.Button
        Me.btnClearFinal = New System.Windows.Forms.Button
        Me.btnClearBeta = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.numBuild, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbClear2
        '
        Me.rbClear2.AutoSize = True
        Me.rbClear2.Location = New System.Drawing.Point(38, 63)
        Me.rbClear2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbClear2.Name = "rbClear2"
        Me.rbClear2.Size = New System.Drawing.Size(83, 24)
        Me.rbClear2.TabIndex = 0
        Me.rbClear2.Text = "All files"
        Me.rbClear2.UseVisualStyleBackColor = True
        '
        'rbClear1
        '
        Me.rbClear1.AutoSize = True
        Me.rbClear1.Checked = True
        Me.rbClear1.Location = New System.Drawing.Point(38, 28)
        Me.rbClear1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbClear1.Name = "rbClear1"
        Me.rbClear1.Size = New System.Drawing.Size(129, 24)
        Me.rbClear1.TabIndex = 0
        Me.rbClear1.TabStop = True
        Me.rbClear1.Text = "Selected files"
        Me.rbClear1.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(3, 3)
        Me.TabControl1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(450, 257)
        Me.TabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.numBuild)
        Me.TabPage1.Controls.Add(Me.btnSetBeta)
        Me.TabPage1.Controls.Add(Me.btnSetFinal)
        Me.TabPage1.Controls.Add(Me.btnCancel1)
        Me.TabPage1.Controls.Add(Me.rbSet5)
        Me.TabPage1.Controls.Add(Me.rbSet4)
        Me.TabPage1.Controls.Add(Me.rbSet3)
        Me.TabPage1.Controls.Add(Me.rbSet2)
        Me.TabPage1.Controls.Add(Me.rbSet1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 29)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabPage1.Size = New System.Drawing.Size(442, 224)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Set flags"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'numBuild
        '
        Me.numBuild.Location = New System.Drawing.Point(210, 169)
        Me.numBuild.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.numBuild.Name = "numBuild"
        Me.numBuild.Size = New System.Drawing.Size(60, 26)
        Me.numBuild.TabIndex = 3
        '
        'btnSetBeta
        '
        Me.btnSetBeta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetBeta.Image = CType(resources.GetObject("btnSetBeta.Image"), System.Drawing.Image)
        Me.btnSetBeta.Location = New System.Drawing.Point(272, 23)
        Me.btnSetBeta.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnSetBeta.Name = "btnSetBeta"
        Me.btnSetBeta.Size = New System.Drawing.Size(150, 35)
        Me.btnSetBeta.TabIndex = 2
        Me.btnSetBeta.Text = "Set Beta flag"
        Me.btnSetBeta.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSetBeta.UseVisualStyleBackColor = True
        '
        'btnSetFinal
        '
        Me.btnSetFinal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetFinal.Image = CType(resources.GetObject("btnSetFinal.Image"), System.Drawing.Image)
        Me.btnSetFinal.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnSetFinal.Location = New System.Drawing.Point(272, 68)
        Me.btnSetFinal.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnSetFinal.Name = "btnSetFinal"
        Me.btnSetFinal.Size = New System.Drawing.Size(150, 35)
        Me.btnSetFinal.TabIndex = 2
        Me.btnSetFinal.Text = "Set Final flag"
        Me.btnSetFinal.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnSetFinal.UseVisualStyleBackColor = True
        '
        'btnCancel1
        '
        Me.btnCancel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel1.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel1.Location = New System.Drawing.Point(272, 112)
        Me.btnCancel1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancel1.Name = "btnCancel1"
        Me.btnCancel1.Size = New System.Drawing.Size(150, 35)
        Me.btnCancel1.TabIndex = 2
        Me.btnCancel1.Text = "Cancel"
        Me.btnCancel1.UseVisualStyleBackColor = True
        '
        'rbSet5
        '
        Me.rbSet5.AutoSize = True
        Me.rbSet5.Location = New System.Drawing.Point(38, 169)
        Me.rbSet5.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbSet5.Name = "rbSet5"
        Me.rbSet5.Size = New System.Drawing.Size(162, 24)
        Me.rbSet5.TabIndex = 0
        Me.rbSet5.Text = "Files from build no"
        Me.rbSet5.UseVisualStyleBackColor = True
        '
        'rbSet4
        '
        Me.rbSet4.AutoSize = True
        Me.rbSet4.Location = New System.Drawing.Point(38, 134)
        Me.rbSet4.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbSet4.Name = "rbSet4"
        Me.rbSet4.Size = New System.Drawing.Size(202, 24)
        Me.rbSet4.TabIndex = 0
        Me.rbSet4.Text = "Files from last final build"
        Me.rbSet4.UseVisualStyleBackColor = True
        '
        'rbSet3
        '
        Me.rbSet3.AutoSize = True
        Me.rbSet3.Location = New System.Drawing.Point(38, 98)
        Me.rbSet3.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbSet3.Name = "rbSet3"
        Me.rbSet3.Size = New System.Drawing.Size(205, 24)
        Me.rbSet3.TabIndex = 0
        Me.rbSet3.Text = "Files from last beta build"
        Me.rbSet3.UseVisualStyleBackColor = True
        '
        'rbSet2
        '
        Me.rbSet2.AutoSize = True
        Me.rbSet2.Location = New System.Drawing.Point(38, 63)
        Me.rbSet2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbSet2.Name = "rbSet2"
        Me.rbSet2.Size = New System.Drawing.Size(97, 24)
        Me.rbSet2.TabIndex = 0
        Me.rbSet2.Text = "Last files"
        Me.rbSet2.UseVisualStyleBackColor = True
        '
        'rbSet1
        '
        Me.rbSet1.AutoSize = True
        Me.rbSet1.Checked = True
        Me.rbSet1.Location = New System.Drawing.Point(38, 28)
        Me.rbSet1.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.rbSet1.Name = "rbSet1"
        Me.rbSet1.Size = New System.Drawing.Size(129, 24)
        Me.rbSet1.TabIndex = 0
        Me.rbSet1.TabStop = True
        Me.rbSet1.Text = "Selected files"
        Me.rbSet1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.rbClear1)
        Me.TabPage2.Controls.Add(Me.rbClear2)
        Me.TabPage2.Controls.Add(Me.btnCancel2)
        Me.TabPage2.Controls.Add(Me.btnClearFinal)
        Me.TabPage2.Controls.Add(Me.btnClearBeta)
        Me.TabPage2.Location = New System.Drawing.Point(4, 29)
        Me.TabPage2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TabPage2.Size = New System.Drawing.Size(442, 224)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Clear flags"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'btnCancel2
        '
        Me.btnCancel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel2.Location = New System.Drawing.Point(262, 112)
        Me.btnCancel2.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnCancel2.Name = "btnCancel2"
        Me.btnCancel2.Size = New System.Drawing.Size(165, 35)
        Me.btnCancel2.TabIndex = 1
        Me.btnCancel2.Text = "Cancel"
        Me.btnCancel2.UseVisualStyleBackColor = True
        '
        'btnClearFinal
        '
        Me.btnClearFinal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearFinal.Image = CType(resources.GetObject("btnClearFinal.Image"), System.Drawing.Image)
        Me.btnClearFinal.Location = New System.Drawing.Point(262, 68)
        Me.btnClearFinal.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnClearFinal.Name = "btnClearFinal"
        Me.btnClearFinal.Size = New System.Drawing.Size(165, 35)
        Me.btnClearFinal.TabIndex = 1
        Me.btnClearFinal.Text = "Clear Final flags"
        Me.btnClearFinal.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnClearFinal.UseVisualStyleBackColor = True
        '
        'btnClearBeta
        '
        Me.btnClearBeta.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClearBeta.Image = CType(resources.GetObject("btnClearBeta.Image"), System.Drawing.Image)
        Me.btnClearBeta.Location = New System.Drawing.Point(262, 23)
        Me.btnClearBeta.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.btnClearBeta.Name = "btnClearBeta"
        Me.btnClearBeta.Size = New System.Drawing.Size(165, 35)
        Me.btnClearBeta.TabIndex = 1
        Me.btnClearBeta.Text = "Clear Beta flags"
        Me.btnClearBeta.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnClearBeta.UseVisualStyleBackColor = True
        '
        'frmSetFlag
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 266)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Name = "frmSetFlag"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Flag operations"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.numBuild, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents rbClear2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbClear1 As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents btnSetBeta As System.Windows.Forms.Button
    Friend WithEvents btnSetFinal As System.Windows.Forms.Button
    Friend WithEvents btnCancel1 As System.Windows.Forms.Button
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents btnCancel2 As System.Windows.Forms.Button
    Friend WithEvents btnClearBeta As System.Windows.Forms.Button
    Friend WithEvents numBuild As System.Windows.Forms.NumericUpDown
    Friend WithEvents rbSet5 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSet4 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSet3 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSet2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbSet1 As System.Windows.Forms.RadioButton
    Friend WithEvents btnClearFinal As System.Windows.Forms.Button
End Class
