Imports RenleTro
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Discovery
Imports System.ServiceProcess

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class SvcMain
    Inherits System.ServiceProcess.ServiceBase

    Public Const EVENTLOGGER_SOURCE As String = "CabinetTrack.MelronorCore"
    Public Const EVENTLOGGER_LOGNAME As String = "CabinetTrack"

    Protected mSysMgr As SystemManager
    Protected mCoreEmbeddedHost As ServiceHost
    Protected mCoreHost As ServiceHost
    Protected mCoreUIHost As ServiceHost


#Region " Windows FormsDesigner generated code "

    ' Required by the Windows FormsDesigner
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the FormsDesigner
    ' It can be modified using the FormsDesigner.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        Me.ServiceName = "CabinetTrack Core Service"
    End Sub

#End Region

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' If the build has expired, the service returns here without opening any host, starting
        ' the system manager or logging anything.
        If GlobalFunctions.BuildExpired() Then
            Return
        End If

        Try
            AppLogger.LogMsgUncond(LogLevel.Info, "Starting CabinetTrack Core Service")
            ' The first message above goes to whatever loggers existed before this point. From
            ' here on, only the Windows event log logger receives messages.
            InitializeLogging(LogLevel.Info)

            AppLogger.LogMsgUncond(LogLevel.Info, "CabinetTrack Core Service Version {1}", My.Application.Info.Title, My.Application.Info.Version.ToString)

            ' No base addresses are given here, so WCF takes each host's addresses and endpoints
            ' from the application configuration for that service type.
            mCoreHost = New ServiceHost(GetType(CabineTrackCoreService), New Uri() {})
            mCoreEmbeddedHost = New ServiceHost(GetType(CabineTrackCoreServiceEmbedded), New Uri() {})
            mCoreUIHost = New ServiceHost(GetType(CabineTrackCoreUIService), New Uri() {})


            'Discovery:
            mCoreHost.Description.Behaviors.Add(New ServiceDiscoveryBehavior())
            ' The discovery behavior and the UDP discovery endpoint must be added before Open, so
            ' that the host answers WS-Discovery probes on the local network.
            AddDiscoveryEndpoint(mCoreHost)
            'open the service host
            mCoreHost.Open()

            'Discovery:
            mCoreEmbeddedHost.Description.Behaviors.Add(New ServiceDiscoveryBehavior())
            AddDiscoveryEndpoint(mCoreEmbeddedHost)
            'open the service host
            mCoreEmbeddedHost.Open()

            ' No discovery is added to the UI host, so its clients must already know its address.
            mCoreUIHost.Open()

            ' The system manager starts only after all three hosts have opened. If any step
            ' throws, the error is logged and rethrown, so the service fails to start.
            mSysMgr = New SystemManager
            mSysMgr.Start()

        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Danger, "ERROR: {0}", ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds the UDP discovery endpoint where the runtime has one; Mono's WCF throws here, and the
    ''' host then opens without discovery.
    ''' </summary>
    Private Shared Sub AddDiscoveryEndpoint(Host As ServiceHost)
        Try
            Host.AddServiceEndpoint(New UdpDiscoveryEndpoint())
        Catch ex As Exception
            AppLogger.LogMsgUncond(LogLevel.Warn, "No discovery endpoint: {0}", ex.Message)
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        ' The hosts are closed before the manager threads stop, so no service call arrives while
        ' the system manager is shutting down. An expired build opened none of them.
        mCoreHost?.Close()
        mCoreEmbeddedHost?.Close()
        mCoreUIHost?.Close()
        ThreadManager.ShutdownThreads(5000, mSysMgr)
    End Sub

    ''' <summary>
    ''' This replaces every logger with one event log logger at the given level.
    ''' </summary>
    Friend Shared Function InitializeLogging(ByVal LogLvl As RenleTro.Logger.LogLevel) As Boolean
        AppLogger.Clear()
        AppLogger.Add(New WindowsEventLogLogger(LogLvl, EVENTLOGGER_SOURCE, EVENTLOGGER_LOGNAME))

        Return True
    End Function

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            'Clean up any resources being used.
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If

        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun As System.ServiceProcess.ServiceBase()

        ServicesToRun = New System.ServiceProcess.ServiceBase() {New SvcMain}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

End Class
