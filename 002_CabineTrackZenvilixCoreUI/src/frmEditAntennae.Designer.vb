<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditAntennae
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
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditAntennae))
    Me.cmiMoveDown = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmiEnabled = New System.Windows.Forms.ToolStripMenuItem()
    Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
    Me.cmiDelete = New System.Windows.Forms.ToolStripMenuItem()
    Me.cmiNew = New System.Windows.Forms.ToolStripMenuItem()
    Me.cmiEdit = New System.Windows.Forms.ToolStripMenuItem()
    Me.btnEdit = New System.Windows.Forms.Button()
    Me.btnNew = New System.Windows.Forms.Button()
    Me.btnDelete = New System.Windows.Forms.Button()
    Me.mnuAntennaGrid = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.cmiMoveUp = New System.Windows.Forms.ToolStripMenuItem()
    Me.btnMoveUp = New System.Windows.Forms.Button()
    Me.colLastUpdate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
    Me.colAntennaID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
    Me.colPortal = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
    Me.btnMoveDown = New System.Windows.Forms.Button()
    Me.lblDBError = New System.Windows.Forms.Label()
    Me.lvwAntennae = New System.Windows.Forms.ListView()
    Me.lblHorizSplit = New System.Windows.Forms.Label()
    Me.btnClose = New System.Windows.Forms.Button()
    Me.lblStationPrompt = New DevExpress.XtraEditors.LabelControl()
    Me.cbStationList = New DevExpress.XtraEditors.ComboBoxEdit()
    Me.colEnabled = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
    Me.mnuAntennaGrid.SuspendLayout()
    CType(Me.cbStationList.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'cmiMoveDown
    '
    Me.cmiMoveDown.Name = "cmiMoveDown"
    Me.cmiMoveDown.Size = New System.Drawing.Size(138, 22)
    Me.cmiMoveDown.Text = "Move Down"
    '
    'ToolStripSeparator2
    '
    Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
    Me.ToolStripSeparator2.Size = New System.Drawing.Size(135, 6)
    '
    'cmiEnabled
    '
    Me.cmiEnabled.Checked = True
    Me.cmiEnabled.CheckState = System.Windows.Forms.CheckState.Checked
    Me.cmiEnabled.Name = "cmiEnabled"
    Me.cmiEnabled.Size = New System.Drawing.Size(138, 22)
    Me.cmiEnabled.Text = "Enabled"
    Me.cmiEnabled.Visible = False
    '
    'ToolStripSeparator1
    '
    Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
    Me.ToolStripSeparator1.Size = New System.Drawing.Size(135, 6)
    Me.ToolStripSeparator1.Visible = False
    '
    'cmiDelete
    '
    Me.cmiDelete.Name = "cmiDelete"
    Me.cmiDelete.Size = New System.Drawing.Size(138, 22)
    Me.cmiDelete.Text = "Delete"
    '
    'cmiNew
    '
    Me.cmiNew.Name = "cmiNew"
    Me.cmiNew.Size = New System.Drawing.Size(138, 22)
    Me.cmiNew.Text = "Insert..."
    '
    'cmiEdit
    '
    Me.cmiEdit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cmiEdit.Name = "cmiEdit"
    Me.cmiEdit.Size = New System.Drawing.Size(138, 22)
    Me.cmiEdit.Text = "Edit..."
    '
    'btnEdit
    '
    Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnEdit.Location = New System.Drawing.Point(437, 84)
    Me.btnEdit.Name = "btnEdit"
    Me.btnEdit.Size = New System.Drawing.Size(75, 23)
    Me.btnEdit.TabIndex = 22
    Me.btnEdit.Text = "Edit..."
    Me.btnEdit.UseVisualStyleBackColor = True
    '
    'btnNew
    '
    Me.btnNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnNew.Location = New System.Drawing.Point(437, 113)
    Me.btnNew.Name = "btnNew"
    Me.btnNew.Size = New System.Drawing.Size(75, 23)
    Me.btnNew.TabIndex = 23
    Me.btnNew.Text = "Insert..."
    Me.btnNew.UseVisualStyleBackColor = True
    '
    'btnDelete
    '
    Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnDelete.Location = New System.Drawing.Point(437, 142)
    Me.btnDelete.Name = "btnDelete"
    Me.btnDelete.Size = New System.Drawing.Size(75, 23)
    Me.btnDelete.TabIndex = 24
    Me.btnDelete.Text = "Delete"
    Me.btnDelete.UseVisualStyleBackColor = True
    '
    'mnuAntennaGrid
    '
    Me.mnuAntennaGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmiEdit, Me.cmiNew, Me.cmiDelete, Me.ToolStripSeparator1, Me.cmiEnabled, Me.ToolStripSeparator2, Me.cmiMoveUp, Me.cmiMoveDown})
    Me.mnuAntennaGrid.Name = "MenuStrip1"
    Me.mnuAntennaGrid.ShowCheckMargin = True
    Me.mnuAntennaGrid.ShowImageMargin = False
    Me.mnuAntennaGrid.Size = New System.Drawing.Size(139, 148)
    '
    'cmiMoveUp
    '
    Me.cmiMoveUp.Name = "cmiMoveUp"
    Me.cmiMoveUp.Size = New System.Drawing.Size(138, 22)
    Me.cmiMoveUp.Text = "Move Up"
    '
    'btnMoveUp
    '
    Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnMoveUp.Location = New System.Drawing.Point(437, 206)
    Me.btnMoveUp.Name = "btnMoveUp"
    Me.btnMoveUp.Size = New System.Drawing.Size(75, 23)
    Me.btnMoveUp.TabIndex = 25
    Me.btnMoveUp.Text = "Move Up"
    Me.btnMoveUp.UseVisualStyleBackColor = True
    '
    'colLastUpdate
    '
    Me.colLastUpdate.Text = "Last Update"
    Me.colLastUpdate.Width = 175
    '
    'colAntennaID
    '
    Me.colAntennaID.Text = "Antenna ID"
    Me.colAntennaID.Width = 75
    '
    'colPortal
    '
    Me.colPortal.Text = "Portal"
    Me.colPortal.Width = 100
    '
    'btnMoveDown
    '
    Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnMoveDown.Location = New System.Drawing.Point(437, 235)
    Me.btnMoveDown.Name = "btnMoveDown"
    Me.btnMoveDown.Size = New System.Drawing.Size(75, 23)
    Me.btnMoveDown.TabIndex = 26
    Me.btnMoveDown.Text = "Move Down"
    Me.btnMoveDown.UseVisualStyleBackColor = True
    '
    'lblDBError
    '
    Me.lblDBError.BackColor = System.Drawing.Color.Red
    Me.lblDBError.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.lblDBError.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblDBError.ForeColor = System.Drawing.Color.White
    Me.lblDBError.Location = New System.Drawing.Point(39, 143)
    Me.lblDBError.Name = "lblDBError"
    Me.lblDBError.Size = New System.Drawing.Size(358, 52)
    Me.lblDBError.TabIndex = 21
    Me.lblDBError.Text = "Database Error"
    Me.lblDBError.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.lblDBError.Visible = False
    '
    'lvwAntennae
    '
    Me.lvwAntennae.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lvwAntennae.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colPortal, Me.colAntennaID, Me.colEnabled, Me.colLastUpdate})
    Me.lvwAntennae.ContextMenuStrip = Me.mnuAntennaGrid
    Me.lvwAntennae.FullRowSelect = True
    Me.lvwAntennae.GridLines = True
    Me.lvwAntennae.HideSelection = False
    Me.lvwAntennae.Location = New System.Drawing.Point(12, 60)
    Me.lvwAntennae.MultiSelect = False
    Me.lvwAntennae.Name = "lvwAntennae"
    Me.lvwAntennae.ShowItemToolTips = True
    Me.lvwAntennae.Size = New System.Drawing.Size(411, 198)
    Me.lvwAntennae.TabIndex = 20
    Me.lvwAntennae.UseCompatibleStateImageBehavior = False
    Me.lvwAntennae.View = System.Windows.Forms.View.Details
    '
    'lblHorizSplit
    '
    Me.lblHorizSplit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.lblHorizSplit.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.lblHorizSplit.Location = New System.Drawing.Point(12, 275)
    Me.lblHorizSplit.Name = "lblHorizSplit"
    Me.lblHorizSplit.Size = New System.Drawing.Size(500, 2)
    Me.lblHorizSplit.TabIndex = 19
    '
    'btnClose
    '
    Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.btnClose.Location = New System.Drawing.Point(437, 291)
    Me.btnClose.Name = "btnClose"
    Me.btnClose.Size = New System.Drawing.Size(75, 23)
    Me.btnClose.TabIndex = 18
    Me.btnClose.Text = "Close"
    Me.btnClose.UseVisualStyleBackColor = True
    '
    'lblStationPrompt
    '
    Me.lblStationPrompt.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblStationPrompt.Appearance.Options.UseFont = True
    Me.lblStationPrompt.Location = New System.Drawing.Point(12, 12)
    Me.lblStationPrompt.Name = "lblStationPrompt"
    Me.lblStationPrompt.Size = New System.Drawing.Size(200, 33)
    Me.lblStationPrompt.TabIndex = 27
    Me.lblStationPrompt.Text = "Select Station"
    '
    'cbStationList
    '
    Me.cbStationList.Location = New System.Drawing.Point(218, 9)
    Me.cbStationList.Name = "cbStationList"
    Me.cbStationList.Properties.Appearance.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbStationList.Properties.Appearance.Options.UseFont = True
    Me.cbStationList.Properties.AppearanceDropDown.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.cbStationList.Properties.AppearanceDropDown.Options.UseFont = True
    Me.cbStationList.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
    Me.cbStationList.Size = New System.Drawing.Size(294, 40)
    Me.cbStationList.TabIndex = 28
    '
    'colEnabled
    '
    Me.colEnabled.Text = "Enabled"
    '
    'frmEditAntennae
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(524, 345)
    Me.ControlBox = False
    Me.Controls.Add(Me.cbStationList)
    Me.Controls.Add(Me.lblStationPrompt)
    Me.Controls.Add(Me.btnEdit)
    Me.Controls.Add(Me.btnNew)
    Me.Controls.Add(Me.btnDelete)
    Me.Controls.Add(Me.btnMoveUp)
    Me.Controls.Add(Me.btnMoveDown)
    Me.Controls.Add(Me.lblDBError)
    Me.Controls.Add(Me.lvwAntennae)
    Me.Controls.Add(Me.lblHorizSplit)
    Me.Controls.Add(Me.btnClose)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.MaximumSize = New System.Drawing.Size(540, 99999)
    Me.MinimumSize = New System.Drawing.Size(540, 361)
    Me.Name = "frmEditAntennae"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.Text = "Antenna Locations"
    Me.mnuAntennaGrid.ResumeLayout(False)
    CType(Me.cbStationList.Properties, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents cmiMoveDown As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents cmiEnabled As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
  Friend WithEvents cmiDelete As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents cmiNew As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents cmiEdit As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents btnEdit As System.Windows.Forms.Button
  Friend WithEvents btnNew As System.Windows.Forms.Button
  Friend WithEvents btnDelete As System.Windows.Forms.Button
  Friend WithEvents mnuAntennaGrid As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents cmiMoveUp As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents btnMoveUp As System.Windows.Forms.Button
  Friend WithEvents colLastUpdate As System.Windows.Forms.ColumnHeader
  Friend WithEvents colAntennaID As System.Windows.Forms.ColumnHeader
  Friend WithEvents colPortal As System.Windows.Forms.ColumnHeader
  Friend WithEvents btnMoveDown As System.Windows.Forms.Button
  Friend WithEvents lblDBError As System.Windows.Forms.Label
  Friend WithEvents lvwAntennae As System.Windows.Forms.ListView
  Friend WithEvents lblHorizSplit As System.Windows.Forms.Label
  Friend WithEvents btnClose As System.Windows.Forms.Button
  Friend WithEvents lblStationPrompt As DevExpress.XtraEditors.LabelControl
  Friend WithEvents cbStationList As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents colEnabled As System.Windows.Forms.ColumnHeader

End Class
