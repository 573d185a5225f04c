' Request-reply WCF proxy for the embedded station service. Each method passes its arguments
' unchanged to the channel and returns the channel's result, with no retry, caching or error
' handling, so communication exceptions reach the caller. Unlike CoreUIClient it is not duplex,
' takes no InstanceContext and keeps the base Close.
Imports System.ServiceModel
Imports System.ServiceModel.Description

<System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"), DebuggerStepThrough>
Public Class EmbeddedCoreClient
    Inherits ClientBase(Of ICoreServiceEmbedded)
    Implements ICoreServiceEmbedded

    ''' <summary>
    ''' With no arguments the base class takes the endpoint from configuration and needs exactly one
    ''' client endpoint for this contract.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String)
        MyBase.New(endpointConfigurationName)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(endpointConfigurationName, remoteAddress)
    End Sub

    Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
        MyBase.New(binding, remoteAddress)
    End Sub

    Public Function GetVersion() As String Implements ICoreServiceEmbedded.GetVersion
        Return MyBase.Channel.GetVersion()
    End Function

    Public Sub StationLogOff(ByVal AuthToken As String) Implements ICoreServiceEmbedded.StationLogOff
        MyBase.Channel.StationLogOff(AuthToken)
    End Sub

    ''' <summary>
    ''' The activation key is passed on as given; the AuthToken arguments of the other station calls
    ''' are separate strings the caller supplies.
    ''' </summary>
    Public Function AuthenticateStation(ByVal ActivationKey As String) As CoreAuthResponse Implements ICoreServiceEmbedded.AuthenticateStation
        Return MyBase.Channel.AuthenticateStation(ActivationKey)
    End Function

    ''' <summary>
    ''' Failures the service reports come back inside the CoreResponse, whose IsError compares
    ''' ErrCode with Success; transport failures throw instead.
    ''' </summary>
    Public Function LogObservation(ByVal AuthToken As String, ByVal Obs As Observation) As CoreResponse Implements ICoreServiceEmbedded.LogObservation
        Return MyBase.Channel.LogObservation(AuthToken, Obs)
    End Function

    Public Function LogScanObservation(ByVal AuthToken As String, ByVal Obs As Observation) As ScanObservationResponse Implements ICoreServiceEmbedded.LogScanObservation
        Return MyBase.Channel.LogScanObservation(AuthToken, Obs)
    End Function

    Public Function SetStationStatus(ByVal AuthToken As String, ByVal Status As StationStatus) As CoreResponse Implements ICoreServiceEmbedded.SetStationStatus
        Return MyBase.Channel.SetStationStatus(AuthToken, Status)
    End Function

    Public Function GetTagTypeByID(TagTypeID As Integer) As String Implements ICoreServiceEmbedded.GetTagTypeByID
        Return MyBase.Channel.GetTagTypeByID(TagTypeID)
    End Function

    Public Function GetAllTagTypes() As Generic.List(Of String) Implements ICoreServiceEmbedded.GetAllTagTypes
        Return MyBase.Channel.GetAllTagTypes
    End Function

End Class
