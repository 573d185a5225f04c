' Keeps a duplex subscription to the core UI service alive on a background loop and forwards a few
' queries while connected. ThreadMain runs the cycle: it polls for shutdown, rebuilds the
' CoreUIClient when mReconnectEvent is set, calls Subscribe while the client is not open and sends
' GetVersion when an idle wait times out. DisconnectFromService both tears down mCore and sets
' mReconnectEvent, so every teardown brings a rebuild on the next pass.
Imports RenleTro.Threading
Imports RenleTro.Logger
Imports System.ServiceModel
Imports System.Threading
Imports System.Runtime.CompilerServices

Public Class CoreUIClientControl
    Inherits ThreadManager

    Public Delegate Sub ConnectionStatusChangedDelegate(sender As Object, IsConnected As Boolean)

    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate

    ''' <summary>
    ''' This is only a default; the constructor always overwrites it with the endpoint configuration
    ''' name passed in.
    ''' </summary>
    Private pEndpointName As String = "NetTcpBinding_ICoreUIService"

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Core Client - UI Connect"
        End Get
    End Property

    ''' <summary>
    ''' This is the minimum number of milliseconds on ConnectWatch before a subscribe attempt.
    ''' ThreadMain sets it to 1, so an attempt is made on the first pass that finds the client
    ''' closed.
    ''' </summary>
    Private pConnectTimer As Int32 = DISCONNECT_TIME

    Const CONNECT_TIME As Int32 = 15000

    Const DISCONNECT_TIME As Int32 = 5000

    Const LAST_ACTION_TIME As Int32 = 3600000 ' one hour
    Const HOST_STATION_ACTION_TIME As Int32 = 86400000 ' one day

    ''' <summary>
    ''' Used to get things going whenever
    ''' the reconnect function has reinitialized,
    ''' or the connection has graciously been re-established
    ''' between the client and server.
    ''' </summary>
    Private mReconnectEvent As ManualResetEvent = New ManualResetEvent(False)

    Private mResetEvent As ManualResetEvent

    Private mHostStationResetEvent As ManualResetEvent

    Private mInstanceContext As InstanceContext

    Private mBaseAddress As Uri

    Private mCore As CoreUIClient
    Private mEndpointName As String

    Private pHostStation As StationMaster

    Private mErrCode As ErrorCode = ErrorCode.Success

    Private mErrMsg As String = ""

    Public ReadOnly Property IsConnected As Boolean
        Get
            ' A newly built client stays in the Created state until its first call opens it. So
            ' this is False until Subscribe succeeds, and also after DisconnectFromService sets
            ' mCore to Nothing.
            Return (mCore IsNot Nothing) AndAlso mCore.State = CommunicationState.Opened
        End Get
    End Property

#Region " Last Routine Event Data"

    Private pLastAction As DateTime

    Private pHostStationLastEvent As DateTime

#End Region

    Public Sub New(EndPointName As String)
        pEndpointName = EndPointName
        mResetEvent = New ManualResetEvent(False)
        mHostStationResetEvent = New ManualResetEvent(False)
        mInstanceContext = New InstanceContext(New CoreUICallbackHandler)
        mCore = New CoreUIClient(mInstanceContext, pEndpointName)
    End Sub

    Protected Sub Connect()

    End Sub

    Public Function GetAllStations() As Generic.List(Of StationInfo)
        Try
            If Me.IsConnected Then
                Return mCore.GetAllStations
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "GetAllStations: {0}", ex)
        End Try
        ' The not-connected case and a failed call both end here with an empty list, the same
        ' result a service with no stations gives.
        Return New Generic.List(Of StationInfo)
    End Function

    Public Sub UpdateStationList()
        Try
            If Me.IsConnected Then
                mCore.UpdateStationList()
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "UpdateStationList: {0}", ex)
        End Try
    End Sub

    Public Function GetServiceStatuses() As Generic.List(Of ServiceStatus)
        Try
            If Me.IsConnected Then
                Return mCore.GetServiceStatuses()
            End If
        Catch ex As Exception

        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Used to control the subscription process
    ''' to the core service based upon a timed event
    ''' schedule.  Connections are maintained via
    ''' a client sent message that checks the state
    ''' of the connection between the two sides.
    ''' </summary>
    Protected Overrides Sub ThreadMain()

        pLastAction = DateTime.Now
        pHostStationLastEvent = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))

        ' Any of the three handles ends the timed wait early. The WaitAny result is compared only
        ' with WaitTimeout, so a signal just starts the next pass, where shutdown and reconnect
        ' are checked.
        Dim WaitHandles As WaitHandle() = New WaitHandle() {mHostStationResetEvent, mReconnectEvent, MyBase.ShutdownEvent}
        Dim IsShutdown As Boolean = False
        Dim WasConnected As Boolean = False
        Dim WaitTime As Int32 = DISCONNECT_TIME
        Dim ConnectWatch As New Stopwatch

        pConnectTimer = 1
        ConnectWatch.Start()

        Do
            Try
                If MyBase.ShutdownEvent.WaitOne(100, False) Then
                    IsShutdown = True
                Else
                    If mReconnectEvent.WaitOne(0, False) Then
                        DisconnectFromService()
                        ' The Reset must come after DisconnectFromService, which sets this same
                        ' event; in the other order the event would stay set and the next pass
                        ' would rebuild the client again.
                        mReconnectEvent.Reset()
                        RaiseEvent ConnectionStatusChanged(Me, False)
                        mCore = New CoreUIClient(mInstanceContext, pEndpointName)
                        ConnectWatch = Stopwatch.StartNew()
                    End If

                    If Not Me.IsConnected Then
                        If WasConnected Then
                            ConnectWatch = Stopwatch.StartNew()
                            RaiseEvent ConnectionStatusChanged(Me, False)
                            WasConnected = False
                        End If
                        If ConnectWatch.ElapsedMilliseconds > pConnectTimer Then
                            ConnectWatch.Reset()
                            ' On failure ReconnectToService has already torn down mCore and set
                            ' mReconnectEvent, so the next pass builds a fresh client before it
                            ' retries.
                            If Not ReconnectToService() Then
                                ConnectWatch = Stopwatch.StartNew()
                            Else
                                WasConnected = True
                                RaiseEvent ConnectionStatusChanged(Me, True)
                            End If
                        End If
                    Else
                        ' Once connected, idle waits grow to CONNECT_TIME, 15000 ms, which sets
                        ' the keepalive interval.
                        WaitTime = CONNECT_TIME
                    End If

                    ' A fault raised by GetVersion is caught and logged below; the channel then
                    ' reads as not connected, and the next pass reports that and retries.
                    If WaitHandle.WaitAny(WaitHandles, WaitTime, False) = WaitHandle.WaitTimeout AndAlso Me.IsConnected Then
                        mCore.GetVersion()
                    End If
                End If
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Error, "Error in the core UI client thread: {0}", ex)
            End Try
        Loop While Not IsShutdown

        DisconnectFromService()

    End Sub

    Private Function ReconnectToService() As Boolean
        Try
            ' The first call on a new client opens its channel, so Subscribe is also the connect
            ' step.
            mCore.Subscribe()
            Return True
        Catch ex As Exception
            DisconnectFromService()
        End Try
        Return False
    End Function

    Private Sub DisconnectFromService()
        Try
            If mCore IsNot Nothing Then
                ' A faulted channel cannot be closed or used for Unsubscribe, so it is only
                ' aborted.
                If mCore.State <> CommunicationState.Faulted Then
                    If Me.IsConnected Then
                        mCore.Unsubscribe()
                    End If
                    ' mCore is declared as CoreUIClient, so this runs its shadowing Close, which
                    ' aborts and pauses instead of doing the base close handshake.
                    mCore.Close()
                Else
                    mCore.Abort()
                End If
            End If
        Catch ex As Exception
            mCore.Abort()
        Finally
            mCore = Nothing
        End Try
        ' Signalling here makes ThreadMain rebuild the client on its next pass after any teardown,
        ' including the one from a failed subscribe.
        mReconnectEvent.Set()
    End Sub

End Class
