' Runs a management thread under the ThreadManager base: ThreadMain calls InitManager, blocks
' until ShutdownEvent is signaled, and then calls ShutdownManager. InitManager subscribes to
' database connection changes, makes a first connection attempt, and creates the station manager.
' The station manager is kept in a shared field, and its station events are relayed as a shared
' event. Shared functions let callers read stations and connection status without a reference to
' the running instance. Before InitManager runs, they return an empty list or False.
Imports RenleTro.Logger
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports RenleTro.Threading

Public Class SystemManager
    Inherits RenleTro.Threading.ThreadManager

    Protected Const WakeUpInterval_ms As Integer = 5000

    Public Delegate Sub StateChangedDelegate(ByVal SysMgr As SystemManager, ByVal OldState As RunState, ByVal NewState As RunState)
    Public Event StateChanged As StateChangedDelegate

    ''' <summary>
    ''' These events are Shared, so subscribers attach at the type level and need no reference to
    ''' the running manager.
    ''' </summary>
    Public Shared Event DatabaseConnectionStateChanged As ServiceStateChangedDelegate
    Public Shared Event StationChanged As StationChangedDelegate

    ''' <summary>
    ''' This is Nothing until InitManager creates it, and stays Nothing if InitManager fails
    ''' earlier; every shared accessor checks it first.
    ''' </summary>
    Protected Shared mStnMgr As StationManager

    Public Enum RunState
        Startup
        Idle
        Running
        Faulted
        Stopped

    End Enum

    Private Class StateChangeRequest
        Private mNewState As RunState

        Public Sub New(ByVal NewState As RunState)
            Me.mNewState = NewState
        End Sub

        Public ReadOnly Property NewState As RunState
            Get
                Return Me.mNewState
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.mNewState.ToString
        End Function

    End Class

    Private Class EventError
        Private mErrorText As String

        ''' <summary>
        ''' The text is formatted once, here. For example, "Bad {0}" with "x" stores "Bad x". A
        ''' placeholder index beyond Params makes String.Format throw.
        ''' </summary>
        Public Sub New(ByVal DefaultText As String, ByVal ParamArray Params() As Object)
            Me.mErrorText = String.Format(DefaultText, Params)

        End Sub

        Public ReadOnly Property ErrorText As String
            Get
                Return Me.mErrorText
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Me.mErrorText
        End Function
    End Class

    Protected Enum SysEventCode
        Initialize
        ReInitialize
        ReaderStartupTimerExpired
        StationLogOn
        StationLogOff
        StartLoad
        StopLoad
        ItemScanned
        TagObserved
        SensorChange
        AntennaAlert
        StopSystem
        StationManagerInitialized
        RFIDStatusChanged
        RFIDConnectionChanged
        DigitalIOConnectionChanged
        HostStatusChanged
        HostIPAddressChanged
        NetworkSettingsChanged
        ReaderSettingsChanged
        ResetFault
    End Enum

    Protected Class SysEvent
        Private mEventCode As SysEventCode
        Private mData As Object

        Public Sub New(ByVal EventCode As SysEventCode, ByVal Data As Object)
            Me.mEventCode = EventCode
            Me.mData = Data

        End Sub

        Public ReadOnly Property EventCode As SysEventCode
            Get
                Return Me.mEventCode
            End Get
        End Property

        Public ReadOnly Property Data As Object
            Get
                Return Me.mData
            End Get
        End Property

        Public Overrides Function ToString() As String
            If Me.mData Is Nothing Then
                Return Me.mEventCode.ToString
            Else
                ' The & operator converts Data to a string, so TagObserved with Data 7 renders as
                ' "TagObserved(7)".
                Return Me.mEventCode.ToString & "(" & Me.mData & ")"
            End If

        End Function

    End Class

    Private mCurState As RunState = RunState.Startup
    Private mDestState As RunState = RunState.Startup
    Private mPendingStateChange As StateChangeRequest = Nothing
    Private mLastEventError As EventError = Nothing
    Private mSysEventQueue As RenleTro.Utility.BlockingQueue(Of SysEvent)
    ''' <summary>
    ''' Both statuses start closed and are shared by all callers. DBStateChanged and
    ''' GetDatabaseStatus update these same objects in place.
    ''' </summary>
    Private Shared DBStatus As New ServiceStatus(DBSRV_DB, False)
    Private Shared HostStatus As New ServiceStatus(DBSRV_HOST, False)

    Public Sub New()
        MyBase.New()

    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return ("SysMgr")
        End Get
    End Property

    Protected Overrides Sub ThreadMain()
        Dim HandleList(0) As System.Threading.WaitHandle

        Me.InitManager()

        HandleList(0) = ShutdownEvent

        ' A zero-timeout check guards the loop, so a shutdown signaled before this point skips the
        ' wait entirely. WaitAny on the single handle then blocks until that signal arrives.
        Do While ShutdownEvent.WaitOne(0, False) = False
            System.Threading.WaitHandle.WaitAny(HandleList)

        Loop

        Me.ShutdownManager()

    End Sub

    ''' <summary>
    ''' Exceptions are logged and not rethrown, so ThreadMain still waits for shutdown even when
    ''' initialization stops partway.
    ''' </summary>
    Protected Sub InitManager()
        Try
            AppLogger.LogMsgUncond(LogLevel.Info, "System Manager started.")

            ' The handler is attached before the first TryConnect, so any state change that call
            ' reports through the event is recorded.
            AddHandler CabineTrackCoreService.DBConnectionStateChange, AddressOf DBStateChanged
            CabineTrackCoreService.TryConnect(GlobalFunctions.FastDBAccessVerify)

            AppLogger.LogMsgUncond(LogLevel.Info, "Loading Station List")

            mStnMgr = New StationManager
            AddHandler mStnMgr.StationChanged, AddressOf mStnMgr_StationChanged
            mStnMgr.Start()
            mStnMgr.UpdateStationList()

        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Danger, "ERROR: {0}", ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' The status is copied into the shared object whose ServiceName matches. A status with any
    ''' other name is not stored, but it is still relayed to subscribers.
    ''' </summary>
    Private Sub DBStateChanged(ByVal poStatus As ServiceStatus)

        Select Case poStatus.ServiceName
            Case DBSRV_DB
                DBStatus.SetState(poStatus.IsOpen, poStatus.ErrMsg)
            Case DBSRV_HOST
                HostStatus.SetState(poStatus.IsOpen, poStatus.ErrMsg)
        End Select

        RaiseEvent DatabaseConnectionStateChanged(poStatus)
    End Sub

    ''' <summary>
    ''' Before initialization this returns a new empty list rather than Nothing, so callers can
    ''' enumerate the result directly.
    ''' </summary>
    Public Shared Function GetAllStations() As List(Of StationInfo)
        Dim lStns As List(Of StationInfo)

        If mStnMgr IsNot Nothing Then
            lStns = mStnMgr.GetStationList
        Else
            lStns = New List(Of StationInfo)
        End If

        Return lStns
    End Function


    ''' <summary>
    ''' The result is True only when a station manager exists and was asked to reload its list.
    ''' </summary>
    Public Shared Function UpdateStationList() As Boolean
        Dim bRet As Boolean
        If mStnMgr IsNot Nothing Then
            mStnMgr.UpdateStationList()
            bRet = True
        Else
            bRet = False
        End If

        Return bRet
    End Function

    Public Shared Function GetDatabaseStatus() As List(Of ServiceStatus)
        Dim liStatus As New List(Of ServiceStatus)({DBStatus, HostStatus})
        ' The list holds the shared objects themselves, so assigning IsOpen and state here changes
        ' DBStatus and HostStatus directly. Each call runs a live connection test for both
        ' services.
        For Each poStatus In liStatus
            Select Case poStatus.ServiceName
                Case DBSRV_DB
                    poStatus.IsOpen = CabineTrackCoreService.TryConnect(GlobalFunctions.FastDBAccessVerify)
                    ' Only success sets the state here; after a failed attempt, SetState receives
                    ' False and the existing ErrMsg.
                    If poStatus.IsOpen Then
                        poStatus.state = ServiceStatus.ServiceState.Connected
                    End If
                    DBStatus.SetState(poStatus.IsOpen, poStatus.ErrMsg)
                Case DBSRV_HOST
                    poStatus.IsOpen = CabineTrackCoreService.TryConnect(GlobalFunctions.FastHostAccessVerify)
                    If poStatus.IsOpen Then
                        poStatus.state = ServiceStatus.ServiceState.Connected
                    End If
                    HostStatus.SetState(poStatus.IsOpen, poStatus.ErrMsg)

            End Select
        Next

        liStatus = New List(Of ServiceStatus)({DBStatus, HostStatus})
        Return liStatus

    End Function

    Protected Sub ShutdownManager()

        AppLogger.LogMsgUncond(LogLevel.Info, "Shutting Down System Manager.")
        ' AddressOf on the same instance yields a delegate equal to the one added in InitManager,
        ' so this detaches it.
        RemoveHandler CabineTrackCoreService.DBConnectionStateChange, AddressOf DBStateChanged

        ' The station manager is missing when InitManager failed before creating it.
        If mStnMgr IsNot Nothing Then
            RemoveHandler mStnMgr.StationChanged, AddressOf mStnMgr_StationChanged
            ' Shutdown signals the station manager, and WaitForShutdown then blocks until its
            ' thread ends. Because of this, the system manager thread finishes only after the
            ' station manager has stopped.
            mStnMgr.Shutdown()
            mStnMgr.WaitForShutdown()
        End If

    End Sub

    ''' <summary>
    ''' This re-raises the station manager's instance event as the shared StationChanged, with the
    ''' same arguments.
    ''' </summary>
    Public Sub mStnMgr_StationChanged(ByVal EventType As StationEventType, ByVal StnInfo As StationInfo)
        RaiseEvent StationChanged(EventType, StnInfo)
    End Sub


End Class
