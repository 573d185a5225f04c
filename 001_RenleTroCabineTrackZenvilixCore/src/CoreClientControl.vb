' Keeps a station connected to the Core server over WCF on a background thread, and wraps the
' server's calls for the rest of the program. ThreadMain authenticates with the Base64-encoded
' serial number, subscribes for callbacks, pushes station status and drains queued observations.
' When authentication is refused, it waits a delay that depends on the error code before trying
' again. The public wrappers each open a short-lived CoreClient on the shared callback
' InstanceContext and send the current auth token; on a NotAuthorized reply they re-authenticate
' once through the long-lived m_Client and retry. Any transport exception ends in Disconnect,
' which drops m_Client and sets m_Restart so the next loop pass builds a fresh client.
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility
Imports System.IO
Imports System.ServiceModel
Imports System.Threading

''' <summary>
''' Runs as a ThreadManager thread. Only ThreadMain performs the first authentication, subscribes,
''' and raises the two events, so every authorized wrapper answers NotAuthorized until that thread
''' has authenticated.
''' </summary>
Public Class CoreClientControl
    Inherits ThreadManager

    ''' <summary>
    ''' Passed as the timeout to the observation queue's Enqueue in the queuing overloads; the loop
    ''' itself is paced by a 10 ms shutdown wait and the WaitAny timeout, not by this value.
    ''' </summary>
    Private Const CORECLIENT_CONTROL_THREAD_SLEEP As Integer = 1000
    ''' <summary>
    ''' WaitTime used once the loop has taken its connected branch: if no event is signalled for
    ''' 8000 ms while connected, the thread re-sends the station status as a heartbeat.
    ''' </summary>
    Private Const RECONNECT_DELAY_VALIDATED_NACK As Integer = 8000
    ''' <summary>
    ''' Delay after a lost connection or a DatabaseError or ServerFault refusal; also the initial
    ''' WaitAny timeout before the first connected pass.
    ''' </summary>
    Private Const RECONNECT_DELAY_GENERAL_FAULT As Integer = 5000
    ''' <summary>
    ''' After a NotAuthorized refusal the next attempt waits 60000 ms, one minute.
    ''' </summary>
    Private Const RECONNECT_DELAY_NACK_BAD_AUTH_CODE As Integer = 60000
    ''' <summary>
    ''' After InvalidActivationKey the next attempt waits 24 * 60 * 1000 = 86,400,000 ms, a full
    ''' day.
    ''' </summary>
    Private Const RECONNECT_DELAY_NACK_BAD_ACTIVATION_CODE As Integer = 24 * 60 * 1000
    ''' <summary>
    ''' Milliseconds the connection stopwatch must exceed before the next authentication attempt.
    ''' ThreadMain sets it to 1 at start so the first attempt runs almost at once, and the refusal
    ''' analysis raises it.
    ''' </summary>
    Private Reconnect_DelayMS As Integer

    ''' <summary>
    ''' Endpoint configuration name given to every CoreClient built here. Restart can replace it,
    ''' but only clients built afterwards use the new name.
    ''' </summary>
    Private m_EndPoint As String
    ''' <summary>
    ''' Long-lived client used for authentication, Subscribe, status updates and log-off. It is
    ''' Nothing from a Disconnect until the next restart pass in ThreadMain, which is what turns
    ''' IsConnected False.
    ''' </summary>
    Private m_Client As CoreClient
    ''' <summary>
    ''' Holds the Base64 form produced by Base64Encode, or Nothing if encoding failed.
    ''' </summary>
    Private m_SerialNumber As String
    ''' <summary>
    ''' Latest authentication reply; its IsError decides IsAuth and IsConnected, and the object is
    ''' also the SyncLock target in IsAuth and IsReAuth.
    ''' </summary>
    Private m_AuthResponse As CoreAuthResponse
    ''' <summary>
    ''' Token sent with every authorized call; IsReAuth sets it from the reply and Disconnect clears
    ''' it.
    ''' </summary>
    Private m_AuthToken As String
    Private m_ModuleInstanceID As String
    ''' <summary>
    ''' Written by StoreLastError from the observation wrappers and IsReAuth; the TableMaster and
    ''' activity wrappers leave it unchanged.
    ''' </summary>
    Private m_LastErrorCode As ErrorCode
    Private m_LastErrorMessage As String
    ''' <summary>
    ''' Set once when ThreadMain starts.
    ''' </summary>
    Private m_connectTime As Date
    Private m_lastScrubTime As Date
    ''' <summary>
    ''' One shared object: SetStationStatus changes it in place from the caller's thread and
    ''' UpdateStationStatus sends it from the worker thread.
    ''' </summary>
    Private m_StationStatus As StationStatus
    ''' <summary>
    ''' Set by Restart and by every Disconnect; ThreadMain resets it after rebuilding m_Client.
    ''' </summary>
    Private m_Restart As ManualResetEvent
    ''' <summary>
    ''' Set by SetStationStatus and after a successful Subscribe; the connected branch resets it and
    ''' pushes the status.
    ''' </summary>
    Private m_NewStationStatus As ManualResetEvent
    Private m_NewTagStore As ManualResetEvent
    ''' <summary>
    ''' Receives observations moved off the queue while disconnected; it is flushed before the queue
    ''' once connected, and entries are acknowledged only after the server accepts them.
    ''' </summary>
    Private m_TagStore As TagObservationStore
    Private m_ObservationQueue As BlockingQueue(Of Observation)
    Private m_DeviceID As String
    ''' <summary>
    ''' A single InstanceContext shared by the long-lived client and every per-call client, so all
    ''' server callbacks reach the same CoreCallbackHandler.
    ''' </summary>
    Private m_ClientInstanceContext As InstanceContext

    ''' <summary>
    ''' Raised on the worker thread: False on each restart and on each lost connection, True after a
    ''' successful Subscribe.
    ''' </summary>
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    ''' <summary>
    ''' Raised on the worker thread after every authentication attempt, with the reply whether it
    ''' was accepted or not.
    ''' </summary>
    Public Event AuthenticationChanged As AuthenticationChangedDelegate

#Region "cstor"

    ''' <summary>
    ''' Bound of the observation queue; LogObservation refuses once it is full.
    ''' </summary>
    Private Const OBSERVATION_QUEUE_SIZE As Integer = 256

    ''' <summary>
    ''' EndPointName names the client endpoint in the application configuration; SerialNumber is
    ''' the station's activation key. Start begins connecting.
    ''' </summary>
    Public Sub New(EndPointName As String, SerialNumber As String)
        m_EndPoint = EndPointName
        ' Encoded once here so IsReAuth can pass the same string on every attempt.
        m_SerialNumber = Base64Encode(SerialNumber)
        ' Starting with an error reply keeps IsAuth False, so wrappers called before the first
        ' authentication return NotAuthorized without contacting the server.
        m_AuthResponse = New CoreAuthResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
        m_StationStatus = New StationStatus
        m_Restart = New ManualResetEvent(False)
        m_NewStationStatus = New ManualResetEvent(False)
        m_NewTagStore = New ManualResetEvent(False)
        m_TagStore = New TagObservationStore
        m_ObservationQueue = New BlockingQueue(Of Observation)(OBSERVATION_QUEUE_SIZE)
        m_ClientInstanceContext = New InstanceContext(New CoreCallbackHandler)
        ' Initial long-lived client; ThreadMain replaces it on every restart pass.
        m_Client = New CoreClient(m_ClientInstanceContext, m_EndPoint)
    End Sub

    ''' <summary>
    ''' Returns the Base64 of the UTF-8 bytes, for example "AB" becomes "QUI=". If encoding throws,
    ''' as it does for a Nothing input, the failure is logged and Nothing is returned.
    ''' </summary>
    Private Function Base64Encode(s As String) As String
        Dim rval As String = Nothing

        Try
            rval = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(s))
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Fault, "CoreClientControl: Base64Encode(s) Failed, Input={0} Err={1}", s, ex.Message)
        End Try

        Return rval
    End Function

    Public Shared Function GetCommonAppDataPath() As String
        ' A Static local, so the path is computed once per process and the cached value is
        ' returned on later calls.
        Static m_CommonAppDataPath As String = Nothing

        If (m_CommonAppDataPath Is Nothing) Then
            m_CommonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

            ' Trim removes invalid path characters only from the ends of the company and product
            ' names, not from their middle, before they are joined under the common
            ' application-data folder.
            m_CommonAppDataPath = Path.Combine(m_CommonAppDataPath, My.Application.Info.CompanyName.Trim(Path.GetInvalidPathChars))
            m_CommonAppDataPath = Path.Combine(m_CommonAppDataPath, My.Application.Info.ProductName.Trim(Path.GetInvalidPathChars))
        End If

        Return m_CommonAppDataPath
    End Function

    ''' <summary>
    ''' Only records the new settings and signals m_Restart. On its next pass the worker thread
    ''' disconnects, raises ConnectionStatusChanged(False), builds a new m_Client and reconnects
    ''' once the stopwatch passes the current Reconnect_DelayMS.
    ''' </summary>
    Public Sub Restart(EndPointName As String, SerialNumber As String)

        m_EndPoint = EndPointName
        m_SerialNumber = Base64Encode(SerialNumber)

        m_Restart.Set()
    End Sub

#End Region ' cstor

#Region "properties"

    ''' <summary>Is the client connected to the Core Server</summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            ' Needs both an open long-lived client and an accepted authentication reply, so either
            ' a Disconnect (m_Client Nothing) or a refused reply makes it False.
            Return (m_Client IsNot Nothing) AndAlso
                   (m_Client.State = CommunicationState.Opened) AndAlso
                   (m_AuthResponse IsNot Nothing) AndAlso
                   (Not m_AuthResponse.IsError)
        End Get
    End Property

    ''' <summary>Time since last connect</summary>
    Public ReadOnly Property UpTime As TimeSpan
        Get
            ' Measured from when ThreadMain started, not from the latest successful connect,
            ' because m_connectTime is set only there.
            Return (Date.Now - m_connectTime)
        End Get
    End Property


    ''' <summary>The last error code returned by the server</summary>
    Public ReadOnly Property LastErrorCode As ErrorCode
        Get
            Return m_LastErrorCode
        End Get
    End Property

    ''' <summary>The last error message returned by the server</summary>
    Public ReadOnly Property LastErrorMessage As String
        Get
            Return m_LastErrorMessage
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "CoreClientControl"
        End Get
    End Property

#End Region ' properties

#Region "core server wrappers"

#Region "core server - send observation"

    ''' <summary>Sends an observation to the Database</summary>
    ''' <param name="Obs">The observation to send</param>
    ''' <param name="reply">The Core's reply</param>
    ''' <returns>TRUE if observation ACKed, FALSE o/w</returns>
    Public Function LogObservation(Obs As Observation, ByRef reply As CoreResponse) As Boolean
        ' Clearing reply first lets the Nothing check after the Try detect that the exception path
        ' ran.
        reply = Nothing

        ' A fresh client for this call, sharing the callback InstanceContext; only
        ' re-authentication goes through m_Client.
        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try

            If (IsAuth()) Then
                reply = client.LogObservation(m_AuthToken, Obs)
                ' NotAuthorized may mean the token is no longer accepted. IsReAuth renews
                ' m_AuthToken on m_Client, then the call is retried exactly once and the second
                ' reply is kept whatever it says.
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.LogObservation(m_AuthToken, Obs)
                    End If
                End If

                client.Close()
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As Exception
            ' Abort tears this client down without a close handshake; Disconnect then drops
            ' m_Client and sets m_Restart so the worker reconnects.
            client.Abort()
            Disconnect()
        End Try

        ' Reached when the exception path ran, including a Nothing server reply whose ErrCode
        ' access throws; the ServerFault substitute means callers always receive a reply object.
        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, "Undefined General Response")
        End If

        ' Records the final reply, so LastErrorCode and LastErrorMessage reflect this call.
        StoreLastError(reply)
        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Returns as soon as a clone is queued; the worker thread sends it later, so True says nothing
    ''' about the server's answer. A full queue of 256 entries drops the observation, logs the count
    ''' and returns False.
    ''' </summary>
    Public Function LogObservation(Obs As Observation) As Boolean
        Dim retval As Boolean

        ' Enqueue the observation
        If (Not m_ObservationQueue.IsFull) Then
            m_ObservationQueue.Enqueue(Obs.Clone(), CORECLIENT_CONTROL_THREAD_SLEEP)
            retval = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Details, "LogObservation: Observation has been dropped!! Observation Queue is FULL. count=" & m_ObservationQueue.Count.ToString)
            retval = False
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Uses the same queue as LogObservation, so the worker delivers these through SendObservation,
    ''' which calls the server's LogObservation rather than LogScanObservation.
    ''' </summary>
    Public Function LogScanObservation(Obs As Observation) As Boolean
        Dim retval As Boolean

        ' Enqueue the observation
        If (Not m_ObservationQueue.IsFull) Then
            m_ObservationQueue.Enqueue(Obs.Clone(), CORECLIENT_CONTROL_THREAD_SLEEP)
            retval = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Details, "LogObservation: Observation has been dropped!! Observation Queue is FULL. count=" & m_ObservationQueue.Count.ToString)
            retval = False
        End If

        Return retval
    End Function

    ''' <summary>Sends a Scan observation to the Database</summary>
    ''' <param name="Obs">The observation to send</param>
    ''' <param name="reply">The Core's reply</param>
    ''' <returns>TRUE if observation ACKed, FALSE o/w</returns>
    Public Function LogScanObservation(Obs As Observation, ByRef reply As ScanObservationResponse) As Boolean
        ' Same per-call client, single re-authentication retry and ServerFault fallback as the
        ' synchronous LogObservation, with ScanObservationResponse replies.
        reply = Nothing

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try

            If (IsAuth()) Then
                reply = client.LogScanObservation(m_AuthToken, Obs)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.LogScanObservation(m_AuthToken, Obs)
                    End If
                End If

                client.Close()
            Else
                reply = New ScanObservationResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        If (reply Is Nothing) Then
            reply = New ScanObservationResponse(ErrorCode.ServerFault, "Undefined General Response")
        End If

        StoreLastError(reply)
        Return Not reply.IsError
    End Function

    ''' <summary>Sends a list of portal observations to the Database</summary>
    ''' <param name="ObsList">The observations to send</param>
    ''' <param name="reply">The Core's reply</param>
    ''' <returns>TRUE if observation ACKed, FALSE o/w</returns>
    Public Function LogPortalObservation(ObsList As Collections.Generic.List(Of Observation), ByRef reply As lstScanObservationResponse) As Boolean
        ' The whole list goes in one call, and a NotAuthorized reply re-sends the whole list once
        ' after re-authentication.
        reply = Nothing

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try

            If (IsAuth()) Then
                reply = client.LogPortalObservation(m_AuthToken, ObsList)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.LogPortalObservation(m_AuthToken, ObsList)
                    End If
                End If

                client.Close()
            Else
                reply = New lstScanObservationResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        If (reply Is Nothing) Then
            reply = New lstScanObservationResponse(ErrorCode.ServerFault, "Undefined General Response")
        End If

        StoreLastError(reply)
        Return Not reply.IsError
    End Function

    ''' <summary>Sends a deactivation observation to the Database</summary>
    ''' <param name="reply">The Core's reply</param>
    ''' <returns>TRUE if observation ACKed, FALSE o/w</returns>
    Public Function LogDeactivate(obs As Observation, ByRef reply As CoreResponse) As Boolean
        ' Sent synchronously on the caller's thread through SendObservation, bypassing the queue
        ' and m_TagStore; returns whether the server accepted it.
        Return SendObservation(obs, reply)
    End Function

#End Region ' core server - send observation

#Region "core server - send station"

    Public Function LogInitialization(Init As Observation, ByRef reply As CoreResponse) As Boolean
        Dim retval As Boolean

        Try
            ' Enqueue is called without the timeout used by the other queuing overloads. True only
            ' means the clone was queued, and an exception from the queue is logged and turned
            ' into False.
            If (Not m_ObservationQueue.IsFull) Then
                m_ObservationQueue.Enqueue(Init.Clone())
                retval = True
            Else
                AppLogger.LogMsgUncond(LogLevel.Details, "LogInitialization: Station Initialization has been dropped!! Observation Queue is FULL. count=" & m_ObservationQueue.Count.ToString)
                retval = False
            End If
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Details, "LogInitialization: EXCEPTION=" & ex.ToString)
            retval = False
        End Try

        Return retval
    End Function

#End Region ' core server - send station

#Region "core server - send/recv table master"

    ''' <summary>
    ''' Follows the per-call client and single-retry pattern, but none of the TableMaster wrappers
    ''' calls StoreLastError, so LastErrorCode and LastErrorMessage keep their previous values.
    ''' </summary>
    Public Function TableMaster_Insert(TblMstr As TableMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        reply = Nothing

        Try

            If (IsAuth()) Then
                reply = client.TableMaster_Insert(m_AuthToken, TblMstr)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.TableMaster_Insert(m_AuthToken, TblMstr)
                    End If
                End If

                client.Close()
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As System.Exception
            client.Abort()
            Disconnect()
        End Try

        ' Null implies a severe error
        If (reply Is Nothing) Then reply = New CoreResponse(ErrorCode.ServerFault, "Undefined General Response")

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' Same pattern as TableMaster_Insert; a failure leaves reply as ServerFault and returns False.
    ''' </summary>
    Public Function TableMaster_Update(TblMstr As TableMaster, ByRef reply As CoreResponse) As Boolean
        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        reply = Nothing

        Try

            If (IsAuth()) Then
                reply = client.TableMaster_Update(m_AuthToken, TblMstr)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.TableMaster_Update(m_AuthToken, TblMstr)
                    End If
                End If

                client.Close()
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As System.Exception
            client.Abort()
            Disconnect()
        End Try

        ' Null implies a severe error
        If (reply Is Nothing) Then reply = New CoreResponse(ErrorCode.ServerFault, "Undefined General Response")

        Return Not reply.IsError
    End Function

    ''' <summary>
    ''' On success the record comes back inside the CoreTableMasterResponse; on any failure reply
    ''' still exists and carries the error.
    ''' </summary>
    Public Function TableMaster_GetByRecordId(RecordId As Integer, ByRef reply As CoreTableMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        reply = Nothing

        Try

            If (IsAuth()) Then
                reply = client.TableMaster_GetByRecordId(m_AuthToken, RecordId)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.TableMaster_GetByRecordId(m_AuthToken, RecordId)
                    End If
                End If

                client.Close()
            Else
                reply = New CoreTableMasterResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As System.Exception
            client.Abort()
            Disconnect()
        End Try

        ' Null implies a severe error
        If (reply Is Nothing) Then reply = New CoreTableMasterResponse(ErrorCode.ServerFault, "Undefined General Response")

        Return Not reply.IsError
    End Function


    Public Function TableMaster_GetByTableName(TableName As String, ByRef reply As CoreTableMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        reply = Nothing

        Try

            If (IsAuth()) Then
                AppLogger.LogMsg(LogLevel.Details, "CoreClientControl.TableMaster_GetByTableName: BEFORE try call")
                reply = client.TableMaster_GetByTableName(m_AuthToken, TableName)
                ' Reads reply.ErrMsg, so a Nothing reply throws here and ends in the catch, giving
                ' a ServerFault reply.
                AppLogger.LogMsg(LogLevel.Details, "CoreClientControl.TableMaster_GetByTableName: AFTER call reply.ErrMsg=`{0}`", reply.ErrMsg)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.TableMaster_GetByTableName(m_AuthToken, TableName)
                    End If
                End If

                client.Close()
            Else
                reply = New CoreTableMasterResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As System.Exception
            client.Abort()
            Disconnect()
        End Try

        ' Null implies a severe error
        If (reply Is Nothing) Then reply = New CoreTableMasterResponse(ErrorCode.ServerFault, "Undefined General Response")

        Return Not reply.IsError
    End Function


    ''' <summary>
    ''' No filter is sent, only the token; the same single retry applies.
    ''' </summary>
    Public Function TableMaster_GetAll(ByRef reply As CoreTableMasterResponse) As Boolean
        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        reply = Nothing

        Try

            If (IsAuth()) Then
                reply = client.TableMaster_GetAll(m_AuthToken)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.TableMaster_GetAll(m_AuthToken)
                    End If
                End If

                client.Close()
            Else
                reply = New CoreTableMasterResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As System.Exception
            client.Abort()
            Disconnect()
        End Try

        ' Null implies a severe error
        If (reply Is Nothing) Then reply = New CoreTableMasterResponse(ErrorCode.ServerFault, "Undefined General Response")

        Return Not reply.IsError
    End Function

#End Region ' core server - send/recv table master

#Region "core server - get station activity"

    ''' <summary>
    ''' Calls the server's GetStationActivity with the station name; no row count is passed or
    ''' checked here.
    ''' </summary>
    Public Function GetStationActivity_Top200(Station As String, ByRef Reply As RFIDTagReadInfoResponse) As Boolean
        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Reply = Nothing

        Try

            If (IsAuth()) Then
                Reply = client.GetStationActivity(m_AuthToken, Station)
                If (Reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        Reply = client.GetStationActivity(m_AuthToken, Station)
                    End If
                End If

                client.Close()
            Else
                Reply = New RFIDTagReadInfoResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If

        Catch ex As System.Exception
            client.Abort()
            Disconnect()
        End Try

        ' Null implies a severe error
        If (Reply Is Nothing) Then Reply = New RFIDTagReadInfoResponse(ErrorCode.ServerFault, "Undefined General Response")

        Return Not Reply.IsError
    End Function

#End Region ' core server - get station activity

#Region "core server - set station status"

    ''' <summary>
    ''' Changes the shared status in place and signals. The worker sends it on its next connected
    ''' pass; a call made while disconnected is also covered, because a successful Subscribe sets
    ''' the same event.
    ''' </summary>
    Public Sub SetStationStatus(IsEnabled As Boolean, IsRunning As Boolean)
        m_StationStatus.IsEnabled = IsEnabled
        m_StationStatus.IsRunning = IsRunning
        m_NewStationStatus.Set()
    End Sub

#End Region ' core server - set station status

#End Region ' core server wrappers

#Region "thread main loop"

    Protected Overrides Sub ThreadMain()

        m_connectTime = Date.Now
        ' m_lastScrubTime starts ten seconds before the thread's start time.
        m_lastScrubTime = Date.Now.Subtract(TimeSpan.FromSeconds(10))
        ' m_TagStore.ClearAll runs each time this thread starts, before any observation is moved
        ' or sent.
        m_TagStore.ClearAll()

        ' WaitAny at the bottom of the loop returns early when any of these is set. The
        ' ManualResetEvents stay set until the loop resets them, so while disconnected a pending
        ' m_NewStationStatus makes WaitAny return at once and the loop cycles at the 10 ms
        ' shutdown-wait pace.
        Dim WaitList() As WaitHandle = {m_NewStationStatus,
                                        m_ObservationQueue.WaitDequeue,
                                        m_NewTagStore, m_Restart,
                                        ShutdownEvent}
        Dim ShutdownSignalled As Boolean = False
        ' Remembers that ConnectionStatusChanged(True) was raised, so False is raised once per
        ' lost connection rather than on every pass.
        Dim ConnectedSignalled As Boolean = False
        ' Used as the idle timeout until the first connected pass sets it to 8000 ms.
        Dim WaitTime As Integer = RECONNECT_DELAY_GENERAL_FAULT
        Dim ConnectionStopWatch As New Stopwatch
        ' Connect as soon as the thread is started
        Me.Reconnect_DelayMS = 1

        ' With Reconnect_DelayMS at 1, the first attempt runs on the first pass after more than 1
        ' ms has elapsed.
        ConnectionStopWatch.Start()

        Do

            Try
                ' This gives us a mini-Sleep stage
                If (ShutdownEvent.WaitOne(10, False)) Then

                    ' Ends the loop after this pass; the final Disconnect below then logs off.
                    ShutdownSignalled = True

                Else

                    ' Initiate reconnect
                    If (m_Restart.WaitOne(0, False)) Then
                        ' Disconnect sets m_Restart again, so the Reset must follow it or this
                        ' block would repeat on every pass.
                        Disconnect()
                        m_Restart.Reset()
                        RaiseEvent ConnectionStatusChanged(Me, False)
                        ' Apart from the constructor, this is the only place a long-lived client
                        ' is created, using the current m_EndPoint; the stopwatch restarts so the
                        ' attempt waits Reconnect_DelayMS from now.
                        m_Client = New CoreClient(m_ClientInstanceContext, m_EndPoint)
                        ConnectionStopWatch = System.Diagnostics.Stopwatch.StartNew
                    End If

                    ' Heartbeat:
                    '   Connect/Authenticate if we are not so already
                    If (Not IsConnected) Then
                        AppLogger.LogMsg(LogLevel.Details, "Running heartbeat")

                        ' Emit Connection Status change
                        If (ConnectedSignalled) Then

                            ' A successful Subscribe left the stopwatch stopped at zero, so on a
                            ' lost connection it is restarted here with the 5000 ms general delay.
                            Me.Reconnect_DelayMS = RECONNECT_DELAY_GENERAL_FAULT
                            ConnectionStopWatch = System.Diagnostics.Stopwatch.StartNew
                            RaiseEvent ConnectionStatusChanged(Me, False)
                            ConnectedSignalled = False

                        End If

                        'Attempt a connect if reconnect ms delay has passed
                        If (ConnectionStopWatch.ElapsedMilliseconds > Reconnect_DelayMS) Then

                            AppLogger.LogMsg(LogLevel.Details, "Reconnect wait period of: {0} has elapsed-- stopping reconnect timer and attempting to connect to server", Reconnect_DelayMS.ToString)
                            ' Reset stops and zeroes the stopwatch; every branch below restarts it
                            ' except a successful Subscribe, which leaves it stopped until the
                            ' connection is lost.
                            ConnectionStopWatch.Reset()
                            ' A refusing reply is analysed below; only a call that got no reply
                            ' (IsReAuth disconnected, dropping m_Client) fails here.
                            If (Not IsReAuth()) AndAlso m_Client Is Nothing Then
                                ' IsReAuth always runs first. This branch is taken only when it
                                ' threw and Disconnect cleared m_Client; Disconnect also set
                                ' m_Restart, so the next pass builds a new client.
                                AppLogger.LogMsg(LogLevel.Details, "Could not establish Authentication with endpoint : error=`{0}`", m_AuthResponse.ErrMsg)
                                ConnectionStopWatch = System.Diagnostics.Stopwatch.StartNew
                                ' Signal on authentication change
                                RaiseEvent AuthenticationChanged(Me, m_AuthResponse)

                            Else
                                AppLogger.LogMsg(LogLevel.Details, "Connection Initialization Good")
                                ' Signal on authentication change
                                RaiseEvent AuthenticationChanged(Me, m_AuthResponse)
                                ' We think we are connected, but we need to validate

                                ' Analyze the reply
                                If (m_AuthResponse.IsError) Then
                                    ' For example, a NotAuthorized reply sets 60000, so the next
                                    ' attempt comes on the first pass after 60000 ms. Codes not
                                    ' listed, including InvalidStationNumber, keep whatever delay
                                    ' was already set.
                                    Select Case m_AuthResponse.ErrCode

                                        ' Severe errors that will most likely not become 
                                        ' clear on Reconnect
                                        Case ErrorCode.NotAuthorized
                                            Reconnect_DelayMS = RECONNECT_DELAY_NACK_BAD_AUTH_CODE
                                        Case ErrorCode.InvalidActivationKey
                                            Reconnect_DelayMS = RECONNECT_DELAY_NACK_BAD_ACTIVATION_CODE
                                        Case ErrorCode.DatabaseError
                                            Reconnect_DelayMS = RECONNECT_DELAY_GENERAL_FAULT
                                        Case ErrorCode.ServerFault
                                            Reconnect_DelayMS = RECONNECT_DELAY_GENERAL_FAULT
                                        Case ErrorCode.InvalidStationNumber
                                            ' Ok, our API should not have an invalid station
                                    End Select

                                    ConnectionStopWatch = System.Diagnostics.Stopwatch.StartNew

                                Else
                                    ' A failed Subscribe calls Disconnect, which sets m_Restart,
                                    ' so a new m_Client is built before the delayed retry.
                                    If (Not Subscribe()) Then
                                        ' Bummer, AKA -- failed connect
                                        ConnectionStopWatch = System.Diagnostics.Stopwatch.StartNew
                                    Else
                                        ' Setting m_NewStationStatus makes the first connected
                                        ' pass push the station status.
                                        ConnectedSignalled = True
                                        ' Reset all state machine states to retest
                                        m_NewStationStatus.Set()
                                        RaiseEvent ConnectionStatusChanged(Me, True)
                                    End If
                                End If 'm_AuthResponse isError

                            End If ' IsReAuth()

                        End If ' Time to reconnect

                        ' While disconnected, one observation per pass moves from the bounded
                        ' queue into m_TagStore, which keeps room in the queue for new
                        ' observations.
                        If Not (m_ObservationQueue.IsEmpty) Then
                            AppLogger.LogMsg(LogLevel.Details, "CoreClientControl: m_ObservationQueue is NOT empty -- Enqueueing New Observation into TagObservationsStore")

                            m_TagStore.Enqueue(m_ObservationQueue.Dequeue())
                        End If

                    Else

                        ' Update StationStatus if necessary
                        If (m_NewStationStatus.WaitOne(0, False)) Then
                            ' Reset before sending, so a SetStationStatus arriving during the send
                            ' sets the event again and is pushed on a later pass.
                            m_NewStationStatus.Reset()
                            UpdateStationStatus()
                        End If

                        ' Stays 8000 ms from now on, including later disconnected periods.
                        WaitTime = RECONNECT_DELAY_VALIDATED_NACK

                        ' Flush the stored observations
                        If (Not m_TagStore.IsEmpty()) Then
                            Dim CommitCnt As Integer
                            Dim SendObs As Observation
                            Dim SendReply As CoreResponse

                            ' Up to eight stored entries per pass. EntriesAvailable hands back an
                            ' observation and a count, and Acknowledge receives that count only
                            ' after the server accepted the send, so a failed send leaves the
                            ' entry for a later pass.
                            For i = 0 To 7
                                AppLogger.LogMsg(LogLevel.Details, "Distributing observation to TagStore.AckNack, self data structure starts: m_TagStore.EntriesAvailable state to committed")
                                CommitCnt = 0
                                SendObs = Nothing
                                SendReply = Nothing
                                If (m_TagStore.EntriesAvailable(CommitCnt, SendObs)) Then
                                    SendObservation(SendObs, SendReply)
                                    If (SendReply IsNot Nothing) AndAlso (Not SendReply.IsError) Then
                                        m_TagStore.Acknowledge(CommitCnt)
                                    End If
                                End If
                            Next
                        End If

                        ' The queue is served only once m_TagStore is empty. Peek followed by
                        ' Dequeue-on-success keeps a rejected observation at the head, to be
                        ' retried on the next pass.
                        If (m_TagStore.IsEmpty()) AndAlso (Not m_ObservationQueue.IsEmpty) Then

                            Dim obss As CoreResponse = Nothing
                            Dim tmpObs As Observation = m_ObservationQueue.Peek

                            SendObservation(tmpObs, obss)
                            If (Not obss Is Nothing) AndAlso (Not obss.IsError) Then
                                m_ObservationQueue.Dequeue()
                            End If

                        End If
                    End If

                    '"WaitList" idles till one of these events triggers or wait time expires - below.
                    If (WaitHandle.WaitAny(WaitList, WaitTime, False) = WaitHandle.WaitTimeout) AndAlso (IsConnected) Then
                        UpdateStationStatus()
                    End If

                End If ' Exit

            Catch ex As Exception
                ' Each pass has its own catch, so an exception is logged and the loop continues
                ' until shutdown.
                AppLogger.LogMsg(LogLevel.Error, "CoreClientControl.ThreadMain: EXCEPTION thrown ex={0}", ex)
            End Try

        Loop Until ShutdownSignalled

        ' Unsubscribes and logs off if still connected, then releases the client.
        Disconnect()
    End Sub

#End Region ' thread main loop

#Region "Private Methods - Client"

    ''' <summary>
    ''' Reads the stored reply under the lock without contacting the server; True only while the
    ''' latest authentication reply is not an error.
    ''' </summary>
    Private Function IsAuth() As Boolean
        Dim reply As CoreAuthResponse

        SyncLock m_AuthResponse
            reply = m_AuthResponse
        End SyncLock

        Return (reply IsNot Nothing) AndAlso (Not reply.IsError)
    End Function

    ''' <summary>
    ''' Copies code and message from any CoreMessage reply, overwriting the previous values.
    ''' </summary>
    Private Sub StoreLastError(inputMessage As CoreMessage)

        m_LastErrorCode = inputMessage.ErrCode
        m_LastErrorMessage = inputMessage.ErrMsg

    End Sub

    ''' <summary>
    ''' Subscribes on the long-lived client; an exception disconnects and returns False, which
    ''' ThreadMain treats as a failed connect.
    ''' </summary>
    Private Function Subscribe() As Boolean
        Try
            m_Client.Subscribe()
            Return True
        Catch ex As Exception
            Disconnect()
        End Try

        Return False
    End Function

    Private Sub Disconnect()

        Try
            If Not (m_Client Is Nothing) Then
                If (m_Client.State <> CommunicationState.Faulted) Then
                    ' The log-off is sent only for an authenticated session, and it runs before
                    ' m_AuthToken is cleared below.
                    If (IsConnected) Then
                        m_Client.Unsubscribe()
                        m_Client.StationLogOff(m_AuthToken)
                    End If

                    m_Client.Close()
                Else
                    ' A faulted channel is aborted rather than closed.
                    m_Client.Abort()
                End If
            End If
        Catch ex As Exception
            m_Client.Abort()
        Finally
            ' We need to make sure that m_Client is being destroyed
            m_Client = Nothing
        End Try

        m_AuthToken = Nothing

        ' Tells the worker thread to rebuild m_Client; wrapper methods on other threads reach this
        ' too, through their catch blocks.
        m_Restart.Set()

    End Sub

    Private Function IsReAuth() As Boolean
        Dim retval As Boolean = False

        Try
            SyncLock m_AuthResponse
                ' Authenticates on the long-lived client; if m_Client is Nothing this throws and
                ' takes the catch path.
                m_AuthResponse = m_Client.AuthenticateStation(m_SerialNumber)
                retval = Not m_AuthResponse.IsError
                m_AuthToken = m_AuthResponse.AuthToken
                StoreLastError(m_AuthResponse)
                AppLogger.LogMsg(LogLevel.Details, "Connect/AuthenticateStation() Reply isError={0} ErrMsg={1}", m_AuthResponse.IsError.ToString, m_AuthResponse.ErrMsg)
            End SyncLock
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Fault, "AuthenticateStation() EXCEPTION thrown ex={0}", ex.ToString)
            ' The NoResponse code is written onto the existing reply object, and Disconnect then
            ' clears m_Client, so IsConnected is False and ThreadMain takes the branch that raises
            ' AuthenticationChanged.
            m_AuthResponse.ErrCode = ErrorCode.NoResponse
            Disconnect()
        End Try

        Return retval
    End Function

#End Region ' Private Methods - Client

#Region "Private Methods - Core Server, private wrappers"

#Region "Core Server Private Wrappers - send"

    Private Sub UpdateStationStatus()

        Try
            If (IsAuth()) Then
                Dim reply As CoreResponse

                ' Uses the long-lived m_Client rather than a per-call client; apart from the
                ' NotAuthorized retry, the reply is not examined.
                reply = m_Client.SetStationStatus(m_AuthToken, m_StationStatus)

                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = m_Client.SetStationStatus(m_AuthToken, m_StationStatus)
                    End If
                End If
            End If
        Catch ex As System.Exception
            ' Any exception disconnects, so ThreadMain rebuilds the client and re-authenticates
            ' after the general delay.
            AppLogger.LogMsg(LogLevel.Fault, "CoreClientControl: SetStationStatus has gotten an exception! Failed to log data -- ex=")
            Disconnect()
        End Try

    End Sub


    ''' <summary>
    ''' Used by the worker thread and LogDeactivate. It follows the same pattern as the public
    ''' LogObservation: a per-call client, one re-authentication retry, a ServerFault substitute for
    ''' a missing reply, and the last error recorded.
    ''' </summary>
    Private Function SendObservation(p As Observation, ByRef reply As CoreResponse) As Boolean
        reply = Nothing

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try
            If (IsAuth()) Then
                reply = client.LogObservation(m_AuthToken, p)
                If (reply.ErrCode = ErrorCode.NotAuthorized) Then
                    If (IsReAuth()) Then
                        reply = client.LogObservation(m_AuthToken, p)
                    End If
                End If

                client.Close()
            Else
                reply = New CoreResponse(ErrorCode.NotAuthorized, "Station Not Authorized")
            End If
        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        If (reply Is Nothing) Then
            reply = New CoreResponse(ErrorCode.ServerFault, "Undefined General Response")
        End If

        StoreLastError(reply)
        Return Not reply.IsError

    End Function

#End Region ' Core Server Private Wrappers - send

#Region "Core Server Private Wrappers - get"


    ''' <summary>
    ''' Both returns the station and assigns it to the ByRef argument; there is no re-authentication
    ''' retry, and the result is Nothing when not authenticated or when the call fails.
    ''' </summary>
    Public Function GetStationByAuth(ByRef Station As StationMaster) As StationMaster
        Station = Nothing

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try
            If (IsAuth()) Then
                Station = client.GetStationByAuth(m_AuthToken)
                client.Close()
            End If

        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        Return Station
    End Function

    ''' <summary>
    ''' Gated only by IsAuth; no token is passed to this server call. Returns Nothing when not
    ''' authenticated or on failure.
    ''' </summary>
    Public Function GetAntennaListByStation(StationName As String) As List(Of AntennaMaster)
        Dim AntennaList As List(Of AntennaMaster) = Nothing

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try
            If (IsAuth()) Then
                AntennaList = client.GetAntennaListByStation(StationName)
                client.Close()
            End If

        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        Return AntennaList
    End Function

#End Region

#Region "Core Server Private Wrappers - tag type"

    ''' <summary>
    ''' Returns Nothing when not authenticated or when the call throws; no re-authentication retry.
    ''' </summary>
    Public Function GetTagTypeByID(TagTypeID As Integer) As String
        Dim TagType As String = Nothing

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try
            If (IsAuth()) Then
                TagType = client.GetTagTypeByID(TagTypeID)

                client.Close()
            End If

        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        Return TagType
    End Function

#End Region ' Core Server Private Wrappers - tag type

#End Region ' Core Server Private Wrappers

#Region "Core Server Control Utility Functions"
    ''' <summary>
    ''' False when not authenticated or when the call throws; otherwise the server's own result is
    ''' returned.
    ''' </summary>
    Public Function UpdateAntenna(AntMaster As AntennaMaster) As Boolean
        Dim rval As Boolean = False

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try
            If (IsAuth()) Then
                rval = client.UpdateAntenna(AntMaster)
                client.Close()
            End If

        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        Return rval
    End Function

    ''' <summary>
    ''' Calls the server's UpdateStationPort with the station record; returns False when not
    ''' authenticated or on failure.
    ''' </summary>
    Public Function UpdateStation(StnMaster As StationMaster) As Boolean
        Dim rval As Boolean = False

        Dim client As CoreClient = New CoreClient(m_ClientInstanceContext, m_EndPoint)
        Try
            If (IsAuth()) Then
                rval = client.UpdateStationPort(StnMaster)
                client.Close()
            End If

        Catch ex As Exception
            client.Abort()
            Disconnect()
        End Try

        Return rval
    End Function

#End Region ' Core Server Control Utility Functions

    ''' <summary>
    ''' Handlers run on the worker thread that raises AuthenticationChanged.
    ''' </summary>
    Public Delegate Sub AuthenticationChangedDelegate(sender As Object, AuthRsp As CoreAuthResponse)
    ''' <summary>
    ''' Handlers run on the worker thread; IsConnected is True only after a successful Subscribe.
    ''' </summary>
    Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)

End Class
