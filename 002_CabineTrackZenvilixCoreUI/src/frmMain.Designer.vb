<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tsslCustomerDBStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslGalaxyTrackDBStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.tsslCoreServiceStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MenuBar = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTools = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsEditStations = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsEditAntennae = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuToolsOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuHelpSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusBar = New System.Windows.Forms.StatusStrip()
        Me.tmrStnStatRefsh = New System.Windows.Forms.Timer(Me.components)
        Me.chkKeepWindowOnTop = New System.Windows.Forms.CheckBox()
        Me.chkMinimizeToSysTray = New System.Windows.Forms.CheckBox()
        Me.pnlStationStatus = New System.Windows.Forms.Panel()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colEnabled = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colIPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDescription = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.dgvStationStatus = New System.Windows.Forms.DataGridView()
        Me.MenuBar.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.pnlStationStatus.SuspendLayout()
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tsslCustomerDBStatus
        '
        Me.tsslCustomerDBStatus.AutoSize = False
        Me.tsslCustomerDBStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslCustomerDBStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslCustomerDBStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslCustomerDBStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsslCustomerDBStatus.Margin = New System.Windows.Forms.Padding(0, 6, 0, 2)
        Me.tsslCustomerDBStatus.Name = "tsslCustomerDBStatus"
        Me.tsslCustomerDBStatus.Size = New System.Drawing.Size(325, 23)
        '
        'tsslGalaxyTrackDBStatus
        '
        Me.tsslGalaxyTrackDBStatus.AutoSize = False
        Me.tsslGalaxyTrackDBStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslGalaxyTrackDBStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslGalaxyTrackDBStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslGalaxyTrackDBStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tsslGalaxyTrackDBStatus.Margin = New System.Windows.Forms.Padding(0, 6, 0, 2)
        Me.tsslGalaxyTrackDBStatus.Name = "tsslGalaxyTrackDBStatus"
        Me.tsslGalaxyTrackDBStatus.Size = New System.Drawing.Size(270, 23)
        '
        'tsslCoreServiceStatus
        '
        Me.tsslCoreServiceStatus.AutoSize = False
        Me.tsslCoreServiceStatus.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.tsslCoreServiceStatus.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslCoreServiceStatus.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslCoreServiceStatus.Margin = New System.Windows.Forms.Padding(0, 6, 0, 2)
        Me.tsslCoreServiceStatus.Name = "tsslCoreServiceStatus"
        Me.tsslCoreServiceStatus.Size = New System.Drawing.Size(170, 23)
        '
        'MenuBar
        '
        Me.MenuBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuTools, Me.mnuHelp})
        Me.MenuBar.Location = New System.Drawing.Point(0, 0)
        Me.MenuBar.Name = "MenuBar"
        Me.MenuBar.Size = New System.Drawing.Size(778, 24)
        Me.MenuBar.TabIndex = 6
        Me.MenuBar.Text = "MenuBar"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(37, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(93, 22)
        Me.mnuFileExit.Text = "E&xit"
        '
        'mnuTools
        '
        Me.mnuTools.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuToolsEditStations, Me.mnuToolsEditAntennae, Me.mnuToolsOptions})
        Me.mnuTools.Name = "mnuTools"
        Me.mnuTools.Size = New System.Drawing.Size(46, 20)
        Me.mnuTools.Text = "&Tools"
        '
        'mnuToolsEditStations
        '
        Me.mnuToolsEditStations.Name = "mnuToolsEditStations"
        Me.mnuToolsEditStations.Size = New System.Drawing.Size(180, 22)
        Me.mnuToolsEditStations.Text = "Edit Sta&tions..."
        '
        'mnuToolsEditAntennae
        '
        Me.mnuToolsEditAntennae.Name = "mnuToolsEditAntennae"
        Me.mnuToolsEditAntennae.Size = New System.Drawing.Size(180, 22)
        Me.mnuToolsEditAntennae.Text = "Edit Antennae..."
        '
        'mnuToolsOptions
        '
        Me.mnuToolsOptions.Name = "mnuToolsOptions"
        Me.mnuToolsOptions.Size = New System.Drawing.Size(180, 22)
        Me.mnuToolsOptions.Text = "Opti&ons..."
        Me.mnuToolsOptions.Visible = False
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpSeparator1, Me.mnuHelpAbout})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(44, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpSeparator1
        '
        Me.mnuHelpSeparator1.Name = "mnuHelpSeparator1"
        Me.mnuHelpSeparator1.Size = New System.Drawing.Size(177, 6)
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(180, 22)
        Me.mnuHelpAbout.Text = "&About..."
        '
        'StatusBar
        '
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsslCoreServiceStatus, Me.tsslGalaxyTrackDBStatus, Me.tsslCustomerDBStatus})
        Me.StatusBar.Location = New System.Drawing.Point(0, 251)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.ShowItemToolTips = True
        Me.StatusBar.Size = New System.Drawing.Size(778, 31)
        Me.StatusBar.TabIndex = 7
        Me.StatusBar.Text = "StatusStrip1"
        '
        'tmrStnStatRefsh
        '
        Me.tmrStnStatRefsh.Enabled = True
        Me.tmrStnStatRefsh.Interval = 600000
        '
        'chkKeepWindowOnTop
        '
        Me.chkKeepWindowOnTop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkKeepWindowOnTop.AutoSize = True
        Me.chkKeepWindowOnTop.Location = New System.Drawing.Point(17, 194)
        Me.chkKeepWindowOnTop.Name = "chkKeepWindowOnTop"
        Me.chkKeepWindowOnTop.Size = New System.Drawing.Size(130, 17)
        Me.chkKeepWindowOnTop.TabIndex = 1
        Me.chkKeepWindowOnTop.Text = "Keep Window On Top"
        Me.chkKeepWindowOnTop.UseVisualStyleBackColor = True
        '
        'chkMinimizeToSysTray
        '
        Me.chkMinimizeToSysTray.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkMinimizeToSysTray.AutoSize = True
        Me.chkMinimizeToSysTray.Location = New System.Drawing.Point(170, 194)
        Me.chkMinimizeToSysTray.Name = "chkMinimizeToSysTray"
        Me.chkMinimizeToSysTray.Size = New System.Drawing.Size(139, 17)
        Me.chkMinimizeToSysTray.TabIndex = 2
        Me.chkMinimizeToSysTray.Text = "Minimize To System Tray"
        Me.chkMinimizeToSysTray.UseVisualStyleBackColor = True
        '
        'pnlStationStatus
        '
        Me.pnlStationStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStationStatus.Controls.Add(Me.dgvStationStatus)
        Me.pnlStationStatus.Controls.Add(Me.chkMinimizeToSysTray)
        Me.pnlStationStatus.Controls.Add(Me.chkKeepWindowOnTop)
        Me.pnlStationStatus.Location = New System.Drawing.Point(0, 30)
        Me.pnlStationStatus.Name = "pnlStationStatus"
        Me.pnlStationStatus.Size = New System.Drawing.Size(778, 221)
        Me.pnlStationStatus.TabIndex = 8
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Status"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        Me.colStatus.Visible = False
        '
        'colEnabled
        '
        Me.colEnabled.HeaderText = "Enabled"
        Me.colEnabled.Name = "colEnabled"
        Me.colEnabled.ReadOnly = True
        Me.colEnabled.Visible = False
        '
        'colIPStatus
        '
        Me.colIPStatus.HeaderText = "IP Status"
        Me.colIPStatus.Name = "colIPStatus"
        Me.colIPStatus.ReadOnly = True
        '
        'colIPAddress
        '
        Me.colIPAddress.HeaderText = "IP Address"
        Me.colIPAddress.Name = "colIPAddress"
        Me.colIPAddress.ReadOnly = True
        '
        'colDescription
        '
        Me.colDescription.HeaderText = "Description"
        Me.colDescription.Name = "colDescription"
        Me.colDescription.ReadOnly = True
        '
        'colName
        '
        Me.colName.HeaderText = "Name"
        Me.colName.Name = "colName"
        Me.colName.ReadOnly = True
        '
        'dgvStationStatus
        '
        Me.dgvStationStatus.AllowUserToAddRows = False
        Me.dgvStationStatus.AllowUserToDeleteRows = False
        Me.dgvStationStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvStationStatus.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
        Me.dgvStationStatus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvStationStatus.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colDescription, Me.colIPAddress, Me.colIPStatus, Me.colEnabled, Me.colStatus})
        Me.dgvStationStatus.Location = New System.Drawing.Point(12, 12)
        Me.dgvStationStatus.MultiSelect = False
        Me.dgvStationStatus.Name = "dgvStationStatus"
        Me.dgvStationStatus.ReadOnly = True
        Me.dgvStationStatus.RowHeadersVisible = False
        Me.dgvStationStatus.Size = New System.Drawing.Size(754, 167)
        Me.dgvStationStatus.TabIndex = 3
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 282)
        Me.Controls.Add(Me.pnlStationStatus)
        Me.Controls.Add(Me.MenuBar)
        Me.Controls.Add(Me.StatusBar)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(746, 320)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CtrlPnlUI"
        Me.MenuBar.ResumeLayout(False)
        Me.MenuBar.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.pnlStationStatus.ResumeLayout(False)
        Me.pnlStationStatus.PerformLayout()
        CType(Me.dgvStationStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents tsslCustomerDBStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslGalaxyTrackDBStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslCoreServiceStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MenuBar As System.Windows.Forms.MenuStrip
    Friend WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuFileExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuTools As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsEditStations As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuToolsEditAntennae As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuHelpSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusBar As System.Windows.Forms.StatusStrip
    Friend WithEvents tmrStnStatRefsh As System.Windows.Forms.Timer
    Friend WithEvents chkKeepWindowOnTop As System.Windows.Forms.CheckBox
    Friend WithEvents chkMinimizeToSysTray As System.Windows.Forms.CheckBox
    Friend WithEvents pnlStationStatus As System.Windows.Forms.Panel
    Friend WithEvents dgvStationStatus As System.Windows.Forms.DataGridView
    Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDescription As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colIPStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colEnabled As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
