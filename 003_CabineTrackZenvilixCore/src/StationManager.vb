Imports System.Threading
Imports RenleTro.Threading.ThreadManager
Imports RenleTro.Logger
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports System.Timers

''' <summary>
''' Manages the Payment Station information in the RenleTro.CabineTrack.Zenvilix.Core Object.  The <b>StationChanged</b> event<br/>
''' can be used to detect when Stations have changed state.<br/><br/>
'''  <b>DependsOn:</b> <br/>
''' <list type="bullet">
'''     <item>RenleTro.CabineTrack.Zenvilix.Core</item>
''' </list>
''' </summary>
Public Class StationManager
    Inherits RenleTro.Threading.ThreadManager

#Region "Constants"
    ''' <summary>
    ''' Unused. Idle detection uses STATION_IDLE_DETECT_TIMEOUT_MS instead.
    ''' </summary>
    Const STATION_TX_DETECT_TIMEOUT_MS As Integer = 50000
    ''' <summary>
    ''' A station online with no transaction for this long is aborted and marked offline. The idle
    ''' check runs every 15 s, so detection can take up to about 60 s.
    ''' </summary>
    Const STATION_IDLE_DETECT_TIMEOUT_MS As Integer = 45000
#End Region

#Region "Delegate Declarations"
#End Region

#Region "Enumerations"
#End Region

#Region "Event Declarations"

    Public Event StationChanged As StationChangedDelegate

#End Region

#Region "Member Variables"

    Protected mShutdownInProgress As Boolean
    Protected mInitialized As Boolean = False
    Protected mStnInfoList As New List(Of StationInfo)
    Protected mUpdateStationList As New ManualResetEvent(False)
    Protected mCheckForIdleStationsEvent As New ManualResetEvent(False)
    Protected mCheckForIdleStationsTimer As System.Timers.Timer

#End Region

#Region "Shared Member Variables"
#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Finalizers"
#End Region

#Region "Properties"

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Payment Station Manager"
        End Get
    End Property

    Public ReadOnly Property IsInitialized() As Boolean
        Get
            Return mInitialized
        End Get
    End Property

#End Region

#Region "Shared Properties"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns a new list, so callers can add or remove entries without changing the managed list.
    ''' The StationInfo objects themselves are shared, not copied.
    ''' </summary>
    Public Function GetStationList() As List(Of StationInfo)
        Dim l As New List(Of StationInfo)
        SyncLock mStnInfoList
            l.AddRange(mStnInfoList)
        End SyncLock
        Return l
    End Function

    ''' <summary>
    ''' Only signals the manager thread. The resync itself runs later in ThreadMain, under the list
    ''' lock.
    ''' </summary>
    Public Sub UpdateStationList()
        mUpdateStationList.Set()
    End Sub

    ''' <summary>
    ''' This is the ThreadMain of the ThreadManager.  It is responsible for managing the
    ''' initialization and shutdown processes.
    ''' </summary>
    Protected Overrides Sub ThreadMain()

        Dim ShutdownRequested As Boolean

        ' Without a license the thread ends at once: no stations are loaded and no core service
        ' events are hooked.
        If RenleTro.CabineTrack.TagStructure.Container.IsLicensed = False Then
            Exit Sub
        End If

        'Initialize the Station Manager
        ShutdownRequested = False
        ' Retries every 10 s until initialization succeeds. A shutdown requested during the wait
        ' stops the retries, and the loop below is then skipped.
        While Not (mInitialized Or ShutdownRequested)
            mInitialized = InitManager()
            If Not mInitialized Then
                ' WaitOne doubles as the retry delay, so a shutdown does not have to wait out the
                ' full 10 s.
                If ShutdownEvent.WaitOne(10000, False) = True Then ShutdownRequested = True
            End If
        End While

        'Do "THREAD_WORK" loop...
        Dim ThreadEvents() As WaitHandle = {mUpdateStationList, mCheckForIdleStationsEvent, ShutdownEvent}
        ' One event is handled per pass, in priority order: resync, then idle check, then
        ' shutdown. Shutdown is honoured only when no other work is pending.
        While Not ShutdownRequested

            If mUpdateStationList.WaitOne(0, False) Then

                ' Reset before doing the work, so a Set that arrives during the resync is kept and
                ' handled on the next pass.
                mUpdateStationList.Reset()
                ResetAllStations()

            ElseIf mCheckForIdleStationsEvent.WaitOne(0, False) Then

                ' Reset before the check for the same reason: a timer tick during the check is not
                ' lost.
                mCheckForIdleStationsEvent.Reset()
                CheckForIdleStations()

            Else

                If ShutdownEvent.WaitOne(0, False) Then
                    ShutdownRequested = True
                    Exit While
                End If

                ' Blocks until any handle is set. The tests above then decide which one is served,
                ' keeping the priority order.
                WaitHandle.WaitAny(ThreadEvents)

            End If

        End While

        'Shutdown Station Manager
        ShutdownManager()

    End Sub

    ''' <summary>
    ''' Returns False when the core service fails to initialize or reports no stations, which makes
    ''' ThreadMain retry.
    ''' </summary>
    Protected Function InitManager() As Boolean

        LogMsgUncond(LogLevel.INFO, "StationManager.ThreadMain: Starting Station Manager.")

        'Initialize all the Stations
        If Not InitializeAllStations() Then Return False

        'Hook the Station Change Events (Do a ReSync if change in Station List)
        AddHandler CabineTrackCoreService.ClientStatusUpdate, AddressOf OnClientStatusUpdate
        AddHandler CabineTrackCoreService.ClientTransactionReceived, AddressOf OnClientTransactionReceived
        AddHandler CabineTrackCoreService.ClientConnectionChanged, AddressOf OnClientConnectionChanged

        'Timer to see if any Payment Stations become IDLE
        mCheckForIdleStationsTimer = New System.Timers.Timer(15000)
        ' The Elapsed handler only sets an event, so the check itself runs on the manager thread
        ' and not on a timer thread.
        mCheckForIdleStationsTimer.AutoReset = True
        mCheckForIdleStationsTimer.Enabled = True
        AddHandler mCheckForIdleStationsTimer.Elapsed, AddressOf OnCheckForIdleStations

        Return True

    End Function

    Protected Sub ShutdownManager()

        ' Handlers are removed before the list is emptied, so a late core service event cannot
        ' queue a resync or look up a station being removed.
        mShutdownInProgress = True

        'Un-Hook the Station Change Events
        RemoveHandler CabineTrackCoreService.ClientStatusUpdate, AddressOf OnClientStatusUpdate
        RemoveHandler CabineTrackCoreService.ClientTransactionReceived, AddressOf OnClientTransactionReceived
        RemoveHandler CabineTrackCoreService.ClientConnectionChanged, AddressOf OnClientConnectionChanged

        'Stop the idle check timer
        mCheckForIdleStationsTimer?.Dispose()

        'Close all Stations
        CloseAllStations()
        RemoveAllStations()

        LogMsgUncond(LogLevel.INFO, "StationManager.ShutdownManager.ThreadMain: Shutting down Station Manager.")

    End Sub

    Protected Function InitializeAllStations() As Boolean
        Dim RetVal As Boolean = False
        Try

            If CabineTrackCoreService.ClearAllMappedStationStatus() Then

                'Get a reference to the list of Payment Stations from the Core Service
                Dim Stations As List(Of StationMaster) = Nothing
                ' GetStationMasterList fills the ByRef argument. An empty result makes initialization
                ' fail and be retried.
                CabineTrackCoreService.GetStationMasterList(Stations)

                'Setup StationInfo List according to the Station Master List
                If Stations.Count > 0 Then
                    ' Each station raises an Added event as it is created. Subscribers therefore
                    ' see stations one at a time during startup.
                    mStnInfoList = New List(Of StationInfo)
                    For Each NewStnMaster As StationMaster In Stations
                        Dim StnInfo As New StationInfo(NewStnMaster)
                        mStnInfoList.Add(StnInfo)

                        'Notify Station was ADDED event...
                        RaiseEvent StationChanged(StationEventType.Added, StnInfo)

                    Next
                    RetVal = True
                Else
                    RetVal = False
                End If
            End If

        Catch ex As Exception
            LogMsg(LogLevel.EXCEPT, "StationManager.InitializeAllStations: Exception in Station Initialization Process.", ex)
            RetVal = False
        End Try
        Return RetVal
    End Function

    Protected Sub ResetAllStations()

        ' When resync is disabled, UpdateStationList requests and unknown-station events have no
        ' effect.
        If Not GlobalSettings.Station_ResyncEnabled Then Exit Sub

        Try

            ' The whole diff-and-update runs under the lock, so lookups and the idle check never
            ' see a half-synced list.
            SyncLock mStnInfoList

                'Create new copy of list Manager's Stations...
                Dim NewStnMasterList As List(Of StationMaster) = Nothing
                CabineTrackCoreService.GetStationMasterList(NewStnMasterList)

                'Sync mStnInfoList contents with the Manger's Station List...
                'Find StationInfo objects that are NOT in the Manager's Station List and put them in DeleteList...
                Dim DeleteList As New List(Of StationInfo)
                ' Stations are matched by Name only. A renamed station is treated as one delete
                ' plus one add.
                For Each OldStnInfo As StationInfo In mStnInfoList
                    Dim StationFound As Boolean = False
                    For Each NewStnMaster As StationMaster In NewStnMasterList
                        If NewStnMaster.Name = OldStnInfo.StnMaster.Name Then
                            'If Station already existed in OLD LIST, check if data just has changed.
                            'Otherwise if not, add to DELETE LIST
                            If NewStnMaster.IPAddress <> OldStnInfo.StnMaster.IPAddress OrElse NewStnMaster.Description <> OldStnInfo.StnMaster.Description OrElse
                               NewStnMaster.AuthToken <> OldStnInfo.StnMaster.AuthToken OrElse NewStnMaster.AuthTimestamp <> OldStnInfo.StnMaster.AuthTimestamp OrElse
                               NewStnMaster.LicenseKey <> OldStnInfo.StnMaster.LicenseKey Then
                                'Station data has changed, notify and update changes...
                                OldStnInfo.StnMaster.IPAddress = NewStnMaster.IPAddress
                                OldStnInfo.StnMaster.Description = NewStnMaster.Description
                                OldStnInfo.StnMaster.AuthToken = NewStnMaster.AuthToken
                                OldStnInfo.StnMaster.AuthTimestamp = NewStnMaster.AuthTimestamp
                                OldStnInfo.StnMaster.LicenseKey = NewStnMaster.LicenseKey
                                RaiseEvent StationChanged(StationEventType.Modified, OldStnInfo)
                            Else
                                'Station Data has not changed...
                            End If
                            StationFound = True
                            Exit For
                        End If
                    Next
                    ' Removal is deferred to a second list because mStnInfoList cannot change
                    ' while it is being enumerated.
                    If Not StationFound Then DeleteList.Add(OldStnInfo)
                Next

                'Remove StationInfo objects on DELETE LIST...
                For Each DeleteStnInfo As StationInfo In DeleteList
                    ' Deletes run before adds. A name that is still present was matched above, so
                    ' it is never removed and re-added.
                    mStnInfoList.Remove(DeleteStnInfo)
                    RaiseEvent StationChanged(StationEventType.Removed, DeleteStnInfo)
                Next

                'Add new Stations to mStnInfoList...
                For Each NewStnMaster As StationMaster In NewStnMasterList

                    'Determine if Station in Manager's List is already in Station List
                    Dim StationExists As Boolean = False
                    For Each OldStnInfo As StationInfo In mStnInfoList
                        If NewStnMaster.Name = OldStnInfo.StnMaster.Name Then
                            StationExists = True
                            Exit For
                        End If
                    Next

                    'Add Station to Station List if does not already exist in the list
                    If Not StationExists Then
                        ' Only names with no existing entry are added, so duplicates are not
                        ' created by repeated resyncs.
                        Dim StnInfo As New StationInfo(NewStnMaster)
                        mStnInfoList.Add(StnInfo)
                        'Notify Station was ADDED event...
                        RaiseEvent StationChanged(StationEventType.Added, StnInfo)
                    End If

                Next

            End SyncLock

        Catch ex As Exception
            LogMsg(LogLevel.EXCEPT, "StationManager.ResetAllStations: Exception in resetting Stations.", ex)
        End Try
    End Sub

    Protected Sub CloseAllStations()

        If GlobalSettings.CoreServiceSettings Is Nothing Then Exit Sub

        Try

            SyncLock mStnInfoList
                For Each StnInfo As StationInfo In mStnInfoList
                    LogMsg(LogLevel.INFO, "StationManager.CloseAllStations: Closing Payment Station - {0}.", StnInfo.StnMaster.Name)
                Next
            End SyncLock

        Catch ex As Exception
            LogMsg(LogLevel.EXCEPT, "StationManager.CloseAllStations: Exception in closing Stations.", ex)
        End Try
    End Sub

    Protected Sub RemoveAllStations()

        SyncLock mStnInfoList
            Do While mStnInfoList.Count > 0
                ' Removed is raised while the station is still in the list. Handlers that look it
                ' up still find it.
                RaiseEvent StationChanged(StationEventType.Removed, mStnInfoList(0))
                mStnInfoList.RemoveAt(0)
            Loop
        End SyncLock

    End Sub

    Protected Function LookupStationByName(Name As String) As StationInfo
        Try
            SyncLock mStnInfoList
                For Each StnInfo As StationInfo In mStnInfoList
                    If StnInfo.StnMaster.Name = Name Then
                        Return StnInfo
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            LogMsg(LogLevel.EXCEPT, "StationManager.LookupStationByName: Exception looking up Station - {0}.", ex)
        End Try

        Return Nothing
    End Function

    Protected Function LookupStationByIPAddress(IPAdrs As String) As StationInfo
        Try

            Try
                ' Parsing and re-formatting normalises the text, so equal addresses written
                ' differently still match. The stored IPAddress is compared as text, so it must
                ' already be in this form.
                IPAdrs = Net.IPAddress.Parse(IPAdrs).ToString
            Catch ex As Exception
                ' Text that cannot be parsed becomes the IPAddress.None string. It then matches
                ' only a station stored with that exact value.
                IPAdrs = Net.IPAddress.None.ToString
            End Try

            SyncLock mStnInfoList
                For Each StnInfo As StationInfo In mStnInfoList
                    If StnInfo.StnMaster.IPAddress = IPAdrs Then
                        Return StnInfo
                    End If
                Next
            End SyncLock

        Catch ex As Exception
            LogMsg(LogLevel.EXCEPT, "StationManager.LookupStationByIPAddress: Exception looking up Station - {0}.", ex)
        End Try
        Return Nothing
    End Function

    Protected Sub OnStationStatusEvent(StnStatusEvent As StationStatusEvent)
        If GlobalSettings.CoreServiceSettings Is Nothing Then Exit Sub
        If StnStatusEvent Is Nothing Then Exit Sub

        Try

            ' An event for a station not in the list is ignored; no resync is requested here.
            Dim StationObj As StationInfo = LookupStationByName(StnStatusEvent.StnMaster.Name)

            If StationObj IsNot Nothing Then
                'Update the current status to the new status...
                StationObj.StnStatus = StnStatusEvent.NewStatus

                'Capture the StationStatusEvent...
                LogStationStatusEvent(StnStatusEvent)

                'Determine if need to raise change event...
                If StnStatusEvent.IsEnabledChanged Or
                   StnStatusEvent.IsRunningChanged Then
                    'Fire the StationStatus change event...
                    RaiseEvent StationChanged(StationEventType.StatusChanged, StationObj)
                End If
                ' This is independent of the check above, so one update can raise both
                ' StatusChanged and ConnectionStatusChanged.
                If StnStatusEvent.IsOnLineChanged Then
                    'Fire the LogonChange event...
                    RaiseEvent StationChanged(StationEventType.ConnectionStatusChanged, StationObj)
                End If

            End If

        Catch ex As Exception
            LogMsg(LogLevel.EXCEPT, "StationManager.OnStationStatusEvent: Exception while processing a Station Status Update Event.", ex)
        End Try
    End Sub

    Protected Sub CheckForIdleStations()

        If GlobalSettings.CoreServiceSettings Is Nothing Then Exit Sub

        Try

            'IDLE Timeout is a defined period of time since last "transaction" in order to detect IDLE stations...
            Dim dtIdleTimeoutValue = Date.Now.AddMilliseconds(-STATION_IDLE_DETECT_TIMEOUT_MS)

            ' OnStationStatusUpdate below looks stations up under this same lock. Monitor locks
            ' are re-entrant on the same thread, so this does not deadlock.
            SyncLock mStnInfoList

                For Each StnInfo As StationInfo In mStnInfoList

                    'Check for online timeouts on last Tx Time...
                    If StnInfo.IsOnLine AndAlso StnInfo.LastTxTime.CompareTo(dtIdleTimeoutValue) <= 0 Then
                        'Timed out on LastTxTime... (Timeout station)
                        CabineTrackCoreService.LogOffStation(StnInfo.StnMaster)

                        ' A copy is edited so that the stored status still holds the old values
                        ' when the change event is built.
                        Dim newStatus As New StationStatus
                        newStatus.Copy(StnInfo.StnStatus)
                        newStatus.IsOnLine = False

                        ' Clearing IsOnLine makes IsOnLineChanged true, so the station is logged
                        ' OFF and ConnectionStatusChanged is raised. The station then stays out of
                        ' later idle checks until it is online again.
                        OnStationStatusUpdate(StnInfo, newStatus)

                    End If

                Next

            End SyncLock

        Catch ex As Exception
            LogMsg(LogLevel.EXCEPT, "StationManager.CheckForIdleStations: Exception in checking for idle Stations.", ex)
        End Try
    End Sub

    Protected Sub LogStationStatusEvent(StnStatusEvent As StationStatusEvent)

        If GlobalSettings.CoreServiceSettings Is Nothing Then Exit Sub

        Dim LogMsg As String

        'Add logging of the new event here...
        If StnStatusEvent.IsOnLineChanged = True Then
            If StnStatusEvent.NewStatus.IsOnLine Then
                LogMsg = String.Format("StationManager.LogStationStatusEvent: Station Logged ON - {0}.", StnStatusEvent.StnMaster.Name)
            Else
                LogMsg = String.Format("StationManager.LogStationStatusEvent: Station Logged OFF - {0}.", StnStatusEvent.StnMaster.Name)
            End If
            AppLogger.LogMsg(LogLevel.INFO, LogMsg)
        End If
        If StnStatusEvent.IsEnabledChanged = True Then
            If StnStatusEvent.NewStatus.IsEnabled Then
                LogMsg = String.Format("StationManager.LogStationStatusEvent: Station is ENABLED - {0}.", StnStatusEvent.StnMaster.Name)
            Else
                LogMsg = String.Format("StationManager.LogStationStatusEvent: Station is DISABLED - {0}.", StnStatusEvent.StnMaster.Name)
            End If
            AppLogger.LogMsg(LogLevel.INFO, LogMsg)
        End If
        If StnStatusEvent.IsRunningChanged = True Then
            If StnStatusEvent.NewStatus.IsRunning Then
                LogMsg = String.Format("StationManager.LogStationStatusEvent: Station is un-paused (RUNNING) - {0}.", StnStatusEvent.StnMaster.Name)
            Else
                LogMsg = String.Format("StationManager.LogStationStatusEvent: Station is paused (NOT RUNNING) - {0}.", StnStatusEvent.StnMaster.Name)
            End If
            AppLogger.LogMsg(LogLevel.INFO, LogMsg)
        End If

    End Sub

    Protected Sub OnStationStatusUpdate(StnInfo As StationInfo, NewStnStatus As StationStatus)

        If NewStnStatus Is Nothing Then Exit Sub

        ' The event is built before the copy below, while StnInfo.StnStatus still holds the old
        ' status.
        Dim StnStatusEvent As New StationStatusEvent(StnInfo.StnMaster, StnInfo.StnStatus, NewStnStatus)

        'Update the StationStatus information...
        StnInfo.StnStatus.Copy(NewStnStatus)

        ' When nothing changed, no logging is done and no event is raised.
        If StnStatusEvent.AnyStateChanges Then
            OnStationStatusEvent(StnStatusEvent)
        End If

    End Sub

#End Region

#Region "Shared Methods"
#End Region

#Region "Event Handlers"

    'Station Status Update Event Handler
    Private Sub OnClientStatusUpdate(StnMaster As StationMaster, StnStatus As StationStatus)
        'Find the existing object
        Dim StationObj As StationInfo = LookupStationByName(StnMaster.Name)
        If StationObj IsNot Nothing Then
            StationObj.StnMaster = StnMaster
            StationObj.LogTransaction("StationManager.OnClientStatusUpdate: Secure connection established with Payment Station.")
            ' A status update arriving from a station counts as proof it is connected. The
            ' caller's status object is changed before it is copied in.
            StnStatus.IsOnLine = True
            OnStationStatusUpdate(StationObj, StnStatus)

        Else
            'Could not find station, details could have changed?
            mUpdateStationList.Set()

        End If
    End Sub

    'Station Transaction Receive Event Handler
    Private Sub OnClientTransactionReceived(StnMaster As StationMaster, Msg As String)
        'Find the existing object
        Dim StationObj As StationInfo = LookupStationByName(StnMaster.Name)
        If StationObj IsNot Nothing Then
            StationObj.LogTransaction(Msg)
            StationObj.StnMaster = StnMaster
        Else
            'Could not find station, details could have changed?
            mUpdateStationList.Set()
        End If
    End Sub

    'Station Connection Change Event Handler
    Private Sub OnClientConnectionChanged(StnMaster As StationMaster, IsConnected As Boolean)
        'Find the existing object
        Dim StationObj As StationInfo = LookupStationByName(StnMaster.Name)
        If StationObj IsNot Nothing Then
            StationObj.StnMaster = StnMaster
            If IsConnected Then
                StationObj.StationLoggedOn()
            Else
                StationObj.StationLoggedOff()
            End If
            RaiseEvent StationChanged(StationEventType.ConnectionStatusChanged, StationObj)
        Else
            'Could not find station, details could have changed?
            mUpdateStationList.Set()
        End If
    End Sub

    'Time event to check for idle Stations
    Private Sub OnCheckForIdleStations(sender As Object, e As System.Timers.ElapsedEventArgs)
        ' The work is handed to ThreadMain. If it is still busy when several ticks arrive, they
        ' merge into one check.
        mCheckForIdleStationsEvent.Set()
    End Sub

    Private Sub OnAuthenticationUpdate(StnMaster As StationMaster)
        'Find the existing object
        Dim StationObj As StationInfo = LookupStationByName(StnMaster.Name)
        If StationObj IsNot Nothing Then
            StationObj.StnMaster = StnMaster
            StationObj.LogTransaction("StationManager.OnAuthenticationUpdate: Received new Station Master information - " & StnMaster.Name)
            RaiseEvent StationChanged(StationEventType.Modified, StationObj)
        Else
            'Could not find station, details could have changed?
            mUpdateStationList.Set()
        End If
    End Sub

#End Region

End Class
