' Supplies the client side of the core service. CoreClient is a duplex WCF proxy: each
' ICoreService member passes its arguments to the base class's Channel and returns the reply
' unchanged. CoreCallbackHandler receives RFIDTagRead calls and re-raises them as a shared event.
' A caller wraps a callback object in an InstanceContext, passes it to a CoreClient constructor,
' makes its calls, and ends with Close. Most operations take an auth token string, and
' CoreAuthResponse carries a token back from AuthenticateStation.
Imports System.ServiceModel

Public Class CoreClient

    Inherits System.ServiceModel.DuplexClientBase(Of RenleTro.CabineTrack.Zenvilix.Core.ICoreService)
    Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService

    ''' <summary>
    ''' Mono's net.tcp duplex channel never completes the close handshake and Close waits out a
    ''' full minute before it throws, so the session is ended by aborting the channel. Mono's
    ''' listener drops a connection that it accepts while it is still closing the aborted one's
    ''' server side, so the next call waits until that is done.
    ''' </summary>
    Public Shadows Sub Close()
        ' Close is Shadows, not Overrides, so calling Close through a ClientBase or
        ' ICommunicationObject reference runs the base Close instead of this one. After Abort the
        ' proxy cannot be reopened, so further calls need a new CoreClient.
        Abort()
        ' The fixed 150 ms pause blocks the calling thread.
        System.Threading.Thread.Sleep(150)
    End Sub

    ''' <summary>
    ''' The InstanceContext wraps the object that takes the service's calls back to this client over
    ''' the duplex session.
    ''' </summary>
    Public Sub New(callbackInstance As InstanceContext)
        MyBase.New(callbackInstance)
    End Sub

    ''' <summary>
    ''' Reads the binding and address from the client endpoint with this name in the application
    ''' configuration.
    ''' </summary>
    Public Sub New(callbackInstance As InstanceContext, endpointConfigurationName As String)
        MyBase.New(callbackInstance, endpointConfigurationName)
    End Sub

    ''' <summary>
    ''' Takes the binding from the named configuration endpoint but uses remoteAddress in place of
    ''' its configured address.
    ''' </summary>
    Public Sub New(callbackInstance As InstanceContext, endpointConfigurationName As String, remoteAddress As String)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(callbackInstance As InstanceContext, _
                   endpointConfigurationName As String, remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, endpointConfigurationName, remoteAddress)
    End Sub

    ''' <summary>
    ''' Builds the endpoint entirely from code, with no configuration lookup.
    ''' </summary>
    Public Sub New(callbackInstance As InstanceContext, binding As System.ServiceModel.Channels.Binding, remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(callbackInstance, binding, remoteAddress)
    End Sub

    ''' <summary>
    ''' Each forwarding member reaches the service through Channel, which opens on first use.
    ''' Exceptions from the call, such as CommunicationException or TimeoutException, pass straight
    ''' to the caller because nothing here catches them.
    ''' </summary>
    Public Sub Subscribe() Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.Subscribe
        MyBase.Channel.Subscribe()
    End Sub

    Public Sub Unsubscribe() Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.Unsubscribe
        MyBase.Channel.Unsubscribe()
    End Sub

    Public Function GetVersion() As String Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.GetVersion
        Return MyBase.Channel.GetVersion()
    End Function

    ''' <summary>
    ''' Returns a CoreAuthResponse, whose constructors fill either AuthToken and StationType or
    ''' ErrCode and ErrMsg.
    ''' </summary>
    Public Function AuthenticateStation(ActivationKey As String) As RenleTro.CabineTrack.Zenvilix.Core.CoreAuthResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.AuthenticateStation
        Return MyBase.Channel.AuthenticateStation(ActivationKey)
    End Function

    Public Sub StationLogOff(AuthToken As String) Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.StationLogOff
        Me.Channel.StationLogOff(AuthToken)
    End Sub

    Public Function LogObservation(AuthToken As String, Obs As RenleTro.CabineTrack.Zenvilix.Core.Observation) As RenleTro.CabineTrack.Zenvilix.Core.CoreResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.LogObservation
        Return MyBase.Channel.LogObservation(AuthToken, Obs)
    End Function

    Public Function LogScanObservation(AuthToken As String, Obs As RenleTro.CabineTrack.Zenvilix.Core.Observation) As RenleTro.CabineTrack.Zenvilix.Core.ScanObservationResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.LogScanObservation
        Return MyBase.Channel.LogScanObservation(AuthToken, Obs)
    End Function

    ''' <summary>
    ''' Sends the whole list in one service call and gets one lstScanObservationResponse back, where
    ''' LogScanObservation sends a single Observation per call.
    ''' </summary>
    Public Function LogPortalObservation(AuthToken As String, ObsList As System.Collections.Generic.List(Of RenleTro.CabineTrack.Zenvilix.Core.Observation)) As RenleTro.CabineTrack.Zenvilix.Core.lstScanObservationResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.LogPortalObservation
        Return MyBase.Channel.LogPortalObservation(AuthToken, ObsList)
    End Function

    Public Function LogInitialization(AuthToken As String, Init As RenleTro.CabineTrack.Zenvilix.Core.Observation) As RenleTro.CabineTrack.Zenvilix.Core.CoreResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.LogInitialization
        Return MyBase.Channel.LogInitialization(AuthToken, Init)
    End Function

    Public Function TableMaster_Insert(AuthToken As String, pTableMaster As RenleTro.CabineTrack.Zenvilix.Core.TableMaster) As RenleTro.CabineTrack.Zenvilix.Core.CoreResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.TableMaster_Insert
        Return MyBase.Channel.TableMaster_Insert(AuthToken, pTableMaster)
    End Function

    Public Function TableMaster_Update(AuthToken As String, pTableMaster As RenleTro.CabineTrack.Zenvilix.Core.TableMaster) As RenleTro.CabineTrack.Zenvilix.Core.CoreResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.TableMaster_Update
        Return MyBase.Channel.TableMaster_Update(AuthToken, pTableMaster)
    End Function

    Public Function TableMaster_GetByRecordId(AuthToken As String, RecordId As Integer) As RenleTro.CabineTrack.Zenvilix.Core.CoreTableMasterResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.TableMaster_GetByRecordId
        Return MyBase.Channel.TableMaster_GetByRecordId(AuthToken, RecordId)
    End Function

    Public Function TableMaster_GetByTableName(AuthToken As String, TableName As String) As RenleTro.CabineTrack.Zenvilix.Core.CoreTableMasterResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.TableMaster_GetByTableName
        Return MyBase.Channel.TableMaster_GetByTableName(AuthToken, TableName)
    End Function

    Public Function TableMaster_GetAll(AuthToken As String) As RenleTro.CabineTrack.Zenvilix.Core.CoreTableMasterResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.TableMaster_GetAll
        Return MyBase.Channel.TableMaster_GetAll(AuthToken)
    End Function

    Public Function SetStationStatus(AuthToken As String, Status As RenleTro.CabineTrack.Zenvilix.Core.StationStatus) As RenleTro.CabineTrack.Zenvilix.Core.CoreResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.SetStationStatus
        Return MyBase.Channel.SetStationStatus(AuthToken, Status)
    End Function

    Public Function GetStationActivity(AuthToken As String, _Station As String) As RenleTro.CabineTrack.Zenvilix.Core.RFIDTagReadInfoResponse Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.GetStationActivity
        Return MyBase.Channel.GetStationActivity(AuthToken, _Station)
    End Function

    Public Function GetStationByAuth(AuthToken As String) As RenleTro.CabineTrack.Zenvilix.Core.StationMaster Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.GetStationByAuth
        Return MyBase.Channel.GetStationByAuth(AuthToken)
    End Function

    ''' <summary>
    ''' This member, GetTagTypeByID, UpdateAntenna and UpdateStationPort take no auth token.
    ''' </summary>
    Public Function GetAntennaListByStation(StationName As String) As System.Collections.Generic.List(Of RenleTro.CabineTrack.Zenvilix.Core.AntennaMaster) Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.GetAntennaListByStation
        Return MyBase.Channel.GetAntennaListByStation(StationName)
    End Function

    Public Function GetTagTypeByID(TagTypeID As Integer) As String Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.GetTagTypeByID
        Return MyBase.Channel.GetTagTypeByID(TagTypeID)
    End Function

    Public Function UpdateAntenna(AntMaster As RenleTro.CabineTrack.Zenvilix.Core.AntennaMaster) As Boolean Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService.UpdateAntenna
        Return MyBase.Channel.UpdateAntenna(AntMaster)
    End Function

    Public Function UpdateStationPort(StnMaster As StationMaster) As Boolean Implements ICoreService.UpdateStationPort
        Return MyBase.Channel.UpdateStationPort(StnMaster)
    End Function
End Class


''' <summary>
''' Bridges calls arriving from the service to ordinary .NET event handlers.
''' </summary>
Public Class CoreCallbackHandler
    Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreServiceEvents

    ''' <summary>
    ''' Shared, so a handler attached with AddHandler CoreCallbackHandler.RFIDTagReadEvent receives
    ''' reads from every CoreCallbackHandler instance. The handler stays referenced until
    ''' RemoveHandler is called.
    ''' </summary>
    Public Shared Event RFIDTagReadEvent As RenleTro.CabineTrack.Zenvilix.Core.RFIDTagReadDelegate

    Public Sub RFIDTagRead(RFIDTagRead_Info As RFIDTagReadInfo) Implements ICoreServiceEvents.RFIDTagRead
        ' With no handler attached RaiseEvent does nothing. Otherwise handlers run in attach order
        ' on the thread that delivered the callback.
        RaiseEvent RFIDTagReadEvent(RFIDTagRead_Info)
    End Sub

End Class
