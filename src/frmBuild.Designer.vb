<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBuild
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.rbtBeta = New System.Windows.Forms.RadioButton
        Me.rbtFinal = New System.Windows.Forms.RadioButton
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'rbtBeta
        '
        Me.rbtBeta.AutoSize = True
        Me.rbtBeta.Checked = True
        Me.rbtBeta.Location = New System.Drawing.Point(16, 14)
        Me.rbtBeta.Name = "rbtBeta"
        Me.rbtBeta.TabIndex = 0
        Me.rbtBeta.TabStop = True
        Me.rbtBeta.Text = "Beta verze"
        Me.rbtBeta.UseVisualStyleBackColor = True
        '
        'rbtFinal
        '
        Me.rbtFinal.AutoSize = True
        Me.rbtFinal.Location = New System.Drawing.Point(16, 40)
        Me.rbtFinal.Name = "rbtFinal"
        Me.rbtFinal.TabIndex = 1
        Me.rbtFinal.Text = "Finální verze"
        Me.rbtFinal.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(72, 74)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(153, 74)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Storno"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmBuild
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(240, 109)
        Me.ControlBox = False
        Me.Controls.Add(Me.rbtBeta)
        Me.Controls.Add(Me.rbtFinal)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Name = "frmBuild"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Vytvořit build"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbtBeta As System.Windows.Forms.RadioButton
    Friend WithEvents rbtFinal As System.Windows.Forms.RadioButton
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
