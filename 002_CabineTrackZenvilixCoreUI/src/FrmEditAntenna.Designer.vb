<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEditAntenna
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEditAntenna))
        Me.dateLastUpdate = New DevExpress.XtraEditors.DateEdit()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.lblCurrConfig = New System.Windows.Forms.Label()
        Me.lblPortal = New System.Windows.Forms.Label()
        Me.txtPortal = New System.Windows.Forms.TextBox()
        Me.lblLastUpdated = New System.Windows.Forms.Label()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblStation = New System.Windows.Forms.Label()
        Me.txtStation = New System.Windows.Forms.TextBox()
        Me.txtAntennaID = New System.Windows.Forms.TextBox()
        Me.txtPower = New System.Windows.Forms.TextBox()
        Me.lblPower = New System.Windows.Forms.Label()
        Me.chbEnabled = New System.Windows.Forms.CheckBox()
        Me.txtSensitivity = New System.Windows.Forms.TextBox()
        Me.lblSensitivity = New System.Windows.Forms.Label()
        CType(Me.dateLastUpdate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dateLastUpdate.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dateLastUpdate
        '
        Me.dateLastUpdate.EditValue = New Date(2022, 5, 4, 15, 38, 0, 0)
        Me.dateLastUpdate.Enabled = False
        Me.dateLastUpdate.ImeMode = System.Windows.Forms.ImeMode.Off
        Me.dateLastUpdate.Location = New System.Drawing.Point(202, 120)
        Me.dateLastUpdate.Name = "dateLastUpdate"
        Me.dateLastUpdate.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dateLastUpdate.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.dateLastUpdate.Properties.DisplayFormat.FormatString = "dd/MM/yyyy"
        Me.dateLastUpdate.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.dateLastUpdate.Properties.EditFormat.FormatString = "dd/MM/yyyy"
        Me.dateLastUpdate.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.dateLastUpdate.Properties.Mask.EditMask = "dd/MM/yyyy"
        Me.dateLastUpdate.Size = New System.Drawing.Size(223, 20)
        Me.dateLastUpdate.TabIndex = 38
        '
        'lblSeparator
        '
        Me.lblSeparator.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Location = New System.Drawing.Point(119, 158)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(642, 2)
        Me.lblSeparator.TabIndex = 37
        '
        'lblCurrConfig
        '
        Me.lblCurrConfig.AutoSize = True
        Me.lblCurrConfig.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCurrConfig.Location = New System.Drawing.Point(126, 51)
        Me.lblCurrConfig.Name = "lblCurrConfig"
        Me.lblCurrConfig.Size = New System.Drawing.Size(70, 15)
        Me.lblCurrConfig.TabIndex = 36
        Me.lblCurrConfig.Text = "AntennaId:"
        '
        'lblPortal
        '
        Me.lblPortal.AutoSize = True
        Me.lblPortal.Location = New System.Drawing.Point(159, 18)
        Me.lblPortal.Name = "lblPortal"
        Me.lblPortal.Size = New System.Drawing.Size(37, 13)
        Me.lblPortal.TabIndex = 33
        Me.lblPortal.Text = "Portal:"
        '
        'txtPortal
        '
        Me.txtPortal.Location = New System.Drawing.Point(202, 15)
        Me.txtPortal.MaxLength = 20
        Me.txtPortal.Name = "txtPortal"
        Me.txtPortal.Size = New System.Drawing.Size(128, 20)
        Me.txtPortal.TabIndex = 34
        '
        'lblLastUpdated
        '
        Me.lblLastUpdated.AutoSize = True
        Me.lblLastUpdated.Location = New System.Drawing.Point(122, 123)
        Me.lblLastUpdated.Name = "lblLastUpdated"
        Me.lblLastUpdated.Size = New System.Drawing.Size(74, 13)
        Me.lblLastUpdated.TabIndex = 35
        Me.lblLastUpdated.Text = "Last Updated:"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(607, 173)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 31
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(688, 173)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 32
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblStation
        '
        Me.lblStation.AutoSize = True
        Me.lblStation.Location = New System.Drawing.Point(411, 18)
        Me.lblStation.Name = "lblStation"
        Me.lblStation.Size = New System.Drawing.Size(61, 13)
        Me.lblStation.TabIndex = 42
        Me.lblStation.Text = "Station ID:"
        '
        'txtStation
        '
        Me.txtStation.Location = New System.Drawing.Point(478, 15)
        Me.txtStation.MaxLength = 20
        Me.txtStation.Name = "txtStation"
        Me.txtStation.ReadOnly = True
        Me.txtStation.Size = New System.Drawing.Size(131, 20)
        Me.txtStation.TabIndex = 43
        '
        'txtAntennaID
        '
        Me.txtAntennaID.Location = New System.Drawing.Point(202, 50)
        Me.txtAntennaID.MaxLength = 20
        Me.txtAntennaID.Name = "txtAntennaID"
        Me.txtAntennaID.Size = New System.Drawing.Size(128, 20)
        Me.txtAntennaID.TabIndex = 44
        '
        'txtPower
        '
        Me.txtPower.Location = New System.Drawing.Point(202, 85)
        Me.txtPower.MaxLength = 20
        Me.txtPower.Name = "txtPower"
        Me.txtPower.Size = New System.Drawing.Size(128, 20)
        Me.txtPower.TabIndex = 48
        '
        'lblPower
        '
        Me.lblPower.AutoSize = True
        Me.lblPower.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPower.Location = New System.Drawing.Point(135, 86)
        Me.lblPower.Name = "lblPower"
        Me.lblPower.Size = New System.Drawing.Size(61, 15)
        Me.lblPower.TabIndex = 47
        Me.lblPower.Text = "Tx Power:"
        '
        'chbEnabled
        '
        Me.chbEnabled.AutoSize = True
        Me.chbEnabled.Location = New System.Drawing.Point(508, 87)
        Me.chbEnabled.Name = "chbEnabled"
        Me.chbEnabled.Size = New System.Drawing.Size(65, 17)
        Me.chbEnabled.TabIndex = 51
        Me.chbEnabled.Text = "Enabled"
        Me.chbEnabled.UseVisualStyleBackColor = True
        '
        'txtSensitivity
        '
        Me.txtSensitivity.Location = New System.Drawing.Point(478, 50)
        Me.txtSensitivity.MaxLength = 20
        Me.txtSensitivity.Name = "txtSensitivity"
        Me.txtSensitivity.Size = New System.Drawing.Size(131, 20)
        Me.txtSensitivity.TabIndex = 53
        '
        'lblSensitivity
        '
        Me.lblSensitivity.AutoSize = True
        Me.lblSensitivity.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSensitivity.Location = New System.Drawing.Point(391, 51)
        Me.lblSensitivity.Name = "lblSensitivity"
        Me.lblSensitivity.Size = New System.Drawing.Size(81, 15)
        Me.lblSensitivity.TabIndex = 52
        Me.lblSensitivity.Text = "Rx Sensitivity:"
        '
        'FrmEditAntenna
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(785, 211)
        Me.Controls.Add(Me.txtSensitivity)
        Me.Controls.Add(Me.lblSensitivity)
        Me.Controls.Add(Me.chbEnabled)
        Me.Controls.Add(Me.txtPower)
        Me.Controls.Add(Me.lblPower)
        Me.Controls.Add(Me.txtAntennaID)
        Me.Controls.Add(Me.lblStation)
        Me.Controls.Add(Me.txtStation)
        Me.Controls.Add(Me.dateLastUpdate)
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.lblCurrConfig)
        Me.Controls.Add(Me.lblPortal)
        Me.Controls.Add(Me.txtPortal)
        Me.Controls.Add(Me.lblLastUpdated)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmEditAntenna"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add Antenna"
        CType(Me.dateLastUpdate.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dateLastUpdate.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dateLastUpdate As DevExpress.XtraEditors.DateEdit
    Friend WithEvents lblSeparator As Label
    Friend WithEvents lblCurrConfig As Label
    Friend WithEvents lblPortal As Label
    Friend WithEvents txtPortal As TextBox
    Friend WithEvents lblLastUpdated As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents lblStation As Label
    Friend WithEvents txtStation As TextBox
    Friend WithEvents txtAntennaID As TextBox
    Friend WithEvents txtPower As TextBox
    Friend WithEvents lblPower As Label
    Friend WithEvents chbEnabled As Windows.Forms.CheckBox
    Friend WithEvents txtSensitivity As TextBox
    Friend WithEvents lblSensitivity As Label
End Class
