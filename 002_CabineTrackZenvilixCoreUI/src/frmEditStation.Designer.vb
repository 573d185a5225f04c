<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditStation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditStation))
        Me.Label3 = New System.Windows.Forms.Label()
        Me.nudRemove = New System.Windows.Forms.NumericUpDown()
        Me.nudDuplicate = New System.Windows.Forms.NumericUpDown()
        Me.nudTagMgrDupTime = New System.Windows.Forms.NumericUpDown()
        Me.nudTagMgrTimeOut = New System.Windows.Forms.NumericUpDown()
        Me.nudTampDelay = New System.Windows.Forms.NumericUpDown()
        Me.lblLeftArea = New System.Windows.Forms.Label()
        Me.lblLogDuplicate = New System.Windows.Forms.Label()
        Me.lblTagMgrDupTime = New System.Windows.Forms.Label()
        Me.lblTagMgrTimeOut = New System.Windows.Forms.Label()
        Me.lblTampDelay = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.rtxActivationKey = New System.Windows.Forms.RichTextBox()
        Me.rtxLicenseKey = New System.Windows.Forms.RichTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.lblIPAddress = New System.Windows.Forms.Label()
        Me.txtIPAddress = New System.Windows.Forms.TextBox()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.chkPortalType = New System.Windows.Forms.CheckBox()
        Me.chkHerculesType = New System.Windows.Forms.CheckBox()
        Me.chkMobileType = New System.Windows.Forms.CheckBox()
        Me.chkEclipseType = New System.Windows.Forms.CheckBox()
        CType(Me.nudRemove, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudDuplicate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTagMgrDupTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTagMgrTimeOut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudTampDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(129, 86)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 17)
        Me.Label3.TabIndex = 52
        Me.Label3.Text = "Portal Type"
        '
        'nudRemove
        '
        Me.nudRemove.Location = New System.Drawing.Point(637, 199)
        Me.nudRemove.Margin = New System.Windows.Forms.Padding(4)
        Me.nudRemove.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
        Me.nudRemove.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudRemove.Name = "nudRemove"
        Me.nudRemove.Size = New System.Drawing.Size(133, 22)
        Me.nudRemove.TabIndex = 51
        Me.nudRemove.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudRemove.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudRemove.Visible = False
        '
        'nudDuplicate
        '
        Me.nudDuplicate.Location = New System.Drawing.Point(589, 117)
        Me.nudDuplicate.Margin = New System.Windows.Forms.Padding(4)
        Me.nudDuplicate.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
        Me.nudDuplicate.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudDuplicate.Name = "nudDuplicate"
        Me.nudDuplicate.Size = New System.Drawing.Size(133, 22)
        Me.nudDuplicate.TabIndex = 50
        Me.nudDuplicate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudDuplicate.Value = New Decimal(New Integer() {300, 0, 0, 0})
        '
        'nudTagMgrDupTime
        '
        Me.nudTagMgrDupTime.Location = New System.Drawing.Point(243, 245)
        Me.nudTagMgrDupTime.Margin = New System.Windows.Forms.Padding(4)
        Me.nudTagMgrDupTime.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
        Me.nudTagMgrDupTime.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudTagMgrDupTime.Name = "nudTagMgrDupTime"
        Me.nudTagMgrDupTime.Size = New System.Drawing.Size(133, 22)
        Me.nudTagMgrDupTime.TabIndex = 49
        Me.nudTagMgrDupTime.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudTagMgrDupTime.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudTagMgrDupTime.Visible = False
        '
        'nudTagMgrTimeOut
        '
        Me.nudTagMgrTimeOut.Location = New System.Drawing.Point(243, 199)
        Me.nudTagMgrTimeOut.Margin = New System.Windows.Forms.Padding(4)
        Me.nudTagMgrTimeOut.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
        Me.nudTagMgrTimeOut.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudTagMgrTimeOut.Name = "nudTagMgrTimeOut"
        Me.nudTagMgrTimeOut.Size = New System.Drawing.Size(133, 22)
        Me.nudTagMgrTimeOut.TabIndex = 48
        Me.nudTagMgrTimeOut.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudTagMgrTimeOut.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudTagMgrTimeOut.Visible = False
        '
        'nudTampDelay
        '
        Me.nudTampDelay.Location = New System.Drawing.Point(243, 154)
        Me.nudTampDelay.Margin = New System.Windows.Forms.Padding(4)
        Me.nudTampDelay.Maximum = New Decimal(New Integer() {86400, 0, 0, 0})
        Me.nudTampDelay.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudTampDelay.Name = "nudTampDelay"
        Me.nudTampDelay.Size = New System.Drawing.Size(133, 22)
        Me.nudTampDelay.TabIndex = 47
        Me.nudTampDelay.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.nudTampDelay.Value = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudTampDelay.Visible = False
        '
        'lblLeftArea
        '
        Me.lblLeftArea.AutoSize = True
        Me.lblLeftArea.Location = New System.Drawing.Point(451, 202)
        Me.lblLeftArea.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLeftArea.Name = "lblLeftArea"
        Me.lblLeftArea.Size = New System.Drawing.Size(141, 17)
        Me.lblLeftArea.TabIndex = 46
        Me.lblLeftArea.Text = "Left Area Timeout:"
        Me.lblLeftArea.Visible = False
        '
        'lblLogDuplicate
        '
        Me.lblLogDuplicate.AutoSize = True
        Me.lblLogDuplicate.Location = New System.Drawing.Point(415, 119)
        Me.lblLogDuplicate.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLogDuplicate.Name = "lblLogDuplicate"
        Me.lblLogDuplicate.Size = New System.Drawing.Size(166, 17)
        Me.lblLogDuplicate.TabIndex = 45
        Me.lblLogDuplicate.Text = "Log Dupicate Timeout:"
        '
        'lblTagMgrDupTime
        '
        Me.lblTagMgrDupTime.AutoSize = True
        Me.lblTagMgrDupTime.Location = New System.Drawing.Point(20, 247)
        Me.lblTagMgrDupTime.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTagMgrDupTime.Name = "lblTagMgrDupTime"
        Me.lblTagMgrDupTime.Size = New System.Drawing.Size(214, 17)
        Me.lblTagMgrDupTime.TabIndex = 44
        Me.lblTagMgrDupTime.Text = "Tag Manager Dup Timeout:"
        Me.lblTagMgrDupTime.Visible = False
        '
        'lblTagMgrTimeOut
        '
        Me.lblTagMgrTimeOut.AutoSize = True
        Me.lblTagMgrTimeOut.Location = New System.Drawing.Point(41, 202)
        Me.lblTagMgrTimeOut.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTagMgrTimeOut.Name = "lblTagMgrTimeOut"
        Me.lblTagMgrTimeOut.Size = New System.Drawing.Size(167, 17)
        Me.lblTagMgrTimeOut.TabIndex = 43
        Me.lblTagMgrTimeOut.Text = "Tag Manager Timeout:"
        Me.lblTagMgrTimeOut.Visible = False
        '
        'lblTampDelay
        '
        Me.lblTampDelay.AutoSize = True
        Me.lblTampDelay.Location = New System.Drawing.Point(41, 156)
        Me.lblTampDelay.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblTampDelay.Name = "lblTampDelay"
        Me.lblTampDelay.Size = New System.Drawing.Size(135, 17)
        Me.lblTampDelay.TabIndex = 42
        Me.lblTampDelay.Text = "Tamper Delay Time:"
        Me.lblTampDelay.Visible = False
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(243, 49)
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(4)
        Me.txtDescription.MaxLength = 18
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(376, 22)
        Me.txtDescription.TabIndex = 41
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(127, 50)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 18)
        Me.Label2.TabIndex = 40
        Me.Label2.Text = "Description:"
        '
        'rtxActivationKey
        '
        Me.rtxActivationKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtxActivationKey.Location = New System.Drawing.Point(131, 154)
        Me.rtxActivationKey.Margin = New System.Windows.Forms.Padding(4)
        Me.rtxActivationKey.MaxLength = 100
        Me.rtxActivationKey.Name = "rtxActivationKey"
        Me.rtxActivationKey.Size = New System.Drawing.Size(816, 58)
        Me.rtxActivationKey.TabIndex = 39
        Me.rtxActivationKey.Text = ""
        '
        'rtxLicenseKey
        '
        Me.rtxLicenseKey.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtxLicenseKey.Location = New System.Drawing.Point(131, 220)
        Me.rtxLicenseKey.Margin = New System.Windows.Forms.Padding(4)
        Me.rtxLicenseKey.MaxLength = 1250
        Me.rtxLicenseKey.Name = "rtxLicenseKey"
        Me.rtxLicenseKey.Size = New System.Drawing.Size(816, 117)
        Me.rtxLicenseKey.TabIndex = 38
        Me.rtxLicenseKey.Text = ""
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 158)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 17)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Activation Key:"
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(32, 224)
        Me.lblDescription.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(89, 17)
        Me.lblDescription.TabIndex = 37
        Me.lblDescription.Text = "License Key:"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(172, 20)
        Me.lblName.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(49, 17)
        Me.lblName.TabIndex = 29
        Me.lblName.Text = "Name:"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(243, 16)
        Me.txtName.Margin = New System.Windows.Forms.Padding(4)
        Me.txtName.MaxLength = 20
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(132, 22)
        Me.txtName.TabIndex = 30
        '
        'lblIPAddress
        '
        Me.lblIPAddress.AutoSize = True
        Me.lblIPAddress.Location = New System.Drawing.Point(141, 119)
        Me.lblIPAddress.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblIPAddress.Name = "lblIPAddress"
        Me.lblIPAddress.Size = New System.Drawing.Size(80, 17)
        Me.lblIPAddress.TabIndex = 31
        Me.lblIPAddress.Text = "IP Address:"
        '
        'txtIPAddress
        '
        Me.txtIPAddress.Location = New System.Drawing.Point(243, 116)
        Me.txtIPAddress.Margin = New System.Windows.Forms.Padding(4)
        Me.txtIPAddress.MaxLength = 18
        Me.txtIPAddress.Name = "txtIPAddress"
        Me.txtIPAddress.Size = New System.Drawing.Size(132, 22)
        Me.txtIPAddress.TabIndex = 32
        '
        'lblSeparator
        '
        Me.lblSeparator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Location = New System.Drawing.Point(96, 366)
        Me.lblSeparator.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(856, 2)
        Me.lblSeparator.TabIndex = 33
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(747, 384)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(4)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(100, 28)
        Me.btnOK.TabIndex = 34
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(855, 384)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(100, 28)
        Me.btnCancel.TabIndex = 35
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'chkPortalType
        '
        Me.chkPortalType.AutoSize = True
        Me.chkPortalType.Checked = True
        Me.chkPortalType.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkPortalType.Location = New System.Drawing.Point(243, 85)
        Me.chkPortalType.Margin = New System.Windows.Forms.Padding(4)
        Me.chkPortalType.Name = "chkPortalType"
        Me.chkPortalType.Size = New System.Drawing.Size(94, 21)
        Me.chkPortalType.TabIndex = 53
        Me.chkPortalType.Text = "CheckBox1"
        Me.chkPortalType.UseVisualStyleBackColor = True
        '
        'chkHerculesType
        '
        Me.chkHerculesType.AutoSize = True
        Me.chkHerculesType.Location = New System.Drawing.Point(349, 85)
        Me.chkHerculesType.Margin = New System.Windows.Forms.Padding(4)
        Me.chkHerculesType.Name = "chkHerculesType"
        Me.chkHerculesType.Size = New System.Drawing.Size(113, 21)
        Me.chkHerculesType.TabIndex = 54
        Me.chkHerculesType.Text = "CheckBox2"
        Me.chkHerculesType.UseVisualStyleBackColor = True
        '
        'chkMobileType
        '
        Me.chkMobileType.AutoSize = True
        Me.chkMobileType.Location = New System.Drawing.Point(601, 85)
        Me.chkMobileType.Margin = New System.Windows.Forms.Padding(4)
        Me.chkMobileType.Name = "chkMobileType"
        Me.chkMobileType.Size = New System.Drawing.Size(71, 21)
        Me.chkMobileType.TabIndex = 55
        Me.chkMobileType.Text = "Mobile"
        Me.chkMobileType.UseVisualStyleBackColor = True
        '
        'chkEclipseType
        '
        Me.chkEclipseType.AutoSize = True
        Me.chkEclipseType.Location = New System.Drawing.Point(479, 85)
        Me.chkEclipseType.Margin = New System.Windows.Forms.Padding(4)
        Me.chkEclipseType.Name = "chkEclipseType"
        Me.chkEclipseType.Size = New System.Drawing.Size(102, 21)
        Me.chkEclipseType.TabIndex = 56
        Me.chkEclipseType.Text = "EclipseGo"
        Me.chkEclipseType.UseVisualStyleBackColor = True
        '
        'frmEditStation
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(975, 430)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkEclipseType)
        Me.Controls.Add(Me.chkMobileType)
        Me.Controls.Add(Me.chkHerculesType)
        Me.Controls.Add(Me.chkPortalType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.nudRemove)
        Me.Controls.Add(Me.nudDuplicate)
        Me.Controls.Add(Me.nudTagMgrDupTime)
        Me.Controls.Add(Me.nudTagMgrTimeOut)
        Me.Controls.Add(Me.nudTampDelay)
        Me.Controls.Add(Me.lblLeftArea)
        Me.Controls.Add(Me.lblLogDuplicate)
        Me.Controls.Add(Me.lblTagMgrDupTime)
        Me.Controls.Add(Me.lblTagMgrTimeOut)
        Me.Controls.Add(Me.lblTampDelay)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.rtxActivationKey)
        Me.Controls.Add(Me.rtxLicenseKey)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.lblIPAddress)
        Me.Controls.Add(Me.txtIPAddress)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmEditStation"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Station"
        CType(Me.nudRemove, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudDuplicate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTagMgrDupTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTagMgrTimeOut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudTampDelay, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label3 As Label
    Friend WithEvents nudRemove As NumericUpDown
    Friend WithEvents nudDuplicate As NumericUpDown
    Friend WithEvents nudTagMgrDupTime As NumericUpDown
    Friend WithEvents nudTagMgrTimeOut As NumericUpDown
    Friend WithEvents nudTampDelay As NumericUpDown
    Friend WithEvents lblLeftArea As Label
    Friend WithEvents lblLogDuplicate As Label
    Friend WithEvents lblTagMgrDupTime As Label
    Friend WithEvents lblTagMgrTimeOut As Label
    Friend WithEvents lblTampDelay As Label
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents rtxActivationKey As RichTextBox
    Friend WithEvents rtxLicenseKey As RichTextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents lblDescription As Label
    Friend WithEvents lblName As Label
    Friend WithEvents txtName As TextBox
    Friend WithEvents lblIPAddress As Label
    Friend WithEvents txtIPAddress As TextBox
    Friend WithEvents lblSeparator As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents chkPortalType As CheckBox
    Friend WithEvents chkHerculesType As CheckBox
    Friend WithEvents chkMobileType As CheckBox
    Friend WithEvents chkEclipseType As CheckBox
End Class
