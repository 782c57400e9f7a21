<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmmain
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmmain))
    Me.cboDevices = New System.Windows.Forms.ComboBox()
    Me.lblDevice = New System.Windows.Forms.Label()
    Me.lblProfile = New System.Windows.Forms.Label()
    Me.cboProfiles = New System.Windows.Forms.ComboBox()
    Me.cmdApply = New elnoRix.UIButton()
    Me.SuspendLayout()
    '
    'cboDevices
    '
    Me.cboDevices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboDevices.FormattingEnabled = True
    Me.cboDevices.Location = New System.Drawing.Point(85, 12)
    Me.cboDevices.Name = "cboDevices"
    Me.cboDevices.Size = New System.Drawing.Size(307, 21)
    Me.cboDevices.TabIndex = 0
    '
    'lblDevice
    '
    Me.lblDevice.AutoSize = True
    Me.lblDevice.ForeColor = System.Drawing.Color.White
    Me.lblDevice.Location = New System.Drawing.Point(21, 15)
    Me.lblDevice.Name = "lblDevice"
    Me.lblDevice.Size = New System.Drawing.Size(41, 13)
    Me.lblDevice.TabIndex = 1
    Me.lblDevice.Text = "Device"
    '
    'lblProfile
    '
    Me.lblProfile.AutoSize = True
    Me.lblProfile.ForeColor = System.Drawing.Color.White
    Me.lblProfile.Location = New System.Drawing.Point(21, 57)
    Me.lblProfile.Name = "lblProfile"
    Me.lblProfile.Size = New System.Drawing.Size(36, 13)
    Me.lblProfile.TabIndex = 2
    Me.lblProfile.Text = "Profile"
    '
    'cboProfiles
    '
    Me.cboProfiles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.cboProfiles.FormattingEnabled = True
    Me.cboProfiles.Location = New System.Drawing.Point(85, 54)
    Me.cboProfiles.Name = "cboProfiles"
    Me.cboProfiles.Size = New System.Drawing.Size(307, 21)
    Me.cboProfiles.TabIndex = 3
    '
    'cmdApply
    '
    Me.cmdApply.BackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(155, Byte), Integer))
    Me.cmdApply.ExtraText = Nothing
    Me.cmdApply.FlatAppearance.BorderSize = 0
    Me.cmdApply.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(232, Byte), Integer))
    Me.cmdApply.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(60, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(232, Byte), Integer))
    Me.cmdApply.FlatStyle = System.Windows.Forms.FlatStyle.Flat
    Me.cmdApply.ForeColor = System.Drawing.Color.White
    Me.cmdApply.Location = New System.Drawing.Point(85, 96)
    Me.cmdApply.Name = "cmdApply"
    Me.cmdApply.PaletteMode = elnoRix.PaletteMode.None
    Me.cmdApply.Size = New System.Drawing.Size(96, 35)
    Me.cmdApply.TabIndex = 4
    Me.cmdApply.Text = "Apply"
    Me.cmdApply.UseVisualStyleBackColor = False
    '
    'frmmain
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(81, Byte), Integer), CType(CType(155, Byte), Integer))
    Me.ClientSize = New System.Drawing.Size(422, 143)
    Me.Controls.Add(Me.cmdApply)
    Me.Controls.Add(Me.cboProfiles)
    Me.Controls.Add(Me.lblProfile)
    Me.Controls.Add(Me.lblDevice)
    Me.Controls.Add(Me.cboDevices)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "frmmain"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "calneRel Capture Setup"
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents cboDevices As System.Windows.Forms.ComboBox
  Friend WithEvents lblDevice As System.Windows.Forms.Label
  Friend WithEvents lblProfile As System.Windows.Forms.Label
  Friend WithEvents cboProfiles As System.Windows.Forms.ComboBox
  Friend WithEvents cmdApply As elnoRix.UIButton

End Class
