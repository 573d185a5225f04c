' Main window that watches a Windows service and, while it runs, shows live station and database
' status from it. StartUp sets up logging and starts a ServiceMonitor. When that monitor reports
' the core service as Running, a CoreUIClientControl is created. Its connection event seeds the
' status bar and the station grid. After that, station events, service-state callbacks and a
' refresh timer keep the grid current through an upsert keyed on the Name cell. Callbacks that may
' arrive off the UI thread re-post themselves with BeginInvoke before they touch any control.
' Closing the form unhooks handlers, stops the worker objects, and then saves the window state to
' App.Configuration.
#Region "Imports Statements"

Imports RenleTro.Windows.Forms
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports System.ServiceProcess
Imports System.Threading
Imports RenleTro.Windows.Forms.Ex
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility

#End Region

''' <summary>
''' mCoreUIClientControl stays Nothing until the monitored service reports Running, and it is set
''' back to Nothing only in ShutDown. Code that reaches it must either check for Nothing or run only
''' after a connection exists.
''' </summary>
Public Class frmMain

#Region "Constant Field Declarations"

    'LIVE
    Private Const ServiceNameMonitored As String = "CabineTrack_Zenvilix"
    Private Const CoreUISectionName As String = "Customer_Zenvilix"
    Private Const mSystemTrayName As String = "CabineTrack-Zenvilix"

    'Column index used by the Station Status grid.
    Private Const NameCol As Integer = 0
    Private Const DescCol As Integer = 1
    Private Const IPAddressCol As Integer = 2
    Private Const IPStatusCol As Integer = 3
    ''' <summary>
    ''' EnabledCol and StatusCol are the two detail columns. SetStnDetailInGrdView fills them, and
    ''' ClearStnDetailInGrdView greys them out when a station is offline.
    ''' </summary>
    Private Const EnabledCol As Integer = 4
    Private Const StatusCol As Integer = 5

#End Region

#Region "Field Declarations"

    ''' <summary>
    ''' Created once in StartUp. Its StatusChanged event is the only place that creates or tears
    ''' down mCoreUIClientControl.
    ''' </summary>
    Private mSvcMonitor As ServiceMonitor       'Monitors the status of service being monitored.
    Private mEDSCustDBSvcMonitor As ServiceMonitor         'Monitors the status of EDSCustDBSvc service.

    ''' <summary>
    ''' Built in OnLoad from the backing field while that field still holds its default False. The
    ''' saved setting reaches the manager only afterwards, through the MinimizeToSysTray setter
    ''' called from RestoreWindowState.
    ''' </summary>
    Private mMinToSysTrayMgr As MinToSysTrayMgr


    ''' <summary>
    ''' Replaced with the latest GetAllStations result on connect, after a station edit, and on each
    ''' timer tick.
    ''' </summary>
    Public mStationList As List(Of StationInfo)

    ''' <summary>
    ''' CoreUIClientControl client control.
    ''' </summary>
    Private mCoreUIClientControl As CoreUIClientControl

#End Region

#Region "Application Constructor Method"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

#Region "Application Form/Dialog Event Method(s)"
    ''' <summary>
    ''' The order matters here. The tray manager must exist before RestoreWindowState so the
    ''' restored setting can reach it. StartUp runs before the refresh timer is enabled.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Clear the in-designer items from the station grid.
        Me.dgvStationStatus.Rows.Clear()
        'Windows service monitoring facility -- minimize to sys tray mgr.
        mMinToSysTrayMgr = New MinToSysTrayMgr(Me, m_MinimizeToSysTray)


        ' If this ran before mMinToSysTrayMgr was assigned, the MinimizeToSysTray setter would
        ' skip the manager and the restored setting would never take effect.
        RestoreWindowState()

        ' Refersh state of menu items after reading from config.
        chkKeepWindowOnTop.Checked = Me.TopMost
        ' Setting Checked raises the CheckedChanged handlers, which write the same value back into
        ' the properties. Their value-changed guards turn that write into a no-op, so no loop
        ' occurs.
        chkMinimizeToSysTray.Checked = If(mMinToSysTrayMgr Is Nothing, False, mMinToSysTrayMgr.Enabled)


        'Call Refresh mainly to show station status grid scrollbar.
        Refresh()

        StartUp()

        'Enable Refresh Timer
        tmrStnStatRefsh.Enabled = True
    End Sub

    ''' <summary>
    ''' ShutDown blocks the UI thread. Its fixed sleeps alone add 2.4 seconds, and 4.4 seconds if
    ''' both worker objects must be stopped forcefully.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        ShutDown()

    End Sub

    ''' <summary>
    ''' Runs after ShutDown, so the configuration write is the last step of closing.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        Call SaveWindowState()

    End Sub

#End Region

#Region "Application Startup\Shutdown Method(s)"

    ''' <summary>
    ''' Normal application startup routine.
    ''' </summary>
    Private Sub StartUp()

        ' Any failure here is only logged. If it happens before mSvcMonitor is assigned, no
        ' service events arrive, so no client is ever created and the grid stays empty.
        Try

            AppLogger.Clear()
            ' Add the logging provider.
            If App.Configuration.VerboseLoggingEnabled Then
                ' VerboseLoggingEnabled picks the file logger level: Debug when true, Info
                ' otherwise.
                AppLogger.Add(New FileLogger(LogLevel.Debug))  ' Debug logging level.
            Else
                AppLogger.Add(New FileLogger(LogLevel.Info))    'Info logging level.
            End If

            ' IIf picks the client-session or local-session text from ControlApp.IsRemoteSession.
            ' Both arguments are constants, so evaluating both branches costs nothing.
            AppLogger.LogMsgUncond(LogLevel.Debug, CoreUIMsgs.CoreUI_001_AppHasStarted, My.Application.Info.Title,
                                   My.Application.Info.Version, IIf(ControlApp.IsRemoteSession(), CoreUIMsgs.CoreUI_002_ClientSess, CoreUIMsgs.CoreUI_003_LocalSess))

            ' Initialize status bar
            SetServiceStatus(Me.tsslCoreServiceStatus, CoreUIMsgs.CoreUI_004_CoreUI, False)
            ' Unknown is passed on purpose. SetDBStatus shows Online only for Ok, so the label
            ' starts red as Offline.
            SetDBStatus(Me.tsslGalaxyTrackDBStatus, CoreUIMsgs.CoreUI_005_CabineTrack_Zenvilix_DB, ServiceStatus.ServiceState.Unknown)

            AppLogger.LogMsg(LogLevel.Debug, CoreUIMsgs.CoreUI_006_InitializingSrvcMontr, Me.Text, App.Configuration.ServiceNameHost)

            ' Initialize service monitors.
            mSvcMonitor = New ServiceMonitor(App.Configuration.ServiceNameHost)
            ' The handler is attached before Start so that a status change reported right after
            ' starting reaches the form.
            AddHandler mSvcMonitor.StatusChanged, AddressOf lcCslHostSvcMonitor_StatusChanged
            mSvcMonitor.Start()

        Catch ex As Exception
            ' The log gets the short message, a CR/LF, and then the full exception text including
            ' the stack.
            AppLogger.LogMsg(LogLevel.Err, CoreUIMsgs.CoreUI_007_ErrorInitialzng, Me.Text, ex.Message & vbCr & vbLf & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Normal application shutdown routine.
    ''' </summary>
    Private Sub ShutDown()

        ' The client is stopped before the service monitor. Each one's handlers are removed first,
        ' so no late callback tries to post work to a form that is closing.
        If mCoreUIClientControl IsNot Nothing Then
            'Disconnect event handlers
            RemoveHandler mCoreUIClientControl.ConnectionStatusChanged, AddressOf mCoreUICC_ConnectionStatusChanged
            RemoveHandler CoreUICallbackHandler.StationEvent, AddressOf lcStationEvent
            RemoveHandler CoreUICallbackHandler.ServiceStateChangedEvent, AddressOf lcServiceStateChanged

            mCoreUIClientControl.ShutdownWithWait(1000)               ' Request shutdown and wait up to 1 second for termination.
            Thread.Sleep(1200)                                        ' Wait a little longer for socket close.

            ' If needed, shutdown the thread forcefully.
            If mCoreUIClientControl.IsRunning Then
                mCoreUIClientControl.Shutdown()                       ' Forcefully terminates the thread.
                Thread.Sleep(1000)                                    ' Wait for forceful termination.
            End If
            ' Clearing the field makes the refresh timer's tick exit early from now on.
            mCoreUIClientControl = Nothing
        End If

        If mSvcMonitor IsNot Nothing Then
            'Disconnect event handler
            RemoveHandler mSvcMonitor.StatusChanged, AddressOf lcCslHostSvcMonitor_StatusChanged

            mSvcMonitor.ShutdownWithWait(1000)               ' Request shutdown and wait up to 1 second for termination.
            Thread.Sleep(1200)                               ' Wait a little longer for socket close.

            ' If needed, shutdown the thread forcefully.
            If mSvcMonitor.IsRunning Then
                mSvcMonitor.Shutdown()                       ' Forcefully terminates the thread.
                Thread.Sleep(1000)                           ' Wait for forceful termination.
            End If
            ' Cleared so no later call reaches a monitor that has stopped.
            mSvcMonitor = Nothing
        End If

        ThreadManager.ShutdownThreads(3000, mCoreUIClientControl)

        AppLogger.LogMsgUncond(LogLevel.Debug, CoreUIMsgs.CoreUI_009_AppHasTerminated, My.Application.Info.Title)

    End Sub

#End Region

#Region "Application Properties\Methods "

    ''' <summary>
    ''' Backed directly by the form's TopMost. The setter acts only on a real change and then syncs
    ''' the menu checkbox. Because that checkbox's handler writes back the same value, the guard
    ''' ends the round trip.
    ''' </summary>
    Protected Property KeepWindowOnTop As Boolean
        Get
            Return MyBase.TopMost
        End Get

        Set(value As Boolean)
            If value <> Me.TopMost Then
                Me.TopMost = value
                ' Update the check status of this menu item.
                chkKeepWindowOnTop.Checked = Me.TopMost
            End If
        End Set
    End Property

    ''' <summary>
    ''' Kept in m_MinimizeToSysTray and pushed into the tray manager when one exists. Before OnLoad
    ''' creates the manager, only the field and the checkbox change.
    ''' </summary>
    Protected Property MinimizeToSysTray As Boolean
        Get
            Return m_MinimizeToSysTray
        End Get

        Set(value As Boolean)
            If value <> m_MinimizeToSysTray Then

                m_MinimizeToSysTray = value

                If mMinToSysTrayMgr IsNot Nothing Then
                    mMinToSysTrayMgr.Enabled = m_MinimizeToSysTray
                End If

                ' Update the check status of this menu item.
                chkMinimizeToSysTray.Checked = Me.MinimizeToSysTray

            End If
        End Set
    End Property
    Private m_MinimizeToSysTray As Boolean = False

#End Region

#Region "Application Menu Item Click Handler Method(s)"

    ''' <summary>
    ''' Menu check state and property feed each other. The property setters stop the echo.
    ''' </summary>
    Private Sub chkKeepWindowOnTop_CheckedChanged(sender As Object, e As EventArgs) Handles chkKeepWindowOnTop.CheckedChanged
        KeepWindowOnTop = chkKeepWindowOnTop.Checked
    End Sub

    Private Sub chkMinimizeToSysTray_CheckedChanged(sender As Object, e As EventArgs) Handles chkMinimizeToSysTray.CheckedChanged
        MinimizeToSysTray = chkMinimizeToSysTray.Checked
    End Sub

    ''' <summary>
    ''' Close runs OnFormClosing and OnFormClosed, which shut the workers down and save the window
    ''' state.
    ''' </summary>
    Private Sub mnuFileExit_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The dialog is modal, so both flags are read after the user has finished. This menu item is
    ''' enabled only in code paths that have already created mCoreUIClientControl.
    ''' </summary>
    Private Sub mnuToolsEditStations_Click(sender As Object, e As EventArgs) Handles mnuToolsEditStations.Click

        Using dlgEditStations As New frmEditStations
            dlgEditStations.ShowDialog()


            ' A view-order change only reorders the existing rows by
            ' App.Configuration.StationViewOrder. It fetches nothing.
            If dlgEditStations.StnViewOrderChanged Then
                ' Update the station grid view.
                UpdateStnGrdView()
            End If

            ' After a config change the service is asked to reload its stations, and the full list
            ' is pulled again to upsert every row.
            If dlgEditStations.StnConfigChanged Then

                ' Tell service to update their list of stations.
                mCoreUIClientControl.UpdateStationList()

                Dim StationList As List(Of StationInfo)

                StationList = mCoreUIClientControl.GetAllStations
                mStationList = StationList

                ' Each station is upserted. A station with no matching row is added and then
                ' placed by the view order.
                For Each Station As StationInfo In StationList
                    UpdateStnInGrdView(Station)
                Next

            End If
        End Using

    End Sub

    ''' <summary>
    ''' Nothing in the grid is refreshed after the antenna dialog closes.
    ''' </summary>
    Private Sub mnuToolsEditAntennae_Click(sender As Object, e As EventArgs) Handles mnuToolsEditAntennae.Click

        Using dlgEditAntennae As New frmEditAntennae
            dlgEditAntennae.ShowDialog()

        End Using

    End Sub

    Private Sub mnuHelpAbout_Click(sender As Object, e As EventArgs) Handles mnuHelpAbout.Click
        AboutBox.Show()
    End Sub

#End Region

#Region "Station Event Method(s)"

    ''' <summary>
    ''' Handles the CoreUICallbackHandler station event. Off the UI thread it re-posts itself with
    ''' BeginInvoke, and the posted call runs the Select on the UI thread. Exceptions in either pass
    ''' are logged together with the event type.
    ''' </summary>
    Private Sub lcStationEvent(ByVal EventType As StationEventType, ByVal Station As StationInfo)
        Try

            ' Decide to what form thread we should marshall the event.  
            ' Always do a BeginInvoke to avoid the possibility of a deadlock.

            If Me.InvokeRequired Then
                Me.BeginInvoke(New StationChangedDelegate(AddressOf lcStationEvent), EventType, Station)
            Else
                Select Case EventType
                    ' Added events are ignored. Visual Basic cases do not fall through, so they
                    ' never reach the ConnectionStatusChanged branch. New rows come only from the upsert in
                    ' UpdateStnInGrdView.
                    Case StationEventType.Added
                    ' ConnectionStatusChanged refreshes the IP and online cells and then fills or
                    ' greys the details. Modified is a full upsert. Removed deletes the row if one
                    ' is found. StatusChanged rewrites the name and details but leaves the online
                    ' cell alone.
                    Case StationEventType.ConnectionStatusChanged
                        UpdateStnConnStatusInGrdView(Station)
                    Case StationEventType.Modified
                        UpdateStnInGrdView(Station)
                    Case StationEventType.Removed
                        RemoveStnFrmGrdView(Station)
                    Case StationEventType.StatusChanged
                        UpdateStnStatusInGrdView(Station)

                End Select
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Err, "lcStationEvent {0}: {1}", EventType, ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Status argument is used only to re-post the call. The body fetches the full status list
    ''' from the client and updates every label whose ServiceName matches a known constant.
    ''' </summary>
    Private Sub lcServiceStateChanged(ByVal Status As ServiceStatus)

        Try


            If Me.InvokeRequired Then
                Me.BeginInvoke(New ServiceStateChangedDelegate(AddressOf lcServiceStateChanged), Status)
            Else
                Dim Statuses As List(Of ServiceStatus) = mCoreUIClientControl.GetServiceStatuses


                For Each ServcStatus As ServiceStatus In Statuses
                    Select Case ServcStatus.ServiceName

                        Case CoreUIMsgs.CoreUI_005_CabineTrack_Zenvilix_DB
                            ' Only an Ok state turns the label green. Any other state shows it as
                            ' Offline.
                            SetDBStatus(Me.tsslGalaxyTrackDBStatus, CoreUIMsgs.CoreUI_005_CabineTrack_Zenvilix_DB, ServcStatus.state)

                        Case CoreUIMsgs.CoreUI_008_CustomerDB
                            SetDBStatus(Me.tsslCustomerDBStatus, CoreUIMsgs.CoreUI_008_CustomerDB, ServcStatus.state)

                        Case App.Configuration.SQLCustomerInitialCatalog

                    End Select
                Next

            End If
        Catch
            'Rarely an error occurs here, do not care about error.
        End Try

    End Sub

    ''' <summary>
    ''' CreateCells gives the new row one cell per grid column, so the column indexes are valid
    ''' before values are written. The row is appended and then moved by UpdateStnGrdView, so every
    ''' add reorders the whole grid.
    ''' </summary>
    Private Sub AddStnInGrdView(ByVal Station As StationInfo)
        ' Create a new datagrid row
        Dim GridRow As New DataGridViewRow()

        GridRow.CreateCells(dgvStationStatus)

        Me.SuspendLayout()

        SetGridRowValues(GridRow, Station)
        ' Add new row 
        dgvStationStatus.Rows.Add(GridRow)

        'Update Station Grid Rendering Order
        UpdateStnGrdView()
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Upsert keyed on UniqueID. It depends on GetGrdRowForStn finding the row through the Name
    ''' cell. When no row is found, a new row is appended.
    ''' </summary>
    Private Sub UpdateStnInGrdView(ByVal Station As StationInfo)
        Dim GridRow As DataGridViewRow = GetGrdRowForStn(Station.UniqueID)
        If GridRow Is Nothing Then
            AddStnInGrdView(Station)
        Else
            SetGridRowValues(GridRow, Station)
        End If
    End Sub

    ''' <summary>
    ''' A station without a row is ignored, so a late or repeated Removed event does no harm.
    ''' </summary>
    Private Sub RemoveStnFrmGrdView(ByVal Station As StationInfo)
        Dim GridRow As DataGridViewRow = GetGrdRowForStn(Station.UniqueID)

        If GridRow IsNot Nothing Then

            dgvStationStatus.Rows.Remove(GridRow)

        End If
    End Sub

    ''' <summary>
    ''' The online/offline cell is always rewritten. Detail cells are filled only while the station
    ''' is online and are greyed otherwise.
    ''' </summary>
    Private Sub UpdateStnConnStatusInGrdView(ByVal Station As StationInfo)
        Dim GridRow As DataGridViewRow = GetGrdRowForStn(Station.UniqueID)

        If GridRow IsNot Nothing Then
            SetStnStatusInGrdView(GridRow, Station)
            If Station.IsOnLine Then
                SetStnDetailInGrdView(GridRow, Station.StnStatus)
            Else
                ClearStnDetailInGrdView(GridRow)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other update paths, this one does not check IsOnLine, so detail cells are filled
    ''' even for an offline station.
    ''' </summary>
    Private Sub UpdateStnStatusInGrdView(ByVal Station As StationInfo)
        Dim GridRow As DataGridViewRow = GetGrdRowForStn(Station.UniqueID)

        If GridRow IsNot Nothing Then
            SetStnMasterInfo(GridRow, Station.StnMaster)
            SetStnDetailInGrdView(GridRow, Station.StnStatus)
        End If
    End Sub

    ''' <summary>
    ''' A full row refresh. It runs the same steps as a connection update, plus the master info
    ''' first.
    ''' </summary>
    Private Sub SetGridRowValues(ByVal GridRow As DataGridViewRow, ByVal Station As StationInfo)


        SetStnMasterInfo(GridRow, Station.StnMaster)

        'Set status row values  
        SetStnStatusInGrdView(GridRow, Station)
        If Station.IsOnLine Then
            SetStnDetailInGrdView(GridRow, Station.StnStatus)
        Else
            ClearStnDetailInGrdView(GridRow)
        End If


    End Sub

    ''' <summary>
    ''' Set station config data in GridRow
    ''' </summary>
    Private Sub SetStnMasterInfo(ByVal GridRow As DataGridViewRow, ByVal StnMaster As StationMaster)
        ' A Nothing master leaves the name, description and IP cells as they were. For a new row
        ' those cells stay empty.
        If StnMaster IsNot Nothing Then
            Dim RowCells As DataGridViewCellCollection
            Me.SuspendLayout()


            'Set config row values  
            RowCells = GridRow.Cells

            GridRow.Tag = StnMaster.Name
            RowCells(NameCol).Value = StnMaster.Name
            RowCells(DescCol).Value = StnMaster.Description
            ' In SetGridRowValues this value is overwritten straight away by Station.IPAddress in
            ' SetStnStatusInGrdView, so the station's own address is what stays shown.
            RowCells(IPAddressCol).Value = StnMaster.IPAddress

            Me.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Set connectivity status info in GridRow
    ''' </summary>
    Private Sub SetStnStatusInGrdView(ByVal GridRow As DataGridViewRow, ByVal Station As StationInfo)
        Dim RowCells As DataGridViewCellCollection
        'Set status row values  
        RowCells = GridRow.Cells

        Me.SuspendLayout()

        RowCells(IPAddressCol).Value = Station.IPAddress

        If Station.IsOnLine Then
            ' Online is shown black on lime green and offline white on red, the same colours the
            ' status bar uses.
            SetCellValueAndStyle(RowCells.Item(IPStatusCol), CoreUIMsgs.CoreUI_010_Online, Color.Black, Color.LimeGreen)
        Else
            SetCellValueAndStyle(RowCells.Item(IPStatusCol), CoreUIMsgs.CoreUI_011_Offline, Color.White, Color.Red)
        End If

        Me.ResumeLayout()
    End Sub

    Private Sub SetStnDetailInGrdView(ByVal GridRow As DataGridViewRow, ByVal StnStatus As StationStatus)

        Dim rowCells As DataGridViewCellCollection

        Me.SuspendLayout()

        'Set config row values  
        rowCells = GridRow.Cells
        ' A missing status is replaced with a default-constructed StationStatus, so the detail
        ' cells are still written instead of failing.
        If StnStatus Is Nothing Then
            StnStatus = New StationStatus
        End If


        If StnStatus.IsEnabled Then
            ' Both columns are hidden in the designer, so these values are stored but not shown
            ' until the columns are made visible.
            SetCellValueAndStyle(rowCells(EnabledCol), CoreUIMsgs.CoreUI_012_Enabled, Color.Black, Color.LimeGreen)
        Else
            SetCellValueAndStyle(rowCells(EnabledCol), CoreUIMsgs.CoreUI_013_Disabled, Color.White, Color.Red)
        End If

        If StnStatus.IsRunning Then
            SetCellValueAndStyle(rowCells(StatusCol), CoreUIMsgs.CoreUI_014_Running, Color.Black, Color.LimeGreen)
        Else
            SetCellValueAndStyle(rowCells(StatusCol), CoreUIMsgs.CoreUI_015_NotRunning, Color.White, Color.Red)
        End If
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' The Enabled cell keeps its last text and is only greyed. The Status cell's text is blanked
    ''' and greyed too.
    ''' </summary>
    Private Sub ClearStnDetailInGrdView(ByVal GridRow As DataGridViewRow)
        Dim rowCells As DataGridViewCellCollection

        Me.SuspendLayout()

        'Set config row values  
        rowCells = GridRow.Cells

        SetCellStyle(rowCells.Item(EnabledCol), Color.Black, Color.LightGray)

        SetCellValueAndStyle(rowCells.Item(StatusCol), Nothing, Color.Black, Color.LightGray)

        Me.ResumeLayout()

    End Sub


    ''' <summary>
    ''' Moves the rows named in the comma list to the top, in list order. Example: "B,,A" splits to
    ''' B and A, so B goes to index 0 and A to index 1. IDs with no row are skipped without
    ''' advancing the index, and rows not listed keep their order below.
    ''' </summary>
    Private Sub UpdateStnGrdView()

        Me.SuspendLayout()

        Dim StationIDs As New List(Of String)(App.Configuration.StationViewOrder.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
        Dim CurRowIndx As Integer = 0

        For Each StationID As String In StationIDs
            Dim GridRow As DataGridViewRow = GetGrdRowForStn(StationID)
            If GridRow IsNot Nothing Then
                dgvStationStatus.Rows.Remove(GridRow)
                ' A DataGridView row must be removed before it can be inserted at a new position
                ' in the same grid.
                dgvStationStatus.Rows.Insert(CurRowIndx, GridRow)
                CurRowIndx += 1
            End If
        Next

        ' Resizing once after all moves, and inside Suspend/ResumeLayout, avoids a relayout for
        ' every row.
        dgvStationStatus.AutoResizeColumns()

        Me.ResumeLayout()

    End Sub

    Private Function GetRowIndxForStnByName(ByVal StationName As String) As Integer
        Dim RowIndx As Integer

        For RowIndx = 0 To dgvStationStatus.Rows.Count - 1
            If dgvStationStatus.Rows(RowIndx).Cells(NameCol).Value.ToString.Trim = StationName.Trim Then
                Return RowIndx
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Rows are found by comparing the Name cell (NameCol) with the given ID, so a row matches only
    ''' when its Name text equals that ID. Every row's Name cell must hold a value, or ToString
    ''' throws. The scan is linear, so refreshing 50 stations costs up to 2,500 comparisons.
    ''' </summary>
    Private Function GetGrdRowForStn(ByVal UnqID As String) As DataGridViewRow
        Dim GridRow As DataGridViewRow

        For Each GridRow In Me.dgvStationStatus.Rows
            If GridRow.Cells(NameCol).Value.ToString = UnqID Then Return GridRow
        Next
        Return Nothing
    End Function

#End Region

#Region "Status Bar Method(s)"
    ''' <summary>
    ''' Any state other than Ok, including Unknown, shows Offline. Refresh repaints straight away,
    ''' so the change is visible even while the UI thread stays busy.
    ''' </summary>
    Private Sub SetDBStatus(ByVal StatusLabel As ToolStripStatusLabel, ByVal Text As String, ByVal StateValue As ServiceStatus.ServiceState)
        Me.SuspendLayout()


        If StateValue = ServiceStatus.ServiceState.Ok Then
            StatusLabel.Text = Text & " - Online"
            StatusLabel.ForeColor = Color.Black
            StatusLabel.BackColor = Color.LimeGreen
            StatusLabel.ToolTipText = Nothing
            StatusLabel.AutoToolTip = True
        Else
            StatusLabel.Text = Text & " - Offline"
            StatusLabel.ForeColor = Color.White
            StatusLabel.BackColor = Color.Red
            StatusLabel.ToolTipText = Nothing
            StatusLabel.AutoToolTip = False
        End If

        Me.ResumeLayout()
        Refresh()

    End Sub

    ''' <summary>
    ''' Same colouring as SetDBStatus, but driven by a Boolean connection flag instead of a
    ''' ServiceState.
    ''' </summary>
    Private Sub SetServiceStatus(ByVal StatusLabel As ToolStripStatusLabel, ByVal Text As String, ByVal Status As Boolean)

        Me.SuspendLayout()

        If Status = True Then
            StatusLabel.Text = Text & " - Online"
            StatusLabel.ForeColor = Color.Black
            StatusLabel.BackColor = Color.LimeGreen
            StatusLabel.ToolTipText = Nothing
            StatusLabel.AutoToolTip = True
        Else
            StatusLabel.Text = Text & " - Offline"
            StatusLabel.ForeColor = Color.White
            StatusLabel.BackColor = Color.Red
            StatusLabel.AutoToolTip = False
        End If

        Me.ResumeLayout()
        Refresh()

    End Sub

#End Region

#Region "Save/Restore Window State"
    ''' <summary>
    ''' When the window is minimized or maximized, RestoreBounds supplies the normal-state
    ''' rectangle, so the saved bounds are always a normal-size window.
    ''' </summary>
    Protected Sub SaveWindowState()

        If Me.WindowState = FormWindowState.Normal Then
            App.Configuration.Bounds = Me.Bounds
        Else
            App.Configuration.Bounds = Me.RestoreBounds
        End If

        ' The state is stored as it is, so a window closed while maximized reopens maximized.
        App.Configuration.WindowState = Me.WindowState
        App.Configuration.KeepWindowOnTop = KeepWindowOnTop
        App.Configuration.MinimizeToSysTray = MinimizeToSysTray

        App.Configuration.Write()
    End Sub

    ''' <summary>
    ''' Empty bounds, as before any save, leave the designer position alone. Bounds are applied
    ''' before WindowState, so a maximized window un-maximizes to the saved size.
    ''' </summary>
    Protected Sub RestoreWindowState()

        If Not App.Configuration.Bounds.IsEmpty Then
            Me.Bounds = App.Configuration.Bounds
        End If

        Me.WindowState = App.Configuration.WindowState
        KeepWindowOnTop = App.Configuration.KeepWindowOnTop
        MinimizeToSysTray = App.Configuration.MinimizeToSysTray

    End Sub

#End Region

#Region "Data Grid View Cell Attribute Method(s)"

    ''' <summary>
    ''' Shared and stateless. Passing Nothing as Value blanks the cell, which is how
    ''' ClearStnDetailInGrdView empties the Status column.
    ''' </summary>
    Private Shared Sub SetCellValueAndStyle(ByVal Cell As DataGridViewCell,
                                            ByVal Value As String,
                                                 ByVal ForeColor As Color,
                                                 ByVal BackColor As Color)

        Cell.Value = Value
        ' Now set the style.
        SetCellStyle(Cell, ForeColor, BackColor)

    End Sub

    Private Shared Sub SetCellStyle(ByVal Cell As DataGridViewCell,
                                        ByVal ForeColor As Color,
                                        ByVal BackColor As Color)

        ' These are per-cell styles, so they override the column defaults for that cell only.
        Cell.Style.ForeColor = ForeColor
        Cell.Style.BackColor = BackColor

    End Sub

#End Region

    ''' <summary>
    ''' Reacts only to the service name that matches CoreUI_017_Service. It reads
    ''' mSvcMonitor.CurrentStatus rather than ivStatus, so the running/stopped decision uses the
    ''' monitor's current state when the posted call runs.
    ''' </summary>
    Private Sub lcCslHostSvcMonitor_StatusChanged(ivName As String, ivStatus As ServiceProcess.ServiceControllerStatus)

        If Me.InvokeRequired Then
            Me.BeginInvoke(New ServiceMonitor.StatusChangedDelegate(AddressOf lcCslHostSvcMonitor_StatusChanged), ivName, ivStatus)
        Else

            Select Case ivName

                Case CoreUIMsgs.CoreUI_017_Service

                    If mSvcMonitor.CurrentStatus = ServiceControllerStatus.Running Then

                        ' A new client is built from CoreEndpointName, and its handlers are
                        ' attached before Start so its first connection report is handled.
                        mCoreUIClientControl = New CoreUIClientControl(App.Configuration.CoreEndpointName)

                        AddHandler mCoreUIClientControl.ConnectionStatusChanged, AddressOf mCoreUICC_ConnectionStatusChanged
                        AddHandler CoreUICallbackHandler.StationEvent, AddressOf lcStationEvent
                        AddHandler CoreUICallbackHandler.ServiceStateChangedEvent, AddressOf lcServiceStateChanged

                        mCoreUIClientControl.Start()

                        ' Enabled as soon as the service runs, before any connection exists.
                        ' mCoreUICC_ConnectionStatusChanged toggles it again once the connection
                        ' settles.
                        mnuToolsEditStations.Enabled = True

                    Else

                        ' Disables the edit station menu item when the core service is offline.
                        mnuToolsEditStations.Enabled = False

                        If mCoreUIClientControl IsNot Nothing Then
                            RemoveHandler mCoreUIClientControl.ConnectionStatusChanged, AddressOf mCoreUICC_ConnectionStatusChanged
                            RemoveHandler CoreUICallbackHandler.StationEvent, AddressOf lcStationEvent
                            RemoveHandler CoreUICallbackHandler.ServiceStateChangedEvent, AddressOf lcServiceStateChanged
                        End If

                        dgvStationStatus.Rows.Clear()
                        SetServiceStatus(Me.tsslCoreServiceStatus, CoreUIMsgs.CoreUI_004_CoreUI, False)
                        ' Unknown makes both database labels show Offline. Here they are labelled
                        ' with the configured catalog names instead of the message constants.
                        SetDBStatus(Me.tsslGalaxyTrackDBStatus, App.Configuration.SQLCabineTrackInitialCatalog, ServiceStatus.ServiceState.Unknown)
                        SetDBStatus(Me.tsslCustomerDBStatus, App.Configuration.SQLCustomerInitialCatalog, ServiceStatus.ServiceState.Unknown)

                        ' Asks ThreadManager to stop the client's threads, allowing 1000 ms.
                        ThreadManager.ShutdownThreads(1000, mCoreUIClientControl)

                    End If

            End Select

            ' Logs every status change, including those for names that no branch handles.
            AppLogger.LogMsg(LogLevel.Debug, CoreUIMsgs.CoreUI_018_ServiceChngdStatus, ivName, ivStatus.ToString)

        End If
    End Sub


    ''' <summary>
    ''' Handles connection status change on client.
    ''' </summary>
    Private Sub mCoreUICC_ConnectionStatusChanged(sender As Object, connected As Boolean)

        ' The early Return makes sure the rest of the method runs only in the call posted to the
        ' UI thread.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New CoreUIClientControl.ConnectionStatusChangedDelegate(AddressOf mCoreUICC_ConnectionStatusChanged), sender, connected)
            Return
        End If

        SetServiceStatus(Me.tsslCoreServiceStatus, CoreUIMsgs.CoreUI_004_CoreUI, connected)

        If connected = True Then
            mnuToolsEditStations.Enabled = True

            ' Each status is passed to lcServiceStateChanged, which fetches the whole list again.
            ' With three statuses that means three fetches and nine label updates.
            Dim Statuses As List(Of ServiceStatus) = mCoreUIClientControl.GetServiceStatuses

            If Statuses IsNot Nothing Then
                For Each Status As ServiceStatus In Statuses
                    lcServiceStateChanged(Status)
                Next
            End If

            Dim StationList As List(Of StationInfo)

            ' The grid was cleared when the last disconnect happened, so on reconnect every
            ' station is added fresh through the upsert.
            StationList = mCoreUIClientControl.GetAllStations
            mStationList = StationList

            For Each Station As StationInfo In StationList
                UpdateStnInGrdView(Station)
            Next

        Else

            ' Disables the edit station menu item when the core service is offline.
            mnuToolsEditStations.Enabled = False

            ' On disconnect the grid and the core and Zenvilix DB labels are reset. The customer
            ' DB label keeps its last value.
            dgvStationStatus.Rows.Clear()
            SetServiceStatus(Me.tsslCoreServiceStatus, CoreUIMsgs.CoreUI_004_CoreUI, False)
            SetDBStatus(Me.tsslGalaxyTrackDBStatus, CoreUIMsgs.CoreUI_005_CabineTrack_Zenvilix_DB, ServiceStatus.ServiceState.Unknown)

        End If


    End Sub


    ''' <summary>
    ''' Upon click of the Refresh timer, each station's status is updated.
    ''' </summary>
    Private Sub tmrStnStatRefsh_Tick(sender As Object, e As EventArgs) Handles tmrStnStatRefsh.Tick

        ' Until a client exists, the tick does nothing. After that, each tick upserts the full
        ' station list. A station that has left the list keeps its row, because rows are removed
        ' only by a Removed event.
        If mCoreUIClientControl Is Nothing Then Exit Sub

        Dim StnLst As List(Of StationInfo)

        StnLst = mCoreUIClientControl.GetAllStations
        mStationList = StnLst

        For Each Stn As StationInfo In StnLst
            UpdateStnInGrdView(Stn)
        Next
    End Sub

    Private Const GalaxyTrackValidIpRange As String = "(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)"

End Class
