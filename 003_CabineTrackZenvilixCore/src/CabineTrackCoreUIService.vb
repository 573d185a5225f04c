' Serves UI clients over a WCF duplex contract. Clients call Subscribe to register their callback
' channel, and SystemManager's station and database-connection events are then passed on to every
' registered channel. The channels sit in a shared EventList that is guarded by SyncLock. A
' channel whose callback throws is collected during the broadcast and removed after the loop ends.
' The remaining operations pass station and antenna master queries and edits straight through to
' SystemManager or CabineTrackCoreService.
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports System.ServiceModel
Imports RenleTro.Logger

Public Class CabineTrackCoreUIService
    Implements ICoreUIService



    ''' <summary>
    ''' Shared so that channels registered through any service instance receive every broadcast;
    ''' each read or write takes SyncLock on the list itself.
    ''' </summary>
    Shared EventList As New List(Of ICoreUIServiceEvents)


    Public Sub New()
    End Sub

    ''' <summary>
    ''' The shared constructor runs once for the type, so the SystemManager handlers are attached a
    ''' single time however many service instances WCF creates.
    ''' </summary>
    Shared Sub New()
        AddHandler SystemManager.StationChanged, AddressOf SystemManagerBroadcastStationChanged
        AddHandler SystemManager.DatabaseConnectionStateChanged, AddressOf SystemManagerDatabaseConnectionStateChanged
    End Sub


    Private Shared Sub SystemManagerBroadcastStationChanged(EventType As StationEventType, StnInfo As StationInfo)

        ' Failed channels are gathered here instead of being removed inside the For Each, because
        ' changing EventList while enumerating it would throw.
        Dim DeadList As New List(Of ICoreUIServiceEvents)()
        SyncLock EventList
            For Each evt In EventList
                Try
                    evt.StationChanged(EventType, StnInfo)
                Catch ex As CommunicationException
                    DeadList.Add(evt)
                    AppLogger.LogMsg(LogLevel.DebugInfo, "Communication Error.  Dropping callback channel." + ex.Message + ex.StackTrace)
                Catch ex As Exception
                    DeadList.Add(evt)
                    AppLogger.LogMsg(LogLevel.DebugCritical, "Unknown Exception raised from Event Callback: {0}", ex.ToString())
                End Try
            Next
        End SyncLock
        ' Pruning runs after the SyncLock block; RemoveCallbackHandler takes the same lock again
        ' for each dead entry.
        PruneEventList(DeadList)
    End Sub

    Private Shared Sub SystemManagerDatabaseConnectionStateChanged(Status As ServiceStatus)

        If (AppLogger.MaxLogLevel > 3) Then
            AppLogger.LogMsg(LogLevel.DebugInfo, "New ServiceStateChanged Event triggered {0}-{1} - {2}", Status.ServiceName, Status.state.ToString, Status.IsOpen.ToString)
        End If

        Dim DeadList As New List(Of ICoreUIServiceEvents)()



        SyncLock EventList

            For Each evt In EventList
                ' Logged once per subscribed channel, so each state change writes as many lines as
                ' there are clients.
                AppLogger.LogMsg(LogLevel.DebugInfo, "Raising CoreUIService.ServiceStateChanged() Message for {0} - {1}.  Service is {2}", Status.ServiceName, Status.state.ToString, Status.IsOpen.ToString)
                Try
                    evt.ServiceStateChanged(Status)
                Catch ex As CommunicationException
                    DeadList.Add(evt)
                    AppLogger.LogMsg(LogLevel.DebugInfo, "Communication Error.  Dropping callback channel {0}:{1}", ex.Message, ex.StackTrace)
                Catch ex As Exception
                    DeadList.Add(evt)
                    AppLogger.LogMsg(LogLevel.DebugCritical, "Unknown Exception raised from Event Callback: {0}", ex.ToString())
                End Try
            Next
        End SyncLock
        PruneEventList(DeadList)

    End Sub

    Public Function GetVersion() As String Implements ICoreUIService.GetVersion
        Return My.Application.Info.Version.ToString()
    End Function

    Public Sub Subscribe() Implements ICoreUIService.Subscribe
        ' OperationContext.Current exists only while a WCF operation is executing, so this must be
        ' invoked as a service call from a duplex client; the channel returned identifies that
        ' caller.
        Dim channel As ICoreUIServiceEvents = OperationContext.Current.GetCallbackChannel(Of ICoreUIServiceEvents)()
        RegisterCallbackHandler(channel)
    End Sub

    Public Sub Unsubscribe() Implements ICoreUIService.Unsubscribe
        ' Removal depends on this channel comparing equal to the one stored by Subscribe; if
        ' nothing matches, the list is left unchanged.
        Dim channel As ICoreUIServiceEvents = OperationContext.Current.GetCallbackChannel(Of ICoreUIServiceEvents)()
        RemoveCallbackHandler(channel)
    End Sub

    Public Function GetAllStations() As System.Collections.Generic.List(Of StationInfo) Implements ICoreUIService.GetAllStations
        Return SystemManager.GetAllStations
    End Function

    Public Function UpdateStationList() As Boolean Implements ICoreUIService.UpdateStationList
        Return SystemManager.UpdateStationList
    End Function

    Public Function GetServiceStatuses() As System.Collections.Generic.List(Of ServiceStatus) Implements ICoreUIService.GetServiceStatuses
        Return SystemManager.GetDatabaseStatus
    End Function

    Public Function GetStationList() As System.Collections.Generic.List(Of StationMaster) Implements ICoreUIService.GetStationList
        Dim StationMasterList As List(Of StationMaster) = Nothing
        ' A False result reaches the UI as Nothing, so callers must check for Nothing to tell a
        ' failed query from an empty list.
        If Not CabineTrackCoreService.GetStationMasterList(StationMasterList) Then
            Return Nothing
        End If

        Return StationMasterList

    End Function

    Public Function InsertStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.InsertStation
        Return CabineTrackCoreService.InsertStation(StnMaster)

    End Function

    Public Function UpdateStation(StnMaster As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
        Return CabineTrackCoreService.UpdateStationMaster(StnMaster)
    End Function

    Public Function DeleteStation(LineNumber As String) As Boolean Implements ICoreUIService.DeleteStation
        Return CabineTrackCoreService.DeleteStation(LineNumber)

    End Function

    Public Function GetAntennaMasterList(StationName As String) As System.Collections.Generic.List(Of AntennaMaster) Implements ICoreUIService.GetAntennaMasterList
        Dim AntMstrList As List(Of AntennaMaster) = Nothing
        ' Same pattern as GetStationList: a False result from the lookup by station name is
        ' returned as Nothing.
        If Not CabineTrackCoreService.GetAntennaListByStation(StationName, AntMstrList) Then
            Return Nothing
        End If
        Return AntMstrList
    End Function

    Public Function GetAntennaMasterByStationAndAntID(StationName As String, AntId As Integer) As AntennaMaster Implements ICoreUIService.GetAntennaMasterByStationAndAntID
        Return CabineTrackCoreService.GetAntennaIDPortal(StationName, AntId)
    End Function

    Public Function UpdateAntennaMaster(AntMstr As AntennaMaster) As Boolean Implements ICoreUIService.UpdateAntennaMaster
        Return CabineTrackCoreService.UpdateAntennaMaster(AntMstr)
    End Function

    Public Function InsertAntennaMaster(AntMstr As AntennaMaster) As Boolean Implements ICoreUIService.InsertAntennaMaster
        Return CabineTrackCoreService.AddAntenna(AntMstr)
    End Function

    Public Function DeleteAntennaMaster(StnName As String, AntId As Integer) As Boolean Implements ICoreUIService.DeleteAntennaMaster
        Return CabineTrackCoreService.DeleteAntenna(StnName, AntId)
    End Function

    Private Sub RegisterCallbackHandler(Channel As ICoreUIServiceEvents)
        SyncLock EventList
            ' Nothing values are ignored, but there is no duplicate check, so a client that
            ' subscribes twice is listed twice and gets each event twice.
            If Channel IsNot Nothing Then
                EventList.Add(Channel)
            End If
        End SyncLock

    End Sub

    Private Shared Sub RemoveCallbackHandler(Channel As ICoreUIServiceEvents)
        SyncLock EventList
            Try
                ' List.Remove drops only the first matching entry; any exception is discarded so
                ' one failed removal does not stop PruneEventList from removing the rest.
                EventList.Remove(Channel)
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    Private Shared Sub PruneEventList(DeadList As List(Of ICoreUIServiceEvents))
        ' With no failures there is nothing to remove, so no lock is taken.
        If DeadList.Count > 0 Then
            For Each evt In DeadList
                Try
                    RemoveCallbackHandler(evt)
                Catch ex As Exception

                End Try
            Next
            DeadList.Clear()
        End If
    End Sub

End Class
