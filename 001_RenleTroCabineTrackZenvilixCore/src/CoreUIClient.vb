' Duplex WCF proxy for the core UI service, used by CoreUIClientControl. Each operation passes its
' arguments to the channel and returns the channel's result unchanged, so service faults and
' communication exceptions reach the caller. Calls the server starts go to the callback object in
' the InstanceContext given to every constructor. Close is replaced, so a session ends with an
' abort rather than the close handshake.
Imports System.ServiceModel

Public Class CoreUIClient
    Inherits DuplexClientBase(Of ICoreUIService)
    Implements ICoreUIService

    ''' <summary>
    ''' Mono's net.tcp duplex channel never completes the close handshake and Close waits out a
    ''' full minute before it throws, so the session is ended by aborting the channel. Mono's
    ''' listener drops a connection that it accepts while it is still closing the aborted one's
    ''' server side, so the next call waits until that is done.
    ''' </summary>
    Public Shadows Sub Close()
        ' Close shadows rather than overrides, so only a call made through a CoreUIClient
        ' reference comes here; a call through a base-type or ICommunicationObject reference still
        ' runs the base Close.
        Abort()
        ' The pause blocks the calling thread, so each teardown in
        ' CoreUIClientControl.DisconnectFromService takes at least 150 ms.
        System.Threading.Thread.Sleep(150)
    End Sub

    ''' <summary>
    ''' The InstanceContext wraps the object that receives server callbacks; CoreUIClientControl
    ''' passes one holding a CoreUICallbackHandler and reuses it for every client it rebuilds.
    ''' </summary>
    Public Sub New(ByVal callbackInstance As InstanceContext)
        MyBase.New(callbackInstance)
    End Sub

    Public Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String)
        MyBase.New(callbackInstance, endpointConfigurationName)
    End Sub

    Public Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal callbackInstance As InstanceContext, ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Binding and address are given in code, so no endpoint configuration is looked up.
    ''' </summary>
    Public Sub New(ByVal callbackInstance As InstanceContext, ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)
    End Sub

    ''' <summary>
    ''' CoreUIClientControl makes this the first call on each new client, which opens the channel,
    ''' and it treats a call that does not throw as a connection.
    ''' </summary>
    Public Sub Subscribe() Implements ICoreUIService.Subscribe
        MyBase.Channel.Subscribe()
    End Sub

    Public Sub Unsubscribe() Implements ICoreUIService.Unsubscribe
        MyBase.Channel.Unsubscribe()
    End Sub

    Public Function DeleteStation(ByVal LineNumber As String) As Boolean Implements ICoreUIService.DeleteStation
        Return MyBase.Channel.DeleteStation(LineNumber)
    End Function

    Public Function GetAllStations() As Generic.List(Of StationInfo) Implements ICoreUIService.GetAllStations
        Return MyBase.Channel.GetAllStations()
    End Function

    Public Function GetServiceStatuses() As Generic.List(Of ServiceStatus) Implements ICoreUIService.GetServiceStatuses
        Return MyBase.Channel.GetServiceStatuses()
    End Function

    Public Function GetStationList() As Generic.List(Of StationMaster) Implements ICoreUIService.GetStationList
        Return MyBase.Channel.GetStationList()
    End Function

    ''' <summary>
    ''' CoreUIClientControl also calls this as a keepalive, to make a dead channel fail while the
    ''' loop is idle.
    ''' </summary>
    Public Function GetVersion() As String Implements ICoreUIService.GetVersion
        Return MyBase.Channel.GetVersion()
    End Function

    Public Function InsertStation(ByVal StnMaster As StationMaster) As Boolean Implements ICoreUIService.InsertStation
        Return MyBase.Channel.InsertStation(StnMaster)
    End Function

    Public Function UpdateStation(ByVal StnMaster As StationMaster) As Boolean Implements ICoreUIService.UpdateStation
        Return MyBase.Channel.UpdateStation(StnMaster)
    End Function

    Public Function UpdateStationList() As Boolean Implements ICoreUIService.UpdateStationList
        Return MyBase.Channel.UpdateStationList()
    End Function

    Public Function GetAntennaMasterList(ByVal StationName As String) As Generic.List(Of AntennaMaster) Implements ICoreUIService.GetAntennaMasterList
        Return MyBase.Channel.GetAntennaMasterList(StationName)
    End Function

    Public Function GetAntennaMasterByStationAndAntID(ByVal StationName As String, ByVal AntID As Int32) As AntennaMaster Implements ICoreUIService.GetAntennaMasterByStationAndAntID
        Return MyBase.Channel.GetAntennaMasterByStationAndAntID(StationName, AntID)
    End Function

    Public Function UpdateAntennaMaster(ByVal AntMstr As AntennaMaster) As Boolean Implements ICoreUIService.UpdateAntennaMaster
        Return MyBase.Channel.UpdateAntennaMaster(AntMstr)
    End Function

    Public Function InsertAntennaMaster(ByVal AntMstr As AntennaMaster) As Boolean Implements ICoreUIService.InsertAntennaMaster
        Return MyBase.Channel.InsertAntennaMaster(AntMstr)
    End Function

    Public Function DeleteAntennaMaster(ByVal StnName As String, ByVal AntId As Int32) As Boolean Implements ICoreUIService.DeleteAntennaMaster
        Return MyBase.Channel.DeleteAntennaMaster(StnName, AntId)
    End Function

End Class
