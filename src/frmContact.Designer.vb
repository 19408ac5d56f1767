<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContact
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
    Me.btnOK = New System.Windows.Forms.Button()
    Me.GroupBox2 = New System.Windows.Forms.GroupBox()
    Me.rbtNo = New System.Windows.Forms.RadioButton()
    Me.rbtYes = New System.Windows.Forms.RadioButton()
    Me.lblBottom = New System.Windows.Forms.Label()
    Me.lblTop = New System.Windows.Forms.Label()
    Me.lblName = New System.Windows.Forms.Label()
    Me.txtEmail = New System.Windows.Forms.TextBox()
    Me.txtName = New System.Windows.Forms.TextBox()
    Me.txtPhone = New System.Windows.Forms.TextBox()
    Me.lblEmail = New System.Windows.Forms.Label()
    Me.lblPhone = New System.Windows.Forms.Label()
    Me.btnCancel = New System.Windows.Forms.Button()
    Me.GroupBox2.SuspendLayout()
    Me.SuspendLayout()
    '
    'btnOK
    '
    Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.btnOK.Enabled = False
    Me.btnOK.Location = New System.Drawing.Point(347, 240)
    Me.btnOK.Name = "btnOK"
    Me.btnOK.Size = New System.Drawing.Size(75, 23)
    Me.btnOK.TabIndex = 7
    Me.btnOK.Text = "OK"
    Me.btnOK.UseVisualStyleBackColor = True
    '
    'GroupBox2
    '
    Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.GroupBox2.Controls.Add(Me.rbtNo)
    Me.GroupBox2.Controls.Add(Me.rbtYes)
    Me.GroupBox2.Controls.Add(Me.lblBottom)
    Me.GroupBox2.Controls.Add(Me.lblTop)
    Me.GroupBox2.Controls.Add(Me.lblName)
    Me.GroupBox2.Controls.Add(Me.txtEmail)
    Me.GroupBox2.Controls.Add(Me.txtName)
    Me.GroupBox2.Controls.Add(Me.txtPhone)
    Me.GroupBox2.Controls.Add(Me.lblEmail)
    Me.GroupBox2.Controls.Add(Me.lblPhone)
    Me.GroupBox2.Location = New System.Drawing.Point(6, 6)
    Me.GroupBox2.Name = "GroupBox2"
    Me.GroupBox2.Size = New System.Drawing.Size(418, 228)
    Me.GroupBox2.TabIndex = 6
    Me.GroupBox2.TabStop = False
    '
    'rbtNo
    '
    Me.rbtNo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.rbtNo.AutoSize = True
    Me.rbtNo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.rbtNo.Location = New System.Drawing.Point(185, 189)
    Me.rbtNo.Name = "rbtNo"
    Me.rbtNo.Size = New System.Drawing.Size(98, 17)
    Me.rbtNo.TabIndex = 2
    Me.rbtNo.TabStop = True
    Me.rbtNo.Text = "Nesouhlasím"
    Me.rbtNo.UseVisualStyleBackColor = True
    '
    'rbtYes
    '
    Me.rbtYes.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.rbtYes.AutoSize = True
    Me.rbtYes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.rbtYes.Location = New System.Drawing.Point(316, 189)
    Me.rbtYes.Name = "rbtYes"
    Me.rbtYes.Size = New System.Drawing.Size(84, 17)
    Me.rbtYes.TabIndex = 2
    Me.rbtYes.TabStop = True
    Me.rbtYes.Text = "Souhlasím"
    Me.rbtYes.UseVisualStyleBackColor = True
    '
    'lblBottom
    '
    Me.lblBottom.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblBottom.Location = New System.Drawing.Point(42, 140)
    Me.lblBottom.Name = "lblBottom"
    Me.lblBottom.Size = New System.Drawing.Size(358, 46)
    Me.lblBottom.TabIndex = 1
    Me.lblBottom.Text = "Údaje budou použity výhradně pro informování  o změnách  programu. Můžete je změni" & _
        "t v Nastavení, skupina 8.8."
    '
    'lblTop
    '
    Me.lblTop.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
    Me.lblTop.Location = New System.Drawing.Point(6, 16)
    Me.lblTop.Name = "lblTop"
    Me.lblTop.Size = New System.Drawing.Size(351, 29)
    Me.lblTop.TabIndex = 1
    Me.lblTop.Text = "Prosíme o zadání následujících kontaktních údajů:"
    '
    'lblName
    '
    Me.lblName.Location = New System.Drawing.Point(42, 81)
    Me.lblName.Name = "lblName"
    Me.lblName.Size = New System.Drawing.Size(75, 20)
    Me.lblName.TabIndex = 1
    Me.lblName.Text = "Jméno"
    '
    'txtEmail
    '
    Me.txtEmail.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtEmail.Location = New System.Drawing.Point(120, 52)
    Me.txtEmail.Name = "txtEmail"
    Me.txtEmail.Size = New System.Drawing.Size(280, 20)
    Me.txtEmail.TabIndex = 0
    '
    'txtName
    '
    Me.txtName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtName.Location = New System.Drawing.Point(120, 78)
    Me.txtName.Name = "txtName"
    Me.txtName.Size = New System.Drawing.Size(280, 20)
    Me.txtName.TabIndex = 0
    '
    'txtPhone
    '
    Me.txtPhone.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtPhone.Location = New System.Drawing.Point(120, 104)
    Me.txtPhone.Name = "txtPhone"
    Me.txtPhone.Size = New System.Drawing.Size(280, 20)
    Me.txtPhone.TabIndex = 0
    '
    'lblEmail
    '
    Me.lblEmail.Location = New System.Drawing.Point(42, 55)
    Me.lblEmail.Name = "lblEmail"
    Me.lblEmail.Size = New System.Drawing.Size(75, 20)
    Me.lblEmail.TabIndex = 1
    Me.lblEmail.Text = "Email"
    '
    'lblPhone
    '
    Me.lblPhone.Location = New System.Drawing.Point(39, 107)
    Me.lblPhone.Name = "lblPhone"
    Me.lblPhone.Size = New System.Drawing.Size(75, 20)
    Me.lblPhone.TabIndex = 1
    Me.lblPhone.Text = "Telefon"
    '
    'btnCancel
    '
    Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnCancel.Location = New System.Drawing.Point(266, 240)
    Me.btnCancel.Name = "btnCancel"
    Me.btnCancel.Size = New System.Drawing.Size(75, 23)
    Me.btnCancel.TabIndex = 7
    Me.btnCancel.Text = "Později"
    Me.btnCancel.UseVisualStyleBackColor = True
    '
    'frmContact
    '
    Me.AcceptButton = Me.btnOK
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.btnCancel
    Me.ClientSize = New System.Drawing.Size(434, 275)
    Me.ControlBox = False
    Me.Controls.Add(Me.btnCancel)
    Me.Controls.Add(Me.btnOK)
    Me.Controls.Add(Me.GroupBox2)
    Me.Name = "frmContact"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Kontaktní údaje"
    Me.GroupBox2.ResumeLayout(False)
    Me.GroupBox2.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents btnOK As System.Windows.Forms.Button
  Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
  Friend WithEvents txtName As System.Windows.Forms.TextBox
  Friend WithEvents txtEmail As System.Windows.Forms.TextBox
  Friend WithEvents txtPhone As System.Windows.Forms.TextBox
  Public WithEvents lblTop As System.Windows.Forms.Label
  Public WithEvents lblName As System.Windows.Forms.Label
  Public WithEvents lblPhone As System.Windows.Forms.Label
  Public WithEvents lblEmail As System.Windows.Forms.Label
  Public WithEvents lblBottom As System.Windows.Forms.Label
  Friend WithEvents rbtNo As System.Windows.Forms.RadioButton
  Public WithEvents rbtYes As System.Windows.Forms.RadioButton
  Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
