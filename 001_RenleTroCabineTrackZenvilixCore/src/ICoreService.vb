' Declares WCF service contracts: ICoreService for stations and API callers, a reduced
' ICoreServiceEmbedded, and ICoreUIService for station and antenna maintenance. ICoreService and
' ICoreUIService are duplex. Each names a callback interface whose one-way operations the service
' invokes on connected clients. Many station-facing operations take an AuthToken string, while
' most API functions and every ICoreUIService operation take none. Results come back either as
' response objects or as a plain Boolean.
Imports System
Imports System.Collections.Generic
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports MELLELIO.CabineTrack.TagStructure

''' <summary>
''' Naming ICoreServiceEvents as the callback contract makes this contract duplex, so it needs a
''' duplex-capable binding, and a client must supply an ICoreServiceEvents implementation to receive
''' RFIDTagRead calls.
''' </summary>
<ServiceContract(CallbackContract:=GetType(ICoreServiceEvents))> _
Public Interface ICoreService

    'Diagnostic
    <OperationContract()> _
    Function GetVersion() As String

    'Station Login Actions
    <OperationContract()> _
    Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse

    <OperationContract()> _
    Sub StationLogOff(AuthToken As String)

    'Observations
    <OperationContract()> _
    Function LogObservation(AuthToken As String, Obs As Observation) As CoreResponse

    <OperationContract()> _
    Function LogScanObservation(AuthToken As String, Obs As Observation) As ScanObservationResponse

    ''' <summary>
    ''' Unlike LogScanObservation, this takes a whole list of observations in one call and returns
    ''' lstScanObservationResponse rather than a single ScanObservationResponse.
    ''' </summary>
    <OperationContract()> _
    Function LogPortalObservation(AuthToken As String, ObsList As List(Of Observation)) As lstScanObservationResponse

    <OperationContract()> _
    Function LogInitialization(AuthToken As String, Init As Observation) As CoreResponse

    'Master Table Access
    <OperationContract()> _
    Function TableMaster_Insert(AuthToken As String, pTableMaster As TableMaster) As CoreResponse

    <OperationContract()> _
    Function TableMaster_Update(AuthToken As String, pTableMaster As TableMaster) As CoreResponse

    <OperationContract()> _
    Function TableMaster_GetByRecordId(AuthToken As String, RecordId As Integer) As CoreTableMasterResponse

    <OperationContract()> _
    Function TableMaster_GetByTableName(AuthToken As String, TableName As String) As CoreTableMasterResponse

    <OperationContract()> _
    Function TableMaster_GetAll(AuthToken As String) As CoreTableMasterResponse

    <OperationContract()> _
    Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse

    <OperationContract()> _
    Function GetStationActivity(Authtoken As String, Station As String) As RFIDTagReadInfoResponse

    'API Functions
    <OperationContract()> _
    Function GetStationByAuth(Authtoken As String) As StationMaster

    ''' <summary>
    ''' From here on, apart from GetStationByAuth, operations take no AuthToken, and the update
    ''' calls report only a Boolean rather than a response object.
    ''' </summary>
    <OperationContract()> _
    Function GetAntennaListByStation(StationName As String) As Generic.List(Of AntennaMaster)

    <OperationContract()> _
    Function GetTagTypeByID(TagTypeID As Integer) As String

    <OperationContract()> _
    Function UpdateAntenna(AntMaster As AntennaMaster) As Boolean

    <OperationContract()> _
    Function UpdateStationPort(StnMaster As StationMaster) As Boolean

    'Event Subscription
    <OperationContract()> _
    Sub Subscribe()

    <OperationContract()> _
    Sub Unsubscribe()

End Interface

'Interface for embedded links
<ServiceContract()>
Public Interface ICoreServiceEmbedded

    'Diagnostic
    <OperationContract()> _
    Function GetVersion() As String

    'Station Login Actions
    <OperationContract()> _
    Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse

    <OperationContract()> _
    Sub StationLogOff(AuthToken As String)

    'Observations
    <OperationContract()> _
    Function LogObservation(AuthToken As String, Obs As Observation) As CoreResponse

    <OperationContract()> _
    Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse

    <OperationContract()> _
    Function LogScanObservation(AuthToken As String, Obs As Observation) As ScanObservationResponse

    <OperationContract()> _
    Function GetTagTypeByID(TagTypeID As Integer) As String

    ''' <summary>
    ''' GetAllTagTypes appears only in this contract. The embedded contract declares no callback and
    ''' no Subscribe, so its clients receive no pushed tag reads.
    ''' </summary>
    <OperationContract()> _
    Function GetAllTagTypes() As Generic.List(Of String)

End Interface

''' <summary>
''' As the callback contract of ICoreService, this needs no ServiceContract attribute. RFIDTagRead
''' is one-way, so the service sends each tag read without waiting for the client, and the operation
''' must return nothing.
''' </summary>
Public Interface ICoreServiceEvents

    'Events
    <OperationContract(IsOneWay:=True)> _
    Sub RFIDTagRead(RFIDTagRead_Info As RFIDTagReadInfo)

End Interface

''' <summary>
''' Duplex like ICoreService, but its callbacks go to ICoreUIServiceEvents, and none of its
''' operations take an AuthToken.
''' </summary>
<ServiceContract(CallbackContract:=GetType(ICoreUIServiceEvents))> _
Public Interface ICoreUIService

    'Diagnostic
    <OperationContract()> _
    Function GetVersion() As String

    'Event Subscription
    <OperationContract()> _
    Sub Subscribe()

    <OperationContract()> _
    Sub Unsubscribe()

    <OperationContract()> _
    Function GetAllStations() As List(Of StationInfo)

    <OperationContract()> _
    Function UpdateStationList() As Boolean

    <OperationContract()> _
    Function GetServiceStatuses() As List(Of ServiceStatus)

    'Read Operations
    <OperationContract()> _
    Function GetStationList() As Generic.List(Of StationMaster)

    'Update Operations
    <OperationContract()> _
    Function UpdateStation(StnMaster As StationMaster) As Boolean

    <OperationContract()> _
    Function InsertStation(StnMaster As StationMaster) As Boolean

    ''' <summary>
    ''' Stations are deleted by a LineNumber string, whereas UpdateStation and InsertStation take a
    ''' whole StationMaster.
    ''' </summary>
    <OperationContract()> _
    Function DeleteStation(LineNumber As String) As Boolean

    '##Read Operations
    <OperationContract()> _
    Function GetAntennaMasterList(StationName As String) As List(Of AntennaMaster)

    ''' <summary>
    ''' An antenna is addressed by station name plus AntID, the same pair DeleteAntennaMaster uses.
    ''' </summary>
    <OperationContract()> _
    Function GetAntennaMasterByStationAndAntID(StationName As String, AntID As Integer) As AntennaMaster


    '##Update Operations
    <OperationContract()> _
    Function UpdateAntennaMaster(AntMaster As AntennaMaster) As Boolean

    <OperationContract()> _
    Function InsertAntennaMaster(AntMaster As AntennaMaster) As Boolean

    <OperationContract()> _
    Function DeleteAntennaMaster(StationName As String, AntID As Integer) As Boolean

End Interface

''' <summary>
''' Both notifications are one-way. StationChanged pairs a StationEventType with the affected
''' StationInfo, and ServiceStateChanged carries a single ServiceStatus.
''' </summary>
Public Interface ICoreUIServiceEvents

    ' Notifications

    <OperationContract(IsOneWay:=True)> _
    Sub StationChanged(EventType As StationEventType, StnInfo As StationInfo)

    <OperationContract(IsOneWay:=True)> _
    Sub ServiceStateChanged(DBStatus As ServiceStatus)

End Interface
