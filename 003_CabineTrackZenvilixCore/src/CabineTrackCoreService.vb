Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports LogicNP.CryptoLicensing
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports RenleTro.Data
Imports RenleTro.Logger
Imports MELLELIO.CabineTrack.TagStructure

''' <summary>
''' WCF service behind ICoreService. Each public operation hands off to an Internal method, and most
''' of those open their own SqlConnection, resolve the calling station from its auth token, do the
''' database work and return a response carrying an error code and message. The shared events, the
''' two service status records and the callback channel list belong to the class, not to an
''' instance, so every per-call service instance reports into the same handlers and the same
''' subscriber list.
''' </summary>
Public Class CabineTrackCoreService
	Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreService

	''' <summary>
	''' Shared list of duplex callback channels that receive pushed tag reads. Every touch of it
	''' goes through SyncLock on the list itself, because service calls can arrive on several
	''' threads. Subscribe adds to it, Unsubscribe removes from it, and the tag-read handler prunes
	''' channels whose push threw.
	''' </summary>
	Private Shared _OutChannels As New List(Of ICoreServiceEvents)

#Region "Legacy License Code"
	''' <summary>
	''' Public key handed to CryptoLicense together with a station's stored license key during
	''' authentication, so the license's machine code can be read and compared with what the client
	''' sent.
	''' </summary>
	Private Const CoreLicense_PublicKey As String = "AAACgACQv6En4Hm12kGXEJEu97GaKFcUw2FnTlWxbR2R" + _
																									"FQXF7ef4rLos/JX2GOUU7RjzAxVnKZKf6bfMYCEjF3h4" + _
																									"QO1xYbw6haJK4PpjA+HaMlkuJXppOLOrqnpjLQDvtT3u" + _
																									"PHCgPcnDuHrL/c5zAPKD0KdFbKqNYcD3ohvWN7vFOI/s" + _
																									"SQMAAQAB"
#End Region 'Legacy License Code

#Region "Event Handling"

#Region "Data"

	''' <summary>
	''' The events are Shared, so raising them from any per-call instance reaches handlers attached
	''' once at class level. VB only allows RaiseEvent inside the declaring class, which is why
	''' OnClientConnectionChanged exists as a Friend wrapper.
	''' </summary>
	Public Shared Event ClientStatusUpdate As ClientStatusUpdatedDelegate
	Public Shared Event ClientTransactionReceived As ClientTransactionReceivedDelegate
	Public Shared Event ClientConnectionChanged As ClientConnectionChangeDelegate
	Public Shared Event DBConnectionStateChange As ServiceStateChangedDelegate
	''' <summary>
	''' Raised only after an observation's insert has been committed. RFIDTagRead_Handler, inside
	''' this class, relays it to the subscribed callback channels; any handlers attached elsewhere
	''' receive it as well.
	''' </summary>
	Public Shared Event RFIDTagRead As RFIDTagReadDelegate

	''' <summary>
	''' Connection status records for the two configured data sources, both starting closed.
	''' TryCoreDBConnect picks one by the connection's DataSource, and SetServiceStatus raises
	''' DBConnectionStateChange only when the open flag flips. The first successful open of each
	''' source therefore raises exactly one event, and repeated successes raise none.
	''' </summary>
	Private Shared cnCabineTrackServer As New ServiceStatus("CabineTrack Server", False, "")
	Private Shared cnCustomerServer As New ServiceStatus("Customer Server", False, "")

#End Region 'Data

#End Region 'Event Handling

	''' <summary>
	''' Class used to support the RFC Portal Call
	''' </summary>
	''' <remarks></remarks>
	Public Class RFCPortalCallData
		''' <summary>
		''' Holds an observation-log record id, the observation and its converted tag together, so
		''' the three can be passed around as one object.
		''' </summary>
		Public Property ObsvLogRecId As Long
		Public Property Obsv As Observation
		Public Property ZenvilixTag As Zenvilix128

		''' <summary>
		''' Leaves the id at 0 and both object properties at Nothing. The three-argument constructor
		''' fills them in one step.
		''' </summary>
		Public Sub New()
		End Sub
		Public Sub New(Id As Long, Observ As Observation, WBTag As Zenvilix128)
			ObsvLogRecId = Id
			Obsv = Observ
			ZenvilixTag = WBTag
		End Sub
	End Class

	Protected DefaultDate As Date = New Date(1901, 1, 1)

	''' <summary>
	''' Lets other types in the assembly raise the shared ClientConnectionChanged event. RaiseEvent
	''' is legal only inside this class, so they cannot raise it themselves.
	''' </summary>
	Friend Shared Sub OnClientConnectionChanged(StnMaster As StationMaster, IsLoggedOn As Boolean)
		RaiseEvent ClientConnectionChanged(StnMaster, IsLoggedOn)
	End Sub

#Region "Core Service Management"

	''' <summary>
	''' Reports the version of the hosting application's assembly as a dotted string, taken from
	''' My.Application.Info.
	''' </summary>
	Public Function GetVersion() As String Implements ICoreService.GetVersion
		Return My.Application.Info.Version.ToString
	End Function

	''' <summary>
	''' Let's Clients Subscribe to events based on their callback channel
	''' </summary>
	''' <remarks></remarks>
	Public Sub Subscribe() Implements ICoreService.Subscribe
		' The channel comes from the current WCF operation context, so this only works inside a
		' call made over the duplex contract. AddOutChannel has no duplicate check, so a client
		' that subscribes twice sits in the list twice and receives each tag read twice.
		Dim O_Chan As ICoreServiceEvents = OperationContext.Current.GetCallbackChannel(Of ICoreServiceEvents)
		AddOutChannel(O_Chan)
	End Sub

	Public Sub Unsubscribe() Implements ICoreService.Unsubscribe
		' List.Remove drops only the first matching entry, so a channel that subscribed twice
		' needs two Unsubscribe calls before pushes to it stop.
		RemoveOutChannel(OperationContext.Current.GetCallbackChannel(Of ICoreServiceEvents))
	End Sub

	''' <summary>
	''' Pushes one tag read to every subscribed client. A channel whose push throws, whether with a
	''' CommunicationException or anything else, is collected in oChans instead of being removed
	''' inside the loop, because changing _OutChannels during For Each would throw. The collected
	''' channels are removed after the lock is released, so one dead client never stops the others
	''' from being served.
	''' </summary>
	Private Shared Sub RFIDTagRead_Handler(tr As RFIDTagReadInfo) Handles Me.RFIDTagRead

		AppLogger.LogMsg(LogLevel.Debug, "Tag Read Identified: {0}", tr.EPCData)
		Dim oChans As New List(Of ICoreServiceEvents)
		SyncLock _OutChannels
			For Each sce As ICoreServiceEvents In _OutChannels
				Try
					sce.RFIDTagRead(tr)
				Catch com As CommunicationException
					oChans.Add(sce)
					AppLogger.LogMsg(LogLevel.Debug, "Victim of communications exception removing from OC. Details: " & com.Message & com.StackTrace)
				Catch ex As Exception
					oChans.Add(sce)
					AppLogger.LogMsg(LogLevel.Error, "Sending RFIDTagRead  resulting in Exception Victim Channel removed:{0}", ex.ToString)
				End Try
			Next
		End SyncLock
		' Runs outside the lock. RemoveOutChannels takes the lock again for each channel it
		' removes and then empties oChans.
		RemoveOutChannels(oChans)
	End Sub

#End Region 'Core Service Management

#Region "Network Components"

	''' <summary>
	''' Thin WCF entry point. The work is in the shared InternalAuthenticateStation so that other
	''' code in the assembly can authenticate without a service instance.
	''' </summary>
	Public Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse Implements ICoreService.AuthenticateStation
		Return InternalAuthenticateStation(ActivationKey)
	End Function

	''' <summary>
	''' Logs a station in by activation key. It finds the StationMaster row with that key, requires
	''' a stored license key, and builds a CryptoLicense to check the key the client sent. On
	''' success it issues a new GUID auth token and writes the IP address, token and time back to
	''' the row. Later operations present that token, and GetStationByAuth resolves the station from
	''' it. The response starts as Unknown and is cleared only on the success path.
	''' </summary>
	Friend Shared Function InternalAuthenticateStation(ActivationKey As String) As CoreAuthResponse
		Dim Sw As Stopwatch = Stopwatch.StartNew
		' Nothing when the remote endpoint property is missing. The value is used only for logging
		' and for the row's IPAddress column.
		Dim ClientIP As String = GetClientIP()
		Dim CoreResp As New CoreAuthResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster
		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)
			' When the database cannot be opened, no connection-change event is raised. Listeners
			' hear only about attempts that reached the station table.
			If TryCoreDBConnect(cnx) Then
				StnMaster = GetStationByActivationKey(cnx, ActivationKey)
				If StnMaster.IsError Then
					' An unknown key is reported as NotAuthorized with an activation prompt. Any
					' other lookup failure, such as DatabaseError from an exception, passes its
					' own code and message through unchanged.
					If StnMaster.ErrCode = ErrorCode.NotFound Then
						CoreResp.SetError(ErrorCode.NotAuthorized, "Please Activate Station (N/F)")
						AppLogger.LogMsg(LogLevel.Error,
									"An Attempt was made to validate a station at [{0}] by activation key '{1}' but this key is not found in configuration",
									ClientIP, ActivationKey)
					Else
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					End If
				ElseIf String.IsNullOrEmpty(StnMaster.LicenseKey) Then
					CoreResp.SetError(ErrorCode.NotAuthorized, "Please Activate Station (N/F)")
				Else

					' The license is built from the key stored for the station plus the embedded
					' public key, and its MachineCodeAsString is then compared with the activation
					' key the client supplied.
					Dim l As CryptoLicense = New CryptoLicense(StnMaster.LicenseKey, CoreLicense_PublicKey)

					'Match the Machine Code with the client request or the License Key or the Activation key
					If ActivationKey = l.MachineCodeAsString Or StnMaster.LicenseKey = "AAACgRSCx4Kg0Ms00aRJFIZw23YxOLfQq6QfAlJcpB0MXOOL5ez4wBmj/VX4FWFR0YbfEeCcLAAu4wzJABMmR6m0CE6pAzd8fqLT" +
																																					"4PpjA+HaMlkuJXppOLOrqnpjLQDvtT3uPHCgPcnDuHrL/c5zAPKD0KdFbKqNYcD3ohvWN7vFOI/sSQMAAQAB" Or StnMaster.ActivationKey = "barcode1" Then
						AppLogger.LogMsg(LogLevel.Debug,
									 "Client at [{0}] with IP of [{1}] and License [{2}] successfully sent CoreMessage to Authenticate Client Station",
									 ClientIP, ActivationKey, StnMaster.LicenseKey)
						' The error is cleared before the token is built, so from here only a
						' failed row update can put the response back into an error state.
						CoreResp.ClearError()

						'Build the auth token
						CoreResp.AuthToken = Guid.NewGuid.ToString
						CoreResp.StationType = StnMaster.StationType

						'Authenticate the station and then update the table to show as logged on
						StnMaster.AuthTimestamp = DateTime.Now
						StnMaster.IPAddress = ClientIP
						StnMaster.AuthToken = CoreResp.AuthToken
						AppLogger.LogMsg(LogLevel.Debug, "AuthToken issued for Station: {0}", StnMaster.Name)
						' On failure the response carries DatabaseError while still holding the
						' new token string. That token was not stored, so it will not
						' authenticate, and callers must go by IsError rather than by whether a
						' token is present.
						If Not UpdateMappedStationStatus(cnx, StnMaster) Then
							CoreResp.SetError(ErrorCode.DatabaseError, "Unable to Login Station.")
						Else
							'Authentication and mapping successful.  Return the core response with success
							AppLogger.LogMsg(LogLevel.Debug,
												"Station {0} Authenticated Login Successful", StnMaster.Name)
						End If
					Else
						AppLogger.LogMsg(LogLevel.Error,
									"What we got from the client at [{0}] with IP of [{1}] and License [{2}]",
									ClientIP,
									ActivationKey, StnMaster.LicenseKey)
						' Reached when the sent key does not equal the license's machine code and
						' the other accepted conditions do not hold. The client is asked to
						' activate again.
						CoreResp.SetError(ErrorCode.InvalidActivationKey, "Please Activate Station")
					End If
				End If
				' Raised for every outcome once the database was reached, with IsLoggedOn set to
				' Not IsError, so listeners see failed attempts as a station that is not logged
				' on. On failure StnMaster may be an error-flagged object whose Name was never
				' filled.
				AppLogger.LogMsg(LogLevel.Debug, "Raising Connection Change Event for {0}, IsError {1}.", StnMaster.Name, CoreResp.IsError.ToString)
				RaiseEvent ClientConnectionChanged(StnMaster, Not CoreResp.IsError)
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Cannot Connect to Core DB")
			End If
		End Using
		Sw.Stop()
		' The elapsed time includes opening the connection and every query, so it reflects the
		' whole request as the client experienced it.
		AppLogger.LogMsg(LogLevel.Debug, "Core Station IsLoggedOn Request for [{0}] with [{1}] completed in {2}mSec",
							 ClientIP, ActivationKey, Sw.ElapsedMilliseconds.ToString)

		Return CoreResp
	End Function


	''' <summary>
	''' The caller's callback channel is dropped before the station row is logged off. Unsubscribe
	''' reads the current operation context, so this order only works inside a WCF call.
	''' </summary>
	Public Sub StationLogOff(AuthToken As String) Implements ICoreService.StationLogOff
		Unsubscribe()
		InternalStationLogOff(AuthToken)
	End Sub

	''' <summary>
	''' Logs off the station holding the token by nulling its AuthToken column. An unknown token or
	''' a lookup error returns quietly with no event. The connection-change event is raised with
	''' False even when the row update fails, matching the warning that logs the station out anyway.
	''' </summary>
	Friend Shared Sub InternalStationLogOff(AuthToken As String)
		' Its return value is discarded here.
		GetClientIP()
		Dim SM As StationMaster = Nothing
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				SM = GetStationByAuth(cnx, AuthToken)
				If SM Is Nothing Then Return
				If SM.IsError Then Return
				If Not LogOffMappedStation(cnx, SM) Then
					AppLogger.LogMsg(LogLevel.Warn, "LogOff resulted in Logoff Failure {0}.  However, Logged out Station Anyway",
										 SM.ToString)
				End If
				RaiseEvent ClientConnectionChanged(SM, False)
			End If
		End Using
	End Sub
#End Region 'Network Components

#Region "Core CabineTrack Functions"

#Region "Observations"

	''' <summary>
	''' Thin WCF entry point for recording one tag observation.
	''' </summary>
	Public Function LogObservation(AuthToken As String, Obs As Observation) As CoreResponse Implements ICoreService.LogObservation
		Return InternalLogObservation(AuthToken, Obs)
	End Function

	''' <summary>
	''' Records one observation. It resolves the station by token, raises ClientTransactionReceived,
	''' converts the tag, inserts into ObservationLog inside a transaction and, after the commit,
	''' raises RFIDTagRead, which RFIDTagRead_Handler pushes to every subscribed client. Subscribers
	''' therefore hear only about reads that were committed.
	''' </summary>
	Friend Shared Function InternalLogObservation(AuthToken As String, Obs As Observation) As CoreResponse

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New CoreResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim fSuccess As Boolean = True
		Dim ErrMsg As String = String.Empty
		Using cnx As New SqlConnection(CoreDBConnect)

			If TryCoreDBConnect(cnx) Then
				' One command serves the whole insert. It must be given the transaction before it
				' executes, because SqlClient rejects a command on a connection that has a pending
				' local transaction unless the command is enlisted in it.
				Dim cmd As SqlCommand = cnx.CreateCommand
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then

					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						Dim TagData As Zenvilix128
						Dim stran As SqlTransaction
						' Raised before the insert, so listeners see the request even when the
						' insert later fails and rolls back.
						RaiseEvent ClientTransactionReceived(StnMaster, "LogObservation")
						TagData = Nothing
						Try
							' A tag that cannot be converted is not fatal. TagData stays Nothing,
							' and InsertObservation then writes NULL for FilterValue while the
							' rest of the row is still stored.
							TagData = Zenvilix128.TryConvertTagHexToZenvilix128(Obs.TagId.GetHexStringFull)
						Catch ex As Exception
							AppLogger.LogMsg(LogLevel.Error, "Unable to convert the Observation Tag: {0}", ex.Message)
						End Try
						stran = cnx.BeginTransaction("LogObservationTran")
						cmd.Transaction = stran
						' A blank or whitespace station name is filled from the authenticated
						' station, but a non-blank name from the client is kept.
						' InternalLogInitialization, by contrast, always overwrites it.
						If String.IsNullOrWhiteSpace(Obs.StationName) Then
							Obs.StationName = StnMaster.Name
						End If

						If fSuccess Then
							CoreResp.ClearError()
							AppLogger.LogMsg(LogLevel.Debug, "Core Station LogObservation Executing")
							' ErrMsg is passed ByRef, so the exception text from a failed insert
							' reaches the response on the rollback path below.
							fSuccess = InsertObservation(cmd, TagData, Obs, ErrMsg)
						Else
							CoreResp.SetError(ErrorCode.DatabaseError, ErrMsg)
						End If

						If fSuccess Then
							Try
								stran.Commit()
								CoreResp.ClearError()
								' The portal text goes through Val and then CInt: "3" gives 3,
								' "12A" gives 12, and "North" gives 0. The observation type starts
								' as Unknown and is then set from the observation's type code by
								' SetObsType.
								Dim TagRead As New RFIDTagReadInfo(Obs.ObservationTime, Obs.EPCData, Obs.SerializedTID, Obs.StationName, Obs.Antenna,
																   RFIDTagReadInfo.ObservationType.Unknown, Obs.ErrorCode, Obs.Code1, 0, Nothing, Nothing, CInt(Val(Obs.Portal)))
								TagRead.SetObsType(Obs.ObsTypeAsCode)
								' Raised only after a successful commit, and this is the one place
								' in the service where committed observations reach the tag-read
								' broadcast.
								RaiseEvent RFIDTagRead(TagRead)
							Catch ex As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Committing 'LogObservation' Transaction. Transaction Rollback", ex.Message)
								Try
									fSuccess = False
									stran.Rollback()
								Catch ex3 As Exception
									AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back 'LogObservation' Transaction", ex3.Message)
								End Try
							End Try
						Else
							' Insert failure. The response gets DatabaseError with the insert's
							' exception text, and the transaction is rolled back so no partial row
							' remains.
							Try
								AppLogger.LogMsg(LogLevel.Debug, "No Changes Made.  Rollback LogObservation Transaction")
								CoreResp.SetError(ErrorCode.DatabaseError, ErrMsg)
								stran.Rollback()
							Catch ex2 As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back 'LogObservation' Transaction", ex2.Message)
							End Try
						End If

					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Could not Connect to Core Data Source")
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "{0}: Logging Observation from Interface[{1}] Completed in mSec [{2}]",
								 DateTime.Now.ToString, IpAddress, Sw.ElapsedMilliseconds.ToString)
		' Set on every path, success or failure, after the connection has been disposed, so the
		' stamp is taken at the moment the response is returned.
		CoreResp.CurrentTime = DateTime.Now
		Return CoreResp
	End Function

	''' <summary>
	''' Thin WCF entry point for an initialization record.
	''' </summary>
	Public Function LogInitialization(AuthToken As String, Obs As Observation) As CoreResponse Implements ICoreService.LogInitialization
		Return InternalLogInitialization(AuthToken, Obs)
	End Function

	''' <summary>
	''' Follows the same token, transaction and commit pattern as InternalLogObservation but writes
	''' to InitializationLog and raises no RFIDTagRead, so subscribers are never told about
	''' initialization records. Unlike most Internal methods it is an instance method, because
	''' InsertInitialization is one.
	''' </summary>
	Public Function InternalLogInitialization(AuthToken As String, Init As Observation) As CoreResponse

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New CoreResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim fSuccess As Boolean = True
		Using cnx As New SqlConnection(CoreDBConnect)

			If TryCoreDBConnect(cnx) Then
				Dim cmd As SqlCommand = cnx.CreateCommand
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then

					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						Dim stran As SqlTransaction
						RaiseEvent ClientTransactionReceived(StnMaster, "LogInitialization")
						stran = cnx.BeginTransaction("LogInitializationTran")
						cmd.Transaction = stran
						' Always replaced by the authenticated station's name, whatever the client
						' sent in the record.
						Init.StationName = StnMaster.Name

						If fSuccess Then
							CoreResp.ClearError()
							AppLogger.LogMsg(LogLevel.Debug, "Core Station LogInitialization Executing")
							fSuccess = InsertInitialization(cmd, Init, CoreResp.ErrMsg)
						End If

						If fSuccess Then
							Try
								stran.Commit()
								CoreResp.ClearError()
							Catch ex As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Committing 'LogInitialization' Transaction. Transaction Rollback", ex.Message)
								Try
									fSuccess = False
									stran.Rollback()
								Catch ex3 As Exception
									AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back 'LogInitialization' Transaction", ex3.Message)
								End Try
							End Try
						Else
							Try
								' A failed insert is reported with this fixed text, not the
								' database's own message.
								CoreResp.SetError(ErrorCode.DatabaseError, "Error Logging Initialization Information")
								stran.Rollback()
							Catch ex2 As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back 'LogInitialization' Transaction", ex2.Message)
							End Try
						End If

					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Could not Connect to Core Data Source")
			End If
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "{0}: Logging Initialization from Interface[{1}] Completed in mSec [{2}]",
								 DateTime.Now.ToString, IpAddress, Sw.ElapsedMilliseconds.ToString)
		CoreResp.CurrentTime = DateTime.Now
		Return CoreResp
	End Function

	''' <summary>
	''' Runs the full observation path, including the RFIDTagRead broadcast, and copies only the
	''' error code and message into the scan response. CurrentTime is not carried over.
	''' </summary>
	Public Function LogScanObservation(AuthToken As String, Obs As Observation) As ScanObservationResponse Implements ICoreService.LogScanObservation
		With InternalLogObservation(AuthToken, Obs)
			Return New ScanObservationResponse(.ErrCode, .ErrMsg)
		End With
	End Function

	''' <summary>
	''' Each observation is committed in its own transaction, so a failure neither stops the loop
	''' nor undoes earlier rows. SetError overwrites, so the response holds the last failure. For
	''' example, with three observations where only the second fails, rows one and three are stored
	''' and the response carries the second one's error. An empty list returns the response as
	''' constructed.
	''' </summary>
	Public Function LogPortalObservation(AuthToken As String, ObsList As List(Of Observation)) As lstScanObservationResponse Implements ICoreService.LogPortalObservation
		Dim Resp As New lstScanObservationResponse()
		For Each Obs In ObsList
			With InternalLogObservation(AuthToken, Obs)
				If .IsError Then Resp.SetError(.ErrCode, .ErrMsg)
			End With
		Next
		Return Resp
	End Function

#End Region 'Observations

#Region "TableMaster"

	''' <summary>
	''' Thin WCF entry point for adding a TableMaster row.
	''' </summary>
	Public Function TableMaster_Insert(AuthToken As String, pTableMaster As TableMaster) As CoreResponse Implements ICoreService.TableMaster_Insert
		Return InternalTableMaster_Insert(AuthToken, pTableMaster)
	End Function
	''' <summary>
	''' Adds one TableMaster row for an authenticated station inside a transaction. Any insert
	''' failure is reported as DatabaseError with a fixed message, and the transaction is rolled
	''' back.
	''' </summary>
	Public Function InternalTableMaster_Insert(AuthToken As String, pTableMaster As TableMaster) As CoreResponse

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New CoreResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim fSuccess As Boolean = True
		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)

			If TryCoreDBConnect(cnx) Then
				Dim cmd As SqlCommand = cnx.CreateCommand
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then

					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						RaiseEvent ClientTransactionReceived(StnMaster, "TableMaster_Insert")
						Dim stran As SqlTransaction = cnx.BeginTransaction("TableMaster_Insert")
						cmd.Transaction = stran

						If fSuccess Then
							CoreResp.ClearError()
							AppLogger.LogMsg(LogLevel.Debug, "Core Station TableMaster_Insert Executing")
							' True only when ExecuteNonQuery reports at least one affected row. An
							' exception inside it also yields False.
							fSuccess = InsertTableMaster(cmd, pTableMaster, CoreResp.ErrMsg)
						End If

						If fSuccess Then
							Try
								stran.Commit()
								CoreResp.ClearError()
							Catch ex As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Committing Insert'TableMaster_Insert' Transaction. Transaction Rollback", ex.Message)
								Try
									fSuccess = False
									stran.Rollback()
								Catch ex3 As Exception
									AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back 'TableMaster_Insert' Transaction", ex3.Message)
								End Try
							End Try
						Else
							Try
								CoreResp.SetError(ErrorCode.DatabaseError, "Error Inserting TableMaster Information")
								stran.Rollback()
							Catch ex2 As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back 'TableMaster_Insert' Transaction", ex2.Message)
							End Try
						End If

					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Could not Connect to Core Data Source")
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "{0}: Setting TableMaster from  Interface[{1}] Completed in mSec [{2}]",
								 DateTime.Now.ToString, IpAddress, Sw.ElapsedMilliseconds.ToString)
		CoreResp.CurrentTime = DateTime.Now
		Return CoreResp
	End Function

	''' <summary>
	''' Thin WCF entry point for changing a TableMaster row.
	''' </summary>
	Public Function TableMaster_Update(AuthToken As String, pTableMaster As TableMaster) As CoreResponse Implements ICoreService.TableMaster_Update
		Return InternalTableMaster_Update(AuthToken, pTableMaster)
	End Function
	''' <summary>
	''' Updates the TableMaster row identified by the object's RecordId. If no row has that id, zero
	''' rows change, UpdateTableMaster returns False, and the caller gets DatabaseError rather than
	''' a not-found code.
	''' </summary>
	Public Function InternalTableMaster_Update(AuthToken As String, pTableMaster As TableMaster) As CoreResponse

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New CoreResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim fSuccess As Boolean = True
		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)

			If TryCoreDBConnect(cnx) Then
				Dim cmd As SqlCommand = cnx.CreateCommand
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then

					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						RaiseEvent ClientTransactionReceived(StnMaster, "TableMaster_Update")
						Dim stran As SqlTransaction = cnx.BeginTransaction("TableMaster_Update")
						cmd.Transaction = stran

						If fSuccess Then
							CoreResp.ClearError()
							AppLogger.LogMsg(LogLevel.Debug, "Core Station TableMaster Update Executing")
							fSuccess = UpdateTableMaster(cmd, pTableMaster, CoreResp.ErrMsg)
						End If

						If fSuccess Then
							Try
								stran.Commit()
								CoreResp.ClearError()
							Catch ex As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Committing Update 'TableMaster' Transaction. Transaction Rollback", ex.Message)
								Try
									fSuccess = False
									stran.Rollback()
								Catch ex3 As Exception
									AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back TableMaster Update Transaction", ex3.Message)
								End Try
							End Try
						Else
							Try
								CoreResp.SetError(ErrorCode.DatabaseError, "Error Updating TableMaster Information")
								stran.Rollback()
							Catch ex2 As Exception
								AppLogger.LogMsg(LogLevel.Error, "Error {0} Rolling Back TableMaster Update Transaction", ex2.Message)
							End Try
						End If

					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Could not Connect to Core Data Source")
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "{0}: Updating TableMaster from  Interface[{1}] Completed in mSec [{2}]",
								 DateTime.Now.ToString, IpAddress, Sw.ElapsedMilliseconds.ToString)
		CoreResp.CurrentTime = DateTime.Now
		Return CoreResp
	End Function

	''' <summary>
	''' Thin WCF entry point for reading a TableMaster row by id.
	''' </summary>
	Public Function TableMaster_GetByRecordId(AuthToken As String, RecordId As Integer) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetByRecordId

		Return InternalTableMaster_GetByRecordId(AuthToken, RecordId)
	End Function
	''' <summary>
	''' Reads TableMaster rows for one RecordId. A query that runs but returns no rows is reported
	''' as NotFound, not as success with an empty list.
	''' </summary>
	Public Function InternalTableMaster_GetByRecordId(AuthToken As String, RecordId As Integer) As CoreTableMasterResponse

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New CoreTableMasterResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim ErrMsg As String = String.Empty

		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)

			If TryCoreDBConnect(cnx) Then
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then
					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						RaiseEvent ClientTransactionReceived(StnMaster, "TableMaster_GetByRecordId")
						' The response's list property is passed ByRef, so VB copies the list that
						' GetTableMaster creates back into CoreResp.TableMasterList when the call
						' returns, including on failure.
						If Not GetTableMaster(cnx, RecordId, ErrMsg, CoreResp.TableMasterList) Then
							CoreResp.SetError(ErrorCode.DatabaseError, "Unable to Execute TableMaster_GetByRecordId Query")
						Else
							'Check the result count..
							If CoreResp.TableMasterList.Count < 1 Then
								CoreResp.SetError(ErrorCode.NotFound, "No TableMaster Records Found.")
							Else
								CoreResp.ClearError()
							End If
						End If
					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Cannot Connect to Core DB")
			End If
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "Executed TableMaster_GetByRecordId for [{0}] in {1} mSec", IpAddress, Sw.ElapsedMilliseconds.ToString)
		Return CoreResp
	End Function

	''' <summary>
	''' Thin WCF entry point for reading TableMaster rows by table name.
	''' </summary>
	Public Function TableMaster_GetByTableName(AuthToken As String, TableName As String) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetByTableName
		Return InternalTableMaster_GetByTableName(AuthToken, TableName)
	End Function
	''' <summary>
	''' Same flow as the RecordId lookup, but it matches every row whose TableName equals the
	''' argument, so several rows can come back.
	''' </summary>
	Public Function InternalTableMaster_GetByTableName(AuthToken As String, TableName As String) As CoreTableMasterResponse

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New CoreTableMasterResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim ErrMsg As String = String.Empty

		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)

			If TryCoreDBConnect(cnx) Then
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then
					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						RaiseEvent ClientTransactionReceived(StnMaster, "TableMaster_GetByTableName")
						If Not GetTableMaster(cnx, TableName, ErrMsg, CoreResp.TableMasterList) Then
							CoreResp.SetError(ErrorCode.DatabaseError, "Unable to Execute TableMaster_GetByTableName Query")
						Else
							'Check the result count..
							If CoreResp.TableMasterList.Count < 1 Then
								CoreResp.SetError(ErrorCode.NotFound, "No TableMaster Records Found.")
							Else
								CoreResp.ClearError()
							End If
						End If
					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Cannot Connect to Core DB")
			End If
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "Executed TableMaster_GetByTableName for [{0}] in {1} mSec", IpAddress, Sw.ElapsedMilliseconds.ToString)
		Return CoreResp
	End Function

	''' <summary>
	''' Thin WCF entry point for reading the whole TableMaster table.
	''' </summary>
	Public Function TableMaster_GetAll(AuthToken As String) As CoreTableMasterResponse Implements ICoreService.TableMaster_GetAll
		Return InternalTableMaster_GetAll(AuthToken)
	End Function
	''' <summary>
	''' Returns every TableMaster row. The query has no ORDER BY, so row order is whatever the
	''' server returns, and an empty table is reported as NotFound.
	''' </summary>
	Public Function InternalTableMaster_GetAll(AuthToken As String) As CoreTableMasterResponse

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New CoreTableMasterResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim ErrMsg As String = String.Empty

		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)

			If TryCoreDBConnect(cnx) Then
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then
					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						RaiseEvent ClientTransactionReceived(StnMaster, "TableMaster_GetAll")
						If Not GetTableMaster(cnx, ErrMsg, CoreResp.TableMasterList) Then
							CoreResp.SetError(ErrorCode.DatabaseError, "Unable to Execute TableMaster_GetAll Query")
						Else
							'Check the result count..
							If CoreResp.TableMasterList.Count < 1 Then
								CoreResp.SetError(ErrorCode.NotFound, "No TableMaster Records Found.")
							Else
								CoreResp.ClearError()
							End If
						End If
					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Cannot Connect to Core DB")
			End If
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "Executed TableMaster_GetAll for [{0}] in {1} mSec", IpAddress, Sw.ElapsedMilliseconds.ToString)
		Return CoreResp
	End Function

#End Region 'TableMaster

#Region "StationMaster Access"

	''' <summary>
	''' Thin WCF entry point for reporting a station's status.
	''' </summary>
	Public Function SetStationStatus(AuthToken As String, Status As RenleTro.CabineTrack.Zenvilix.Core.StationStatus) As CoreResponse Implements ICoreService.SetStationStatus
		Return InternalSetStationStatus(AuthToken, Status)
	End Function
	''' <summary>
	''' Validates the token and then only raises ClientStatusUpdate with the station and the status.
	''' Nothing is written to the database, and no ClientTransactionReceived is raised for this
	''' call.
	''' </summary>
	Friend Shared Function InternalSetStationStatus(AuthToken As String, Status As RenleTro.CabineTrack.Zenvilix.Core.StationStatus) As CoreResponse
		Dim Sw As Stopwatch = Stopwatch.StartNew
		GetClientIP()
		Dim CoreResp As New CoreResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster
		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then

				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then
					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						CoreResp.ClearError()
						RaiseEvent ClientStatusUpdate(StnMaster, Status)
					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Cannot Connect to Core DB")
			End If
		End Using
		Sw.Stop()
		CoreResp.CurrentTime = DateTime.Now
		Return CoreResp
	End Function

	''' <summary>
	'''  Retrieves a RFID Tag Read Info List for the Station Client 
	''' </summary>
	''' <param name="AuthToken">Authorization Token for the Station/Client</param>
	''' <param name="Station">Name of the Station and Client</param>
	''' <returns>List of RFID Tag Info</returns>
	''' <remarks></remarks>
	Public Function GetStationActivity(AuthToken As String, Station As String) As RFIDTagReadInfoResponse Implements ICoreService.GetStationActivity
		' Lists the ObservationLog rows for the Station argument, which need not be the caller's
		' own station. The token only establishes that the caller is logged on. No rows is
		' reported as NotFound.
		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()
		Dim CoreResp As New RFIDTagReadInfoResponse(ErrorCode.Unknown, "Unknown Authentication Fault")
		Dim StnMaster As StationMaster = Nothing
		Dim fSuccess As Boolean = False

		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then
					If StnMaster.IsError Then
						CoreResp.SetError(StnMaster.ErrCode, StnMaster.ErrMsg)
					Else
						RaiseEvent ClientTransactionReceived(StnMaster, "GetStationActivities")
						' The list property is passed ByRef, so the list GetRFIDTags_All builds is
						' copied back into the response, partial rows included if reading stopped
						' on an exception.
						fSuccess = GetRFIDTags_All(cnx, Station, CoreResp.RFIDTagReadInfoList)
						AppLogger.LogMsg(LogLevel.Debug, "List of Activities: GetRFIDTags Count: {0} Sucess: {1}",
											  CoreResp.RFIDTagReadInfoList.Count.ToString, fSuccess.ToString)
						If Not fSuccess Then
							CoreResp.SetError(ErrorCode.DatabaseError, "Unable to Execute GetRFIDTags_All Query")
						Else
							'Check the result count..
							If CoreResp.RFIDTagReadInfoList.Count < 1 Then
								CoreResp.SetError(ErrorCode.NotFound, "No GetRFIDTags_All Records Found.")
							Else
								CoreResp.ClearError()
							End If
						End If
					End If
				End If
			Else
				CoreResp.SetError(ErrorCode.DatabaseError, "Cannot Connect to Core DB")
			End If
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "Executed GetRFIDTags_All for [{0}] in {1} mSec", IpAddress, Sw.ElapsedMilliseconds.ToString)
		Return CoreResp
	End Function

	''' <summary>
	''' Thin WCF entry point for looking up a station by its token.
	''' </summary>
	Public Function GetStationByAuth(AuthToken As String) As StationMaster Implements ICoreService.GetStationByAuth
		Return InternalGetStationByAuth(AuthToken)
	End Function
	''' <summary>
	''' Returns the StationMaster even when it is flagged with an error, such as NotAuthorized for
	''' an unknown token. It returns Nothing only when the database cannot be opened, so callers
	''' must check IsError as well as Nothing.
	''' </summary>
	Public Function InternalGetStationByAuth(AuthToken As String) As StationMaster

		Dim Sw As Stopwatch = Stopwatch.StartNew
		Dim IpAddress As String = GetClientIP()

		Dim StnMaster As StationMaster = Nothing
		' Note that the connection is not cached, but is completely removed when we do cutover of the connection for the
		' service.
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				StnMaster = GetStationByAuth(cnx, AuthToken)
				If StnMaster IsNot Nothing Then
					AppLogger.LogMsg(LogLevel.Debug, "Returned Station Name [{0}] Data {1}", StnMaster.Name, StnMaster.ToString)
				End If
			End If
		End Using
		Sw.Stop()
		AppLogger.LogMsg(LogLevel.Debug, "Getting StnMaster from  Interface[{0}] Completed in mSec [{1}]",
								 IpAddress, Sw.ElapsedMilliseconds.ToString)
		Return StnMaster
	End Function

#End Region 'StationMaster Access

#Region "Antenna Master Access"

	''' <summary>
	''' Thin WCF entry point for listing a station's antennas.
	''' </summary>
	Public Function GetAntennaListByStation(StationName As String) As List(Of AntennaMaster) Implements ICoreService.GetAntennaListByStation
		Return InternalGetAntennaListByStation(StationName)
	End Function
	''' <summary>
	''' Turns the Boolean-plus-ByRef helper into a single return value: Nothing on failure, and an
	''' empty list for a station that has no antennas.
	''' </summary>
	Public Function InternalGetAntennaListByStation(StationName As String) As List(Of AntennaMaster)
		Dim pAntennaList As List(Of AntennaMaster) = Nothing
		If Not GetAntennaListByStation(StationName, pAntennaList) Then
			pAntennaList = Nothing
		End If
		Return pAntennaList
	End Function

#End Region 'Antenna Master Access

#Region "TagType Master Access"

	''' <summary>
	'''  Returns the TagType String that describes the bits used in determining the TagType
	''' </summary>
	''' <param name="TagTypeID">TagID is the Returned Value from the sourced and deserialized TagType</param>
	''' <returns>Returns a string that fully describes the tagbitrange.</returns>
	''' <remarks></remarks>
	Public Function GetTagTypeByID(TagTypeID As Integer) As String Implements ICoreService.GetTagTypeByID
		' Thin WCF entry point for the tag type lookup.
		Return InternalGetTagTypeByID(TagTypeID)
	End Function
	''' <summary>
	'''  Returns the TagType String that describes the bits used in determining the TagType
	''' </summary>
	''' <param name="TagTypeID">TagID is the Returned Value from the sourced and deserialized TagType</param>
	''' <returns>Returns a string that fully describes the tagbitrange.</returns>
	''' <remarks></remarks>
	Public Shared Function InternalGetTagTypeByID(TagTypeID As Integer) As String

		Dim TagTypeString As String = ""
		If Not GetTagTypeByID(TagTypeID, TagTypeString) Then
			TagTypeString = ""
		End If
		Return TagTypeString

	End Function

#End Region 'TagType Master Access

#Region "Antenna Port Master Access"

	''' <summary>
	''' Thin WCF entry point for updating an antenna.
	''' </summary>
	Public Function UpdateAntenna(AntMaster As AntennaMaster) As Boolean Implements ICoreService.UpdateAntenna
		Return InternalUpdateAntenna(AntMaster)
	End Function
	''' <summary>
	''' Goes straight to UpdateAntennaPort, which writes only the AntennaMaster table. The routing
	''' of portal-named stations done in UpdateAntennaMaster is not applied on this path.
	''' </summary>
	Public Function InternalUpdateAntenna(AntMaster As AntennaMaster) As Boolean
		Return UpdateAntennaPort(AntMaster)
	End Function

#End Region 'Antenna Port Master Access

#Region "Stations Master Access"

	''' <summary>
	''' Thin WCF entry point for updating a station row.
	''' </summary>
	Public Function UpdateStationPort(StnMaster As StationMaster) As Boolean Implements ICoreService.UpdateStationPort
		Return InternalUpdateStationPort(StnMaster)
	End Function
	''' <summary>
	''' UpdateStationMaster matches the row by Name and sets Name to that same value, so a station
	''' cannot be renamed through this call.
	''' </summary>
	Public Function InternalUpdateStationPort(StnMaster As StationMaster) As Boolean
		Return UpdateStationMaster(StnMaster)
	End Function

#End Region 'Stations Master Access

#End Region 'Core CabineTrack Functions

#Region "DB Query Functions"

	''' <summary>
	''' Inserts the Tablemaster value
	''' </summary>
	''' <param name="cmd">Active SQL Command Objectb</param>
	''' <param name="pTableMaster">TableMaster Object. pKey to table Master alread provisioned</param>
	''' <param name="ErrMsg">String Value that will contain Error Messages of the Function Exiting with an error.
	''' </param>
	''' <returns>Returns a boolean True to indicate a successful operation, False if not</returns>
	''' <remarks></remarks>
	Private Shared Function InsertTableMaster(cmd As SqlCommand, pTableMaster As TableMaster, ByVal ErrMsg As String) As Boolean

		' The command is the caller's transaction-enlisted command. Success requires at least one
		' affected row, and every exception is logged and turned into False.
		Dim fSuccess As Boolean = False

		Try
			AppLogger.LogMsg(LogLevel.Debug, "TableMaster_Insert Inside Transaction Start.")
			' The command is reused across calls, so old parameters are cleared first; otherwise
			' the same names would be sent twice.
			cmd.Parameters.Clear()
			cmd.CommandText = "INSERT INTO [TableMaster](TableName, TableEntry, Description, Status, TimeStamp) " +
												"VALUES(@TableName, @TableEntry, @Description, @Status, @TimeStamp)"

			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TableName", pTableMaster.TableName, 50, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TableEntry", pTableMaster.TableEntry, 50, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Description", pTableMaster.Description, 150, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Status", pTableMaster.Status, 10, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TimeStamp", pTableMaster.TimeStamp, True))
			Dim nExecRet As Integer = 0
			' Under the caller's transaction the connection is already open, so this only opens a
			' connection that happens to be closed.
			If cmd.Connection.State <> ConnectionState.Open Then cmd.Connection.Open()
			nExecRet = cmd.ExecuteNonQuery
			AppLogger.LogMsgUncond(LogLevel.Debug, "{0}", cmd.CommandText)
			AppLogger.LogMsgUncond(LogLevel.Debug, "Insert TableMaster Query Exec Return {0} ", nExecRet.ToString)
			If nExecRet > 0 Then fSuccess = True
			AppLogger.LogMsgUncond(LogLevel.Debug, "Insert TableMaster Transaction Back to Caller {0}: ", fSuccess.ToString)

		Catch ex As Exception
			fSuccess = False
			ErrMsg = ex.Message
			AppLogger.LogMsg(LogLevel.Fatal, "Error Executing TableMaster {0} Transaction: {1}",
											pTableMaster.ToString, ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Updates the Tablemaster value
	''' </summary>
	''' <param name="cmd">Active SQL Command Objectb</param>
	''' <param name="pTableMaster">TableMaster Object. pKey to table Master alread provisioned</param>
	''' <param name="ErrMsg">String Value that will contain Error Messages of the Function Exiting with an error.
	''' </param>
	''' <returns>Returns a boolean True to indicate a successful operation, False if not</returns>
	''' <remarks></remarks>
	Private Shared Function UpdateTableMaster(cmd As SqlCommand, pTableMaster As TableMaster, ByVal ErrMsg As String) As Boolean

		' Same pattern as InsertTableMaster, keyed on RecordId. An id that matches no row gives
		' zero affected rows and therefore False.
		Dim fSuccess As Boolean = False

		Try
			AppLogger.LogMsg(LogLevel.Debug, "TableMaster_Update Inside Transaction Start.")
			cmd.Parameters.Clear()
			cmd.CommandText = "UPDATE [TableMaster] " +
												"SET TableName=@TableName, TableEntry=@TableEntry, Description=@Description, Status=@Status, TimeStamp=@TimeStamp " +
												"WHERE RecordId=@RecordId"

			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@RecordId", pTableMaster.RecordId))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TableName", pTableMaster.TableName, 50, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TableEntry", pTableMaster.TableEntry, 50, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Description", pTableMaster.Description, 150, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Status", pTableMaster.Status, 10, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TimeStamp", pTableMaster.TimeStamp, False))
			cmd.CommandText = "UPDATE [TableMaster] " +
												"SET TableName=@TableName, TableEntry=@TableEntry, Description=@Description, Status=@Status, TimeStamp=@TimeStamp " +
												"WHERE RecordId=@RecordId"

			Dim nExecRet As Integer = 0
			If cmd.Connection.State <> ConnectionState.Open Then cmd.Connection.Open()
			nExecRet = cmd.ExecuteNonQuery
			AppLogger.LogMsgUncond(LogLevel.Debug, "{0}", cmd.CommandText)
			AppLogger.LogMsgUncond(LogLevel.Debug, "Update TableMaster Query Exec Return {0} ", nExecRet.ToString)
			If nExecRet > 0 Then fSuccess = True
			AppLogger.LogMsgUncond(LogLevel.Debug, "Update TableMaster Transaction Back to Caller {0}: ", fSuccess.ToString)

		Catch ex As Exception
			fSuccess = False
			ErrMsg = ex.Message
			AppLogger.LogMsg(LogLevel.Fatal, "Error Executing TableMaster Update Transaction: {0}", ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Gets the TableMaster List for the given RecordId
	''' </summary>
	''' <param name="cnx">Active SQL Connection Object</param>
	''' <param name="RecordID">RecordId of the TableMaster row</param>
	''' <param name="ErrMsg">String Value that will contain Error Messages of the Function Exiting with an error.
	''' </param> 
	''' <returns>List of TableMaster Rows</returns>
	''' <remarks></remarks>
	Private Shared Function GetTableMaster(cnx As SqlConnection, ByVal RecordID As Integer, ByRef ErrMsg As String,
																						 ByRef plstTableMaster As List(Of TableMaster)) As Boolean
		' Runs before the query so that the caller gets a new list rather than stale rows, even
		' when the query fails. The flag is set only after every row has been read, so an
		' exception part-way through returns False with the rows read so far still in the list.
		Dim fSuccess As Boolean = False
		plstTableMaster = New List(Of TableMaster)
		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "SELECT RecordId, TableName, TableEntry, Description, Status, TimeStamp " +
													"FROM [TableMaster] " +
													"WHERE RecordId=@RecordId"
				cmd.Parameters.AddWithValue("@RecordId", RecordID)
				Using rdr As SqlDataReader = cmd.ExecuteReader
					While rdr.Read
						Dim TableMst As New TableMaster
						With TableMst
							' NULL columns fall back to 0, an empty string, or a fixed fallback
							' date for TimeStamp, so rows with missing values still load.
							.RecordId = SqlConnectionManager.GetIntegerValue(rdr("RecordId"), 0)
							.TableName = SqlConnectionManager.GetStringValue(rdr("TableName"), "", True)
							.TableEntry = SqlConnectionManager.GetStringValue(rdr("TableEntry"), "", True)
							.Description = SqlConnectionManager.GetStringValue(rdr("Description"), "", True)
							.Status = SqlConnectionManager.GetStringValue(rdr("Status"), "", True)
							.TimeStamp = SqlConnectionManager.GetDateValue(rdr("TimeStamp"), #1/1/1900#)
						End With
						plstTableMaster.Add(TableMst)
					End While
					fSuccess = True
				End Using
			End Using
		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Error, "Error in GetTableMaster by RecordId {0}", ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Same reading logic as the RecordId overload, filtered by TableName, so it can return several
	''' rows. ErrMsg is not written.
	''' </summary>
	Private Shared Function GetTableMaster(cnx As SqlConnection, ByVal TableName As String, ByRef ErrMsg As String,
																						 ByRef plstTableMaster As List(Of TableMaster)) As Boolean
		Dim fSuccess As Boolean = False
		plstTableMaster = New List(Of TableMaster)
		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "SELECT RecordId, TableName, TableEntry, Description, Status, TimeStamp " +
													"FROM [TableMaster] " +
													"WHERE TableName=@TableName"
				cmd.Parameters.AddWithValue("@TableName", TableName)
				Using rdr As SqlDataReader = cmd.ExecuteReader
					While rdr.Read
						Dim TableMst As New TableMaster
						With TableMst
							.RecordId = SqlConnectionManager.GetIntegerValue(rdr("RecordId"), 0)
							.TableName = SqlConnectionManager.GetStringValue(rdr("TableName"), "", True)
							.TableEntry = SqlConnectionManager.GetStringValue(rdr("TableEntry"), "", True)
							.Description = SqlConnectionManager.GetStringValue(rdr("Description"), "", True)
							.Status = SqlConnectionManager.GetStringValue(rdr("Status"), "", True)
							.TimeStamp = SqlConnectionManager.GetDateValue(rdr("TimeStamp"), #1/1/1900#)
						End With
						plstTableMaster.Add(TableMst)
					End While
					fSuccess = True
				End Using
			End Using
		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Error, "Error in GetTableMaster by TableName {0}", ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Reads the whole table with no filter and no ordering, using the same column defaults as the
	''' other overloads.
	''' </summary>
	Private Shared Function GetTableMaster(cnx As SqlConnection, ByRef ErrMsg As String,
																						 ByRef plstTableMaster As List(Of TableMaster)) As Boolean
		Dim fSuccess As Boolean = False
		plstTableMaster = New List(Of TableMaster)
		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "SELECT RecordId, TableName, TableEntry, Description, Status, TimeStamp " +
													"FROM [TableMaster] "
				Using rdr As SqlDataReader = cmd.ExecuteReader
					While rdr.Read
						Dim TableMst As New TableMaster
						With TableMst
							.RecordId = SqlConnectionManager.GetIntegerValue(rdr("RecordId"), 0)
							.TableName = SqlConnectionManager.GetStringValue(rdr("TableName"), "", True)
							.TableEntry = SqlConnectionManager.GetStringValue(rdr("TableEntry"), "", True)
							.Description = SqlConnectionManager.GetStringValue(rdr("Description"), "", True)
							.Status = SqlConnectionManager.GetStringValue(rdr("Status"), "", True)
							.TimeStamp = SqlConnectionManager.GetDateValue(rdr("TimeStamp"), #1/1/1900#)
						End With
						plstTableMaster.Add(TableMst)
					End While
					fSuccess = True
				End Using
			End Using
		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Error, "Error in GetTableMaster {0}", ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Logs the station off from Core
	''' </summary>
	''' <param name="cnx">Active SQL Connection</param>
	''' <param name="StnMast">StationMaster object</param>
	''' <returns>Boolean True = Success, False=Error</returns>
	''' <remarks></remarks>
	Private Shared Function LogOffMappedStation(cnx As SqlConnection, ByRef StnMast As StationMaster) As Boolean
		' Updates the caller's object before the database, through ByRef, so it reflects the
		' logout even if the UPDATE fails. Success requires exactly one row matched by Name; two
		' rows sharing a name would both change yet report False.
		Dim fIsSuccess As Boolean = False
		StnMast.AuthToken = Nothing
		StnMast.AuthTimestamp = DateTime.Now
		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "UPDATE [StationMaster] " +
													"SET AuthToken=NULL, AuthTimestamp=@AuthTimestamp " +
													"WHERE Name=@Name"
				cmd.Parameters.AddWithValue("@AuthTimestamp", StnMast.AuthTimestamp)
				cmd.Parameters.AddWithValue("@Name", StnMast.Name)
				fIsSuccess = (cmd.ExecuteNonQuery = 1)
			End Using
		Catch ex As Exception
			fIsSuccess = False
			AppLogger.LogMsg(LogLevel.Error, "Error Logging Off Station {0}: {1}", StnMast.ToString, ex.Message)
		End Try
		Return fIsSuccess
	End Function

	''' <summary>
	''' Writes the login fields for the row matched by Name and returns True only when exactly one
	''' row changed. Exceptions are logged and become False.
	''' </summary>
	Friend Shared Function UpdateMappedStationStatus(cnx As SqlConnection, StationMaster As StationMaster) As Boolean
		Dim fIsSuccess As Boolean = False
		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "UPDATE [StationMaster] " +
													"SET IPAddress=@IPAddress, AuthToken=@AuthToken, " +
													"AuthTimestamp=@AuthTimestamp " +
													"WHERE Name=@Name"

				cmd.Parameters.AddWithValue("@IPAddress", StationMaster.IPAddress)
				cmd.Parameters.AddWithValue("@AuthToken", StationMaster.AuthToken)
				cmd.Parameters.AddWithValue("@AuthTimestamp", StationMaster.AuthTimestamp)
				cmd.Parameters.AddWithValue("@Name", StationMaster.Name)

				fIsSuccess = (cmd.ExecuteNonQuery = 1)
			End Using
			AppLogger.LogMsg(LogLevel.Debug, "Station Map Update Completed")
		Catch ex As Exception
			fIsSuccess = False
			AppLogger.LogMsg(LogLevel.Error, "Error Updating Station Map Status to Table: {0}", ex.Message)
		End Try
		Return fIsSuccess

	End Function

	''' <summary>
	''' Logs the station off from Core using its own connection
	''' </summary>
	''' <param name="StnMaster">StationMaster object</param>
	''' <returns>Boolean True = Success, False=Error</returns>
	''' <remarks></remarks>
	Friend Shared Function LogOffStation(StnMaster As StationMaster) As Boolean
		' Wrapper that opens its own connection for callers with none. It returns False when the
		' connection cannot be opened.
		Dim fIsSuccess As Boolean = False
		Try
			Using cnx As New SqlConnection(CoreDBConnect)
				If TryCoreDBConnect(cnx) Then
					fIsSuccess = LogOffMappedStation(cnx, StnMaster)
				End If
				If cnx.State = ConnectionState.Open Then cnx.Close()
			End Using
		Catch ex As Exception
			fIsSuccess = False
			AppLogger.LogMsg(LogLevel.Error, "Error Logging Off Station: {0}", ex)
		End Try
		Return fIsSuccess
	End Function

	''' <summary>
	''' Sets IPAddress to NULL on every StationMaster row and leaves AuthToken untouched, so tokens
	''' stay valid. It returns True even when the table is empty.
	''' </summary>
	Friend Shared Function ClearAllMappedStationStatus() As Boolean
		Dim fSuccess As Boolean = False
		Try
			Using cnx As New SqlConnection(CoreDBConnect)
				If TryCoreDBConnect(cnx) Then
					Using cmd As New SqlCommand("UPDATE [StationMaster] SET IPAddress = NULL;", cnx)
						cmd.ExecuteNonQuery()
						fSuccess = True
					End Using
				End If
				If cnx.State = ConnectionState.Open Then cnx.Close()
			End Using
		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Fatal, "Error Clearing all Mapped Stations Event: {0}", ex)
			fSuccess = False
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Inserts the Initialization record inside the active transaction
	''' </summary>
	''' <param name="cmd">Active SQL Command Object</param>
	''' <param name="Init">Initialization Observation</param>
	''' <param name="ErrMsg">String Value that will contain Error Messages of the Function Exiting with an error.</param>
	''' <returns>Returns a boolean True to indicate a successful operation, False if not</returns>
	''' <remarks></remarks>
	Private Function InsertInitialization(cmd As SqlCommand, Init As Observation, ByVal ErrMsg As String) As Boolean

		' Builds the InitializationLog insert on the caller's transaction-enlisted command. It
		' converts the tag itself and uses fewer columns than ObservationLog: there is no Portal,
		' UserId, TagType, UnitID or CartID.
		Dim fSuccess As Boolean = False

		Try
			AppLogger.LogMsg(LogLevel.Debug, "LogInitialization Inside Transaction Start.")
			cmd.Parameters.Clear()
			cmd.CommandText = "INSERT INTO [InitializationLog](FilterValue, StationName, Antenna, ObsType, ErrorCode, Code1, ObservationTime, EPCData, SerializedTID) " +
												"VALUES(@FilterValue, @StationName, @Antenna, @ObsType, @ErrorCode, @Code1, @ObservationTime, @EPCData, @SerializedTID)"
			Dim TagData As Zenvilix128 = Nothing
			Dim nExecRet As Integer
			Try
				TagData = Zenvilix128.TryConvertTagHexToZenvilix128(Init.TagId.GetHexStringFull)
			Catch ex As Exception
				AppLogger.LogMsg(LogLevel.Error, "Unable to convert the Initialization Tag: {0}", ex.Message)
			End Try
			If TagData IsNot Nothing Then
				' If the tag's filter value cannot convert to an unsigned 16-bit number, CUShort
				' throws, the outer Catch handles it, and the insert fails. A tag that could not
				' be converted at all stores NULL instead.
				cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@FilterValue", CUShort(TagData.FilterValue)))
			Else
				cmd.Parameters.AddWithValue("@FilterValue", DBNull.Value)
			End If
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@StationName", Init.StationName, 20, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Antenna", Init.Antenna))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ObsType", Init.ObsTypeAsCode, 5, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ErrorCode", Init.ErrorCode))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Code1", Init.Code1, 50, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ObservationTime", Init.ObservationTime, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@EPCData", Init.EPCData, 37, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SerializedTID", Init.SerializedTID, 50, True))
			cmd.CommandText = "INSERT INTO [InitializationLog](FilterValue, StationName, Antenna, ObsType, ErrorCode, Code1, ObservationTime, EPCData, SerializedTID) " +
												"VALUES(@FilterValue, @StationName, @Antenna, @ObsType, @ErrorCode, @Code1, @ObservationTime, @EPCData, @SerializedTID)"
			nExecRet = 0
			If cmd.Connection.State <> ConnectionState.Open Then cmd.Connection.Open()
			nExecRet = cmd.ExecuteNonQuery
			AppLogger.LogMsgUncond(LogLevel.Debug, "{0}", cmd.CommandText)
			AppLogger.LogMsgUncond(LogLevel.Debug, "Insert Initialization Query Exec Return {0} ", nExecRet.ToString)
			If nExecRet > 0 Then fSuccess = True
			AppLogger.LogMsgUncond(LogLevel.Debug, "Insert Initialization Transaction Back to Caller {0}: ", fSuccess.ToString)

		Catch ex As Exception
			fSuccess = False
			ErrMsg = ex.Message
			AppLogger.LogMsg(LogLevel.Fatal, "Error Executing Initialization {0} Transaction: {1}",
											Init.ToString, ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Gets the RFID Tag Reads logged for a Station
	''' </summary>
	''' <param name="cnx">Active SQL Connection Object</param>
	''' <param name="StationName">Name of the Station</param>
	''' <param name="plstTagReadInfo">List to hold the resulting tag reads</param>
	''' <returns>True if rows were read, False if not</returns>
	''' <remarks></remarks>
	Private Function GetRFIDTags_All(cnx As SqlConnection, StationName As String, ByRef plstTagReadInfo As List(Of RFIDTagReadInfo)) As Boolean
		' Builds one RFIDTagReadInfo per ObservationLog row for the station. Portal and PalletId
		' are read as text and converted with CInt and CULng, so a non-numeric value throws, ends
		' the read and returns False. NULL portals become "0" and then 0, and a NULL Antenna or
		' ErrorCode becomes -1.
		Dim fSuccess As Boolean = False
		plstTagReadInfo = New List(Of RFIDTagReadInfo)
		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "SELECT ObservationTime, EPCData, SerializedTID, Portal, StationName, Antenna, " +
													"ObsType, ErrorCode, Code1, PalletId " +
													"FROM [ObservationLog] " +
													"WHERE StationName=@StationName"
				cmd.Parameters.AddWithValue("@StationName", StationName)
				Using rdr As SqlDataReader = cmd.ExecuteReader
					While rdr.Read
						Dim TagRead As New RFIDTagReadInfo
						With TagRead
							.ObservationTime = SqlConnectionManager.GetDateValue(rdr("ObservationTime"), #1/1/1900#)
							.EPCData = SqlConnectionManager.GetStringValue(rdr("EPCData"), "", True)
							.SerializedTID = SqlConnectionManager.GetStringValue(rdr("SerializedTID"), "0", True)
							.Portal = CInt(SqlConnectionManager.GetStringValue(rdr("Portal"), "0", True))
							.StationName = SqlConnectionManager.GetStringValue(rdr("StationName"), "", True)
							.Antenna = SqlConnectionManager.GetIntegerValue(rdr("Antenna"), -1)
							.SetObsType(SqlConnectionManager.GetStringValue(rdr("ObsType"), "", True))
							.ErrorCode = SqlConnectionManager.GetIntegerValue(rdr("ErrorCode"), -1)
							.Code1 = SqlConnectionManager.GetStringValue(rdr("Code1"), "", True)
							.PalletId = CULng(SqlConnectionManager.GetStringValue(rdr("PalletId"), "0", True))
						End With
						plstTagReadInfo.Add(TagRead)
					End While
					fSuccess = True
				End Using
			End Using
		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Error, "Error in GetRFIDTags_All {0}", ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Inserts the Observation record inside the active transaction
	''' </summary>
	''' <param name="cmd">Active SQL Command Object</param>
	''' <param name="TagData">Converted Tag, Nothing if the tag could not be converted</param>
	''' <param name="Obs">Observation to be logged</param>
	''' <param name="ErrMsg">String Value that will contain Error Messages of the Function Exiting with an error.</param>
	''' <returns>Returns a boolean True to indicate a successful operation, False if not</returns>
	''' <remarks></remarks>
	Private Shared Function InsertObservation(cmd As SqlCommand, TagData As Zenvilix128, Obs As Observation, ByRef ErrMsg As String) As Boolean

		' Fills the ObservationLog insert on the caller's transaction-enlisted command. A Nothing
		' TagData gives a NULL FilterValue. Any exception text is returned through ErrMsg, which
		' is passed ByRef.
		Dim fSuccess As Boolean = False

		Try
			AppLogger.LogMsg(LogLevel.Debug, "LogObservation Inside Transaction Start.")
			cmd.Parameters.Clear()
			cmd.CommandText = "INSERT INTO [ObservationLog](FilterValue, StationName, Portal, Antenna, ObsType, UserId, ErrorCode, Code1, " +
												"ObservationTime, EPCData, SerializedTID, TagType, UnitID, CartID) " +
												"VALUES(@FilterValue, @StationName, @Portal, @Antenna, @ObsType, @UserId, @ErrorCode, @Code1, " +
												"@ObservationTime, @EPCData, @SerializedTID, @TagType, @UnitID, @CartID)"
			' CUShort throws if the filter value does not fit an unsigned 16-bit number, and the
			' Catch below turns that into a failed insert.
			If TagData IsNot Nothing Then
				cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@FilterValue", CUShort(TagData.FilterValue)))
			Else
				cmd.Parameters.AddWithValue("@FilterValue", DBNull.Value)
			End If
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@StationName", Obs.StationName, 30, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Portal", Obs.Portal, 30, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Antenna", Obs.Antenna))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ObsType", Obs.ObsTypeAsCode, 5, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@UserId", Obs.UserId, 20, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ErrorCode", Obs.ErrorCode))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@Code1", Obs.Code1, 50, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@ObservationTime", Obs.ObservationTime, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@EPCData", Obs.EPCData, 37, False))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@SerializedTID", Obs.SerializedTID, 50, True))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@TagType", Obs.TagType))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@UnitID", Obs.UnitID))
			cmd.Parameters.Add(SqlConnectionManager.AsSqlParameter("@CartID", Obs.CartID, 30, True))
			cmd.CommandText = "INSERT INTO [ObservationLog](FilterValue, StationName, Portal, Antenna, ObsType, UserId, ErrorCode, Code1, " +
												"ObservationTime, EPCData, SerializedTID, TagType, UnitID, CartID) " +
												"VALUES(@FilterValue, @StationName, @Portal, @Antenna, @ObsType, @UserId, @ErrorCode, @Code1, " +
												"@ObservationTime, @EPCData, @SerializedTID, @TagType, @UnitID, @CartID)"
			Dim nExecRet As Integer = 0
			If cmd.Connection.State <> ConnectionState.Open Then cmd.Connection.Open()
			nExecRet = cmd.ExecuteNonQuery
			AppLogger.LogMsgUncond(LogLevel.Debug, "{0}", cmd.CommandText)
			AppLogger.LogMsgUncond(LogLevel.Debug, "Insert Observation Query Exec Return {0} ", nExecRet.ToString)
			If nExecRet > 0 Then fSuccess = True
			AppLogger.LogMsgUncond(LogLevel.Debug, "Insert Observation Transaction Back to Caller {0}: ", fSuccess.ToString)

		Catch ex As Exception
			fSuccess = False
			ErrMsg = ex.Message
			AppLogger.LogMsg(LogLevel.Fatal, "Error Executing Observation {0} Transaction: {1}",
											Obs.ToString, ex.Message)
		End Try
		Return fSuccess
	End Function

	''' <summary>
	''' Inserts a new Station Master row.
	''' </summary>
	''' <param name="StnMaster">Station to be inserted</param>
	''' <returns>True if the row was inserted, False if not</returns>
	''' <remarks></remarks>
	Friend Shared Function InsertStation(StnMaster As StationMaster) As Boolean

		' Inserts a new station row on its own connection. CreationDate is always the server's
		' current time, whatever the object holds, and AuthToken is not among the inserted
		' columns. Success requires exactly one inserted row.
		Dim fIsSuccess As Boolean = False

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("INSERT INTO [StationMaster] " +
																			"(Name, Description, CreationDate, ActivationKey, LicenseKey, IPAddress, AuthTimestamp, TagMgrTimeOut, TagMgrDupTime, StationType) " +
																			"VALUES(@Name, @Description, @CreationDate, @ActivationKey, @LicenseKey, @IPAddress, @AuthTimestamp, @TagMgrTimeOut, @TagMgrDupTime, @StationType)", cnx)
						cmd.Parameters.AddWithValue("@Name", StnMaster.Name)
						cmd.Parameters.AddWithValue("@Description", StnMaster.Description)
						cmd.Parameters.AddWithValue("@CreationDate", DateTime.Now)
						cmd.Parameters.AddWithValue("@ActivationKey", StnMaster.ActivationKey)
						cmd.Parameters.AddWithValue("@LicenseKey", StnMaster.LicenseKey)
						cmd.Parameters.AddWithValue("@IPAddress", StnMaster.IPAddress)
						cmd.Parameters.AddWithValue("@AuthTimestamp", StnMaster.AuthTimestamp)
						cmd.Parameters.AddWithValue("@TagMgrTimeOut", StnMaster.TagMgrTimeOut)
						cmd.Parameters.AddWithValue("@TagMgrDupTime", StnMaster.TagMgrDupTime)
						cmd.Parameters.AddWithValue("@StationType", StnMaster.StationType)
						fIsSuccess = (cmd.ExecuteNonQuery = 1)
					End Using
				Catch ex As Exception
					AppLogger.LogMsg(LogLevel.Error, "Error Inserting Station Master Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Returns the StationMaster List
	''' </summary>
	''' <param name="plstStationMaster">High Level List of Station Masters</param>
	''' <returns>True if SUccessful, False if not</returns>
	''' <remarks></remarks>
	Friend Shared Function GetStationMasterList(ByRef plstStationMaster As List(Of StationMaster)) As Boolean

		' Replaces the caller's list up front, then fills it in Name order. Only AuthToken is read
		' with the flag set to True, unlike every other text column here. On any failure it
		' returns False with whatever rows were read.
		Dim fSuccess As Boolean = False
		plstStationMaster = New List(Of StationMaster)

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("SELECT Name, Description, CreationDate, LicenseKey, " +
																			"ActivationKey, IPAddress, AuthToken, AuthTimestamp, " +
																			"TagMgrTimeOut, TagMgrDupTime, StationType " +
																			"FROM [StationMaster] " +
																			"ORDER BY Name", cnx)
						Using rdr As SqlDataReader = cmd.ExecuteReader
							While rdr.Read
								Dim StnMaster As New StationMaster
								With StnMaster

									.Name = SqlConnectionManager.GetStringValue(rdr("Name"), Nothing, False)
									.Description = SqlConnectionManager.GetStringValue(rdr("Description"), Nothing, False)
									.CreationDate = SqlConnectionManager.GetDateValue(rdr("CreationDate"), Date.MinValue)
									.LicenseKey = SqlConnectionManager.GetStringValue(rdr("LicenseKey"), Nothing, False)
									.ActivationKey = SqlConnectionManager.GetStringValue(rdr("ActivationKey"), Nothing, False)
									.IPAddress = SqlConnectionManager.GetStringValue(rdr("IPAddress"), Nothing, False)
									.AuthToken = SqlConnectionManager.GetStringValue(rdr("AuthToken"), Nothing, True)
									.AuthTimestamp = SqlConnectionManager.GetDateValue(rdr("AuthTimestamp"), Date.MinValue)
									.TagMgrTimeOut = SqlConnectionManager.GetIntegerValue(rdr("TagMgrTimeOut"), 0)
									.TagMgrDupTime = SqlConnectionManager.GetIntegerValue(rdr("TagMgrDupTime"), 0)
									.StationType = SqlConnectionManager.GetStringValue(rdr("StationType"), Nothing, False)
								End With
								plstStationMaster.Add(StnMaster)
							End While
							fSuccess = True
						End Using
					End Using
				Catch ex As Exception
					fSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error executing get station master List {0}", ex.Message)
				End Try

			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using
		Return fSuccess

	End Function

	''' <summary>
	''' Gets information on a single Station by its activation key.
	''' </summary>
	''' <param name="cnx">Active SQL Connection Object</param>
	''' <param name="ActivationKey">Activation Key of the Station</param>
	''' <returns>Returns the information object for the station, flagged with an error if the station is not known</returns>
	''' <remarks></remarks>
	Friend Shared Function GetStationByActivationKey(cnx As SqlConnection, ActivationKey As String) As StationMaster

		' Starts flagged InvalidStationNumber. A found row clears the flag and fills the object,
		' no row sets NotFound, and an exception sets DatabaseError with its message. If several
		' rows share the key, only the first one read is used.
		Dim StnMaster As New StationMaster(ErrorCode.InvalidStationNumber, "Unknown Station")

		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "SELECT Name, Description, CreationDate, " +
														"ActivationKey, LicenseKey, " +
														"IPAddress, AuthToken, AuthTimestamp, " +
														"TagMgrTimeOut, TagMgrDupTime, StationType " +
														"FROM [StationMaster] " +
														"WHERE ActivationKey=@ActivationKey"
				cmd.Parameters.AddWithValue("@ActivationKey", ActivationKey)
				Using rdr As SqlDataReader = cmd.ExecuteReader
					If rdr.Read Then
						StnMaster.ClearError()

						With StnMaster
							.Name = SqlConnectionManager.GetStringValue(rdr("Name"), Nothing, False)
							.Description = SqlConnectionManager.GetStringValue(rdr("Description"), Nothing, False)
							.CreationDate = SqlConnectionManager.GetDateValue(rdr("CreationDate"), Date.MinValue)
							.ActivationKey = SqlConnectionManager.GetStringValue(rdr("ActivationKey"), Nothing, False)
							.LicenseKey = SqlConnectionManager.GetStringValue(rdr("LicenseKey"), Nothing, False)
							.IPAddress = SqlConnectionManager.GetStringValue(rdr("IPAddress"), Nothing, False)
							.AuthToken = SqlConnectionManager.GetStringValue(rdr("AuthToken"), Nothing, False)
							.AuthTimestamp = SqlConnectionManager.GetDateValue(rdr("AuthTimestamp"), Date.MinValue)
							.TagMgrTimeOut = SqlConnectionManager.GetIntegerValue(rdr("TagMgrTimeOut"), 0)
							.TagMgrDupTime = SqlConnectionManager.GetIntegerValue(rdr("TagMgrDupTime"), 0)
							.StationType = SqlConnectionManager.GetStringValue(rdr("StationType"), Nothing, False)
						End With
					Else
						StnMaster.SetError(ErrorCode.NotFound, "Station Not Found")
					End If
				End Using
			End Using
		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Error, "Error Getting the Station Information by Activation Key - Exception: {0}", ex)
			StnMaster.SetError(ErrorCode.DatabaseError, ex.Message)
		End Try
		Return StnMaster
	End Function

	''' <summary>
	''' Gets the Station that holds the given AuthToken.
	''' </summary>
	''' <param name="cnx">Active SQL Connection Object</param>
	''' <param name="AuthToken">Authorization Token to be tested</param>
	''' <returns>The Station, flagged with an error if the token is not known</returns>
	''' <remarks></remarks>
	Private Shared Function GetStationByAuth(cnx As SqlConnection, AuthToken As String) As StationMaster

		' Returns a new object for each outcome and never returns Nothing. A found row gives an
		' unflagged station, an unknown token gives NotAuthorized with the text "Station Not
		' Logged On", and an exception leaves the initial InvalidStationNumber flag.
		Dim StnMaster As New StationMaster(ErrorCode.InvalidStationNumber, "Unknown Station")

		Try
			Using cmd As SqlCommand = cnx.CreateCommand
				cmd.CommandText = "SELECT Name, Description, CreationDate, " +
														"ActivationKey, LicenseKey, " +
														"IPAddress, AuthToken, AuthTimestamp, " +
														"TagMgrTimeOut, TagMgrDupTime, StationType " +
														"FROM [StationMaster] " +
														"WHERE AuthToken=@AuthToken"
				cmd.Parameters.AddWithValue("@AuthToken", AuthToken)
				Using rdr As SqlDataReader = cmd.ExecuteReader
					If rdr.Read Then
						StnMaster = New StationMaster
						With StnMaster
							.Name = SqlConnectionManager.GetStringValue(rdr("Name"), Nothing, False)
							.Description = SqlConnectionManager.GetStringValue(rdr("Description"), Nothing, False)
							.CreationDate = SqlConnectionManager.GetDateValue(rdr("CreationDate"), Date.MinValue)
							.ActivationKey = SqlConnectionManager.GetStringValue(rdr("ActivationKey"), Nothing, False)
							.LicenseKey = SqlConnectionManager.GetStringValue(rdr("LicenseKey"), Nothing, False)
							.IPAddress = SqlConnectionManager.GetStringValue(rdr("IPAddress"), Nothing, False)
							.AuthToken = SqlConnectionManager.GetStringValue(rdr("AuthToken"), Nothing, False)
							.AuthTimestamp = SqlConnectionManager.GetDateValue(rdr("AuthTimestamp"), Date.MinValue)
							.TagMgrTimeOut = SqlConnectionManager.GetIntegerValue(rdr("TagMgrTimeOut"), 0)
							.TagMgrDupTime = SqlConnectionManager.GetIntegerValue(rdr("TagMgrDupTime"), 0)
							.StationType = SqlConnectionManager.GetStringValue(rdr("StationType"), Nothing, False)
						End With
					Else
						StnMaster = New StationMaster(ErrorCode.NotAuthorized, "Station Not Logged On")
					End If
				End Using
			End Using
		Catch ex As Exception
			AppLogger.LogMsg(LogLevel.Error, "Error Getting the Station by AuthToken {0}", ex)
		End Try
		Return StnMaster
	End Function

	''' <summary>
	''' Saves the information on a single Station by name.
	''' </summary>
	''' <param name="StnMaster">Station information</param>
	''' <returns>True if the row was written, False if not</returns>
	''' <remarks></remarks>
	Friend Shared Function AddStation(StnMaster As StationMaster) As Boolean

		' Despite its name, this runs an UPDATE matched by Name and adds no row. It returns True
		' only when exactly one existing row changed, so a station that does not yet exist yields
		' False.
		Dim fIsSuccess As Boolean = False
		AppLogger.LogMsg(LogLevel.Debug, "Adding Client Activation Key {0}", StnMaster.IPAddress)

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As SqlCommand = cnx.CreateCommand
						cmd.CommandText = "UPDATE [StationMaster] " +
															"SET Description=@Description, ActivationKey=@ActivationKey, " +
															"LicenseKey=@LicenseKey, IPAddress=@IPAddress, " +
															"TagMgrTimeOut=@TagMgrTimeOut, TagMgrDupTime=@TagMgrDupTime, " +
															"Name=@Name, StationType=@StationType " +
															"WHERE Name=@Name"

						cmd.Parameters.AddWithValue("@Description", StnMaster.Description)
						cmd.Parameters.AddWithValue("@ActivationKey", StnMaster.ActivationKey)
						cmd.Parameters.AddWithValue("@LicenseKey", StnMaster.LicenseKey)
						cmd.Parameters.AddWithValue("@IPAddress", StnMaster.IPAddress)
						cmd.Parameters.AddWithValue("@TagMgrTimeOut", StnMaster.TagMgrTimeOut)
						cmd.Parameters.AddWithValue("@TagMgrDupTime", StnMaster.TagMgrDupTime)
						cmd.Parameters.AddWithValue("@Name", StnMaster.Name)
						cmd.Parameters.AddWithValue("@StationType", StnMaster.StationType)

						fIsSuccess = (cmd.ExecuteNonQuery = 1)
					End Using
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error adding Station Master Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Deletes a single Station by name.
	''' </summary>
	''' <param name="ActivationKey">Name of the Station to be deleted</param>
	''' <returns>True if the row was deleted, False if not</returns>
	''' <remarks></remarks>
	Friend Shared Function DeleteStation(ActivationKey As String) As Boolean

		' The argument is compared with the Name column. Success requires exactly one deleted row.
		Dim fIsSuccess As Boolean = False

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("DELETE FROM [StationMaster] " +
																			"WHERE Name=@Name", cnx)
						cmd.Parameters.Add(New SqlClient.SqlParameter("@Name", ActivationKey))
						fIsSuccess = (cmd.ExecuteNonQuery = 1)
					End Using
				Catch ex As Exception
					AppLogger.LogMsg(LogLevel.Error, "Error Deleting Station Master Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Updates the information on a single Station by name.
	''' </summary>
	''' <param name="StnMaster">Station information</param>
	''' <returns>True if the row was updated, False if not</returns>
	''' <remarks></remarks>
	Friend Shared Function UpdateStationMaster(StnMaster As StationMaster) As Boolean

		' Rewrites the configurable columns of the row matched by Name, leaving the auth token and
		' timestamp alone. True only when exactly one row changed.
		Dim fIsSuccess As Boolean = False
		AppLogger.LogMsg(LogLevel.Debug, "Updating Client Activation Key {0}", StnMaster.IPAddress)

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As SqlCommand = cnx.CreateCommand
						cmd.CommandText = "UPDATE [StationMaster] " +
															"SET Description=@Description, ActivationKey=@ActivationKey, " +
															"LicenseKey=@LicenseKey, IPAddress=@IPAddress, " +
															"TagMgrTimeOut=@TagMgrTimeOut, TagMgrDupTime=@TagMgrDupTime, " +
															"Name=@Name, StationType=@StationType " +
															"WHERE Name=@Name"

						cmd.Parameters.AddWithValue("@Description", StnMaster.Description)
						cmd.Parameters.AddWithValue("@ActivationKey", StnMaster.ActivationKey)
						cmd.Parameters.AddWithValue("@LicenseKey", StnMaster.LicenseKey)
						cmd.Parameters.AddWithValue("@IPAddress", StnMaster.IPAddress)
						cmd.Parameters.AddWithValue("@TagMgrTimeOut", StnMaster.TagMgrTimeOut)
						cmd.Parameters.AddWithValue("@TagMgrDupTime", StnMaster.TagMgrDupTime)
						cmd.Parameters.AddWithValue("@Name", StnMaster.Name)
						cmd.Parameters.AddWithValue("@StationType", StnMaster.StationType)

						fIsSuccess = (cmd.ExecuteNonQuery = 1)
					End Using
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error updating Station Master Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	Friend Shared Function AddAntenna(AntMaster As AntennaMaster) As Boolean

		' Enabled is stored as a Short, 1 or 0, and TimeStamp is always the server's current time.
		' Success requires exactly one inserted row.
		Dim fIsSuccess As Boolean = False

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("INSERT INTO [AntennaMaster] " +
																			"(StationName, PortalName, AntennaID, RFIDAntenna, TxPower, RxSensitivity, Enabled, TimeStamp) " +
																			"VALUES(@StationName, @PortalName, @AntennaID, @RFIDAntenna, @TxPower, @RxSensitivity, @Enabled, @TimeStamp)", cnx)

						cmd.Parameters.AddWithValue("@StationName", AntMaster.StationName)
						cmd.Parameters.AddWithValue("@PortalName", AntMaster.PortalName)
						cmd.Parameters.AddWithValue("@AntennaID", AntMaster.AntennaID)
						cmd.Parameters.AddWithValue("@RFIDAntenna", AntMaster.RFIDAntenna)
						cmd.Parameters.AddWithValue("@TxPower", AntMaster.TxPower)
						cmd.Parameters.AddWithValue("@RxSensitivity", AntMaster.RxSensitivity)
						Dim Enabled As Short = 1
						If Not AntMaster.Enabled Then Enabled = 0
						cmd.Parameters.AddWithValue("@Enabled", Enabled)
						cmd.Parameters.AddWithValue("@TimeStamp", DateTime.Now)

						fIsSuccess = (cmd.ExecuteNonQuery = 1)
					End Using
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error adding Antenna Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Returns a comma separated list of the Antenna IDs for a given Station
	''' </summary>
	''' <param name="StationName">Name for Station Detailing</param>
	''' <param name="RetList">Receives the list of antenna ID's</param>
	''' <returns>True if successful, False if not</returns>
	''' <remarks></remarks>
	Friend Shared Function GetAntennaIDList(StationName As String, ByRef RetList As String) As Boolean

		' Builds a comma-separated list of antenna ids. For ids 1, 2 and 3 the loop gives "1, 2,
		' 3, ", trimming spaces gives "1, 2, 3," and trimming commas gives "1, 2, 3"; no rows
		' gives an empty string. If the connection fails, RetList is left as the caller passed it.
		Dim fIsSuccess As Boolean = False
		Dim strAntennaList As New List(Of String)

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Dim strList As String = String.Empty
					Using cmd As New SqlCommand("SELECT AntennaID FROM [AntennaMaster] " +
																			"WHERE StationName=@StationName", cnx)
						cmd.Parameters.AddWithValue("@StationName", StationName)
						AppLogger.LogMsg(LogLevel.Debug, "ObjectString Value of Station Name {0}", StationName.Trim)

						Using rdr As SqlDataReader = cmd.ExecuteReader

							While rdr.Read

								Dim ais As New AntennaMaster
								ais.AntennaID = SqlConnectionManager.GetIntegerValue(rdr("AntennaID"), 0)
								strList &= ais.AntennaID.ToString & ", "
								AppLogger.LogMsg(LogLevel.Debug, "Antenna ID from Query: {0} Result String List {1}",
																 ais.AntennaID.ToString, strList)
								ais = Nothing

							End While
							fIsSuccess = True
						End Using
					End Using
					strList = strList.TrimEnd(" "c)
					strList = strList.TrimEnd(","c)
					RetList = strList
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error getting Antenna Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		AppLogger.LogMsg(LogLevel.Debug, "Returning From GetAntennaList Result string List value {0}", RetList)
		Return fIsSuccess
	End Function

	''' <summary>
	''' Gets information on a single Antenna of a Station.
	''' </summary>
	''' <param name="StationName">Name for Station Detailing</param> 
	''' <param name="AntennaID">Antenna ID on the Station</param> 
	''' <returns>Returns the information object for the Antenna.  Nothing if the antenna is not known</returns>
	''' <remarks></remarks>
	Friend Shared Function GetAntennaIDPortal(StationName As String, AntennaID As Integer) As AntennaMaster

		' The result of Read is not checked. With no matching row, reading a column throws and the
		' Catch returns Nothing. A NULL RFIDAntenna comes back as Nothing, which CInt turns into
		' 0.
		Dim pAnt As AntennaMaster = Nothing
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("SELECT StationName, PortalName, AntennaID, RFIDAntenna, TxPower, " +
																			"RxSensitivity, Enabled, TimeStamp FROM [AntennaMaster] " +
																			"WHERE StationName=@StationName AND AntennaID=@AntennaID;", cnx)
						cmd.Parameters.AddWithValue("@StationName", StationName)
						cmd.Parameters.AddWithValue("@AntennaID", AntennaID)

						Using rdr As SqlDataReader = cmd.ExecuteReader
							rdr.Read()
							pAnt = New AntennaMaster With {
														.StationName = SqlConnectionManager.GetStringValue(rdr("StationName"), Nothing, False),
														.PortalName = SqlConnectionManager.GetStringValue(rdr("PortalName"), Nothing, False),
														.AntennaID = SqlConnectionManager.GetIntegerValue(rdr("AntennaID"), 0),
														.RFIDAntenna = CInt(SqlConnectionManager.GetStringValue(rdr("RFIDAntenna"), Nothing, False)),
														.TxPower = CSng(SqlConnectionManager.GetDoubleValue(rdr("TxPower"), 0)),
														.RxSensitivity = SqlConnectionManager.GetIntegerValue(rdr("RxSensitivity"), 0),
														.Enabled = SqlConnectionManager.GetBooleanValue(rdr("Enabled"), False),
														.TimeStamp = SqlConnectionManager.GetDateValue(rdr("TimeStamp"), Date.MinValue)
													}
						End Using
					End Using
				Catch ex As Exception
					pAnt = Nothing
					AppLogger.LogMsg(LogLevel.Error, "Error getting Antenna Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using
		Return pAnt
	End Function

	''' <summary>
	''' List of Antennas by the Station Name.
	''' </summary>
	''' <param name="StationName">Name for Station Detailing</param> 
	''' <param name="pAntennaList">Object to hold the resulting antenna object List</param> 
	''' <returns>True/False Indicating success or not</returns>
	''' <remarks></remarks>
	Friend Shared Function GetAntennaListByStation(StationName As String, ByRef pAntennaList As List(Of AntennaMaster)) As Boolean

		' Replaces the caller's list before querying, so it gets an empty list, not Nothing, on
		' failure. Returns True once every row has been read, even when there are none.
		Dim fIsSuccess As Boolean = False
		pAntennaList = New List(Of AntennaMaster)
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("SELECT StationName, PortalName, AntennaID, RFIDAntenna, TxPower, " +
																			"RxSensitivity, Enabled, TimeStamp FROM [AntennaMaster] " +
																			"WHERE StationName=@StationName", cnx)
						cmd.Parameters.AddWithValue("@StationName", StationName)
						Using rdr As SqlDataReader = cmd.ExecuteReader

							While rdr.Read

								Dim pAnt As New AntennaMaster
								pAnt.StationName = SqlConnectionManager.GetStringValue(rdr("StationName"), Nothing, False)
								pAnt.PortalName = SqlConnectionManager.GetStringValue(rdr("PortalName"), Nothing, False)
								pAnt.AntennaID = SqlConnectionManager.GetIntegerValue(rdr("AntennaID"), 0)
								pAnt.RFIDAntenna = CInt(SqlConnectionManager.GetStringValue(rdr("RFIDAntenna"), Nothing, False))
								pAnt.TxPower = CSng(SqlConnectionManager.GetDoubleValue(rdr("TxPower"), 0))
								pAnt.RxSensitivity = SqlConnectionManager.GetIntegerValue(rdr("RxSensitivity"), 0)
								pAnt.Enabled = SqlConnectionManager.GetBooleanValue(rdr("Enabled"), False)
								pAnt.TimeStamp = SqlConnectionManager.GetDateValue(rdr("TimeStamp"), Date.MinValue)
								pAntennaList.Add(pAnt)
							End While
							fIsSuccess = True
						End Using
					End Using
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error getting Antenna Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' List of Antennas by the Station Name and Portal Name.
	''' </summary>
	''' <param name="StationName">Name for Station Detailing</param> 
	''' <param name="PortalName">Name of the Portal on the Station</param> 
	''' <param name="pAntennaList">Object to hold the resulting antenna object List</param> 
	''' <returns>True/False Indicating success or not</returns>
	''' <remarks></remarks>
	Friend Shared Function GetAntennaListByPortal(StationName As String, PortalName As String, ByRef pAntennaList As List(Of AntennaMaster)) As Boolean

		' Selects neither Enabled nor TimeStamp, so those properties stay at the AntennaMaster
		' defaults in every returned object.
		Dim fIsSuccess As Boolean = False
		pAntennaList = New List(Of AntennaMaster)
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("SELECT StationName, PortalName, AntennaID, RFIDAntenna, TxPower, " +
																			"RxSensitivity FROM [AntennaMaster] " +
																			"WHERE StationName=@StationName AND PortalName=@PortalName", cnx)
						cmd.Parameters.AddWithValue("@StationName", StationName)
						cmd.Parameters.AddWithValue("@PortalName", PortalName)
						Using rdr As SqlDataReader = cmd.ExecuteReader

							While rdr.Read

								Dim pAnt As New AntennaMaster
								pAnt.StationName = SqlConnectionManager.GetStringValue(rdr("StationName"), Nothing, False)
								pAnt.PortalName = SqlConnectionManager.GetStringValue(rdr("PortalName"), Nothing, False)
								pAnt.AntennaID = SqlConnectionManager.GetIntegerValue(rdr("AntennaID"), 0)
								pAnt.RFIDAntenna = CInt(SqlConnectionManager.GetStringValue(rdr("RFIDAntenna"), Nothing, False))
								pAnt.TxPower = CSng(SqlConnectionManager.GetDoubleValue(rdr("TxPower"), 0))
								pAnt.RxSensitivity = SqlConnectionManager.GetIntegerValue(rdr("RxSensitivity"), 0)
								pAntennaList.Add(pAnt)
							End While
							fIsSuccess = True
						End Using
					End Using
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error getting Antenna Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Routes by station name. A name containing "portal" in any letter case updates
	''' PortalAntennaMaster; any other name updates AntennaMaster. For example, "North PORTAL"
	''' lowercases to "north portal" and goes to the portal table. A Nothing StationName throws
	''' before any Try.
	''' </summary>
	Friend Shared Function UpdateAntennaMaster(AntMaster As AntennaMaster) As Boolean
		Dim fResult As Boolean
		Dim ErrMsg As String
		If AntMaster.StationName.ToLower.Contains("portal") Then
			Dim fIsSuccess As Boolean = False
			Using cnx As New SqlConnection(CoreDBConnect)
				ErrMsg = ""
				If TryCoreDBConnect(cnx, ErrMsg) Then
					Try
						Using cmd As SqlCommand = cnx.CreateCommand
							cmd.CommandText = "UPDATE [PortalAntennaMaster] " +
																"SET PortalName=@PortalName, RFIDAntenna=@RFIDAntenna,TxPower=@TxPower, " +
																"RxSensitivity=@RxSensitivity, Enabled=@Enabled, " +
																"TimeStamp=@TimeStamp " +
																"WHERE StationName=@StationName AND AntennaID=@AntennaID"

							cmd.Parameters.AddWithValue("@PortalName", AntMaster.PortalName)
							cmd.Parameters.AddWithValue("@RFIDAntenna", AntMaster.RFIDAntenna)
							cmd.Parameters.AddWithValue("@TxPower", AntMaster.TxPower)
							cmd.Parameters.AddWithValue("@RxSensitivity", AntMaster.RxSensitivity)
							Dim Enabled As Short = 1
							If Not AntMaster.Enabled Then Enabled = 0
							cmd.Parameters.AddWithValue("@Enabled", Enabled)
							cmd.Parameters.AddWithValue("@TimeStamp", Now)

							cmd.Parameters.AddWithValue("@StationName", AntMaster.StationName)
							cmd.Parameters.AddWithValue("@AntennaID", AntMaster.AntennaID)

							fIsSuccess = (cmd.ExecuteNonQuery = 1)
						End Using
					Catch ex As Exception
						fIsSuccess = False
						AppLogger.LogMsg(LogLevel.Error, "Error Updating Antenna Information {0}", ex.Message)
					End Try
				End If
				If cnx.State = ConnectionState.Open Then cnx.Close()
			End Using
			fResult = fIsSuccess
		Else
			Dim fIsSuccess As Boolean = False
			Using cnx As New SqlConnection(CoreDBConnect)
				ErrMsg = ""
				If TryCoreDBConnect(cnx, ErrMsg) Then
					Try
						Using cmd As SqlCommand = cnx.CreateCommand
							cmd.CommandText = "UPDATE [AntennaMaster] " +
																"SET PortalName=@PortalName, RFIDAntenna=@RFIDAntenna,TxPower=@TxPower, " +
																"RxSensitivity=@RxSensitivity, Enabled=@Enabled, " +
																"TimeStamp=@TimeStamp " +
																"WHERE StationName=@StationName AND AntennaID=@AntennaID"

							cmd.Parameters.AddWithValue("@PortalName", AntMaster.PortalName)
							cmd.Parameters.AddWithValue("@RFIDAntenna", AntMaster.RFIDAntenna)
							cmd.Parameters.AddWithValue("@TxPower", AntMaster.TxPower)
							cmd.Parameters.AddWithValue("@RxSensitivity", AntMaster.RxSensitivity)
							Dim Enabled As Short = 1
							If Not AntMaster.Enabled Then Enabled = 0
							cmd.Parameters.AddWithValue("@Enabled", Enabled)
							cmd.Parameters.AddWithValue("@TimeStamp", Now)

							cmd.Parameters.AddWithValue("@StationName", AntMaster.StationName)
							cmd.Parameters.AddWithValue("@AntennaID", AntMaster.AntennaID)

							fIsSuccess = (cmd.ExecuteNonQuery = 1)
						End Using
					Catch ex As Exception
						fIsSuccess = False
						AppLogger.LogMsg(LogLevel.Error, "Error Updating Antenna Information {0}", ex.Message)
					End Try
				End If
				If cnx.State = ConnectionState.Open Then cnx.Close()
			End Using
			fResult = fIsSuccess
		End If
		Return fResult
	End Function

	''' <summary>
	''' Deletes one antenna by station name and id. True only when exactly one row was removed.
	''' </summary>
	Friend Shared Function DeleteAntenna(StationName As String, AntennaID As Integer) As Boolean

		Dim fIsSuccess As Boolean = False

		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("DELETE FROM [AntennaMaster] " +
																			"WHERE StationName=@StationName AND AntennaID=@AntennaID", cnx)
						cmd.Parameters.Add(New SqlClient.SqlParameter("@StationName", StationName))
						cmd.Parameters.Add(New SqlClient.SqlParameter("@AntennaID", AntennaID))
						fIsSuccess = (cmd.ExecuteNonQuery = 1)
					End Using
				Catch ex As Exception
					AppLogger.LogMsg(LogLevel.Error, "Error Deleting Antenna Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Always updates AntennaMaster by station name and antenna id, stamping the server time. True
	''' only when exactly one row changed.
	''' </summary>
	Friend Shared Function UpdateAntennaPort(AntMaster As AntennaMaster) As Boolean

		Dim fIsSuccess As Boolean = False
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As SqlCommand = cnx.CreateCommand
						cmd.CommandText = "UPDATE [AntennaMaster] " +
															"SET PortalName=@PortalName, RFIDAntenna=@RFIDAntenna,TxPower=@TxPower, " +
															"RxSensitivity=@RxSensitivity, Enabled=@Enabled, " +
															"TimeStamp=@TimeStamp " +
															"WHERE StationName=@StationName AND AntennaID=@AntennaID"

						cmd.Parameters.AddWithValue("@PortalName", AntMaster.PortalName)
						cmd.Parameters.AddWithValue("@RFIDAntenna", AntMaster.RFIDAntenna)
						cmd.Parameters.AddWithValue("@TxPower", AntMaster.TxPower)
						cmd.Parameters.AddWithValue("@RxSensitivity", AntMaster.RxSensitivity)
						Dim Enabled As Short = 1
						If Not AntMaster.Enabled Then Enabled = 0
						cmd.Parameters.AddWithValue("@Enabled", Enabled)
						cmd.Parameters.AddWithValue("@TimeStamp", Now)

						cmd.Parameters.AddWithValue("@StationName", AntMaster.StationName)
						cmd.Parameters.AddWithValue("@AntennaID", AntMaster.AntennaID)

						fIsSuccess = (cmd.ExecuteNonQuery = 1)
					End Using
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error Updating Antenna Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Gets the Tag Type String that Describes the ID from a given  TagTypeID (part of the serialized TagType)
	''' </summary>
	''' <param name="TagTypeID">TagID is the Returned Value from the sourced and deserialized TagType</param>
	''' <param name="TagTypeString">Passed By Referenc ethat comes back containing the Tag Type String</param>
	''' <returns>Returns the type string that fully describes the TagBits and Range for the Returned TagType 
	''' given the tagTypeID.</returns>
	''' <remarks></remarks>
	Friend Shared Function GetTagTypeByID(TagTypeID As Integer, ByRef TagTypeString As String) As Boolean

		' Reads TagTypeString for the id; if several rows match, the last one read wins. When no
		' row matches, it still returns True and leaves TagTypeString as the caller passed it.
		Dim fIsSuccess As Boolean = False
		Using cnx As New SqlConnection(CoreDBConnect)
			If TryCoreDBConnect(cnx) Then
				Try
					Using cmd As New SqlCommand("SELECT TagTypeString FROM [TagTypeMaster] " +
																			"WHERE RecordId=@RecordId", cnx)
						cmd.Parameters.AddWithValue("@RecordId", TagTypeID)
						Using rdr As SqlDataReader = cmd.ExecuteReader
							While rdr.Read
								TagTypeString = SqlConnectionManager.GetStringValue(rdr("TagTypeString"), "", False)
							End While
							fIsSuccess = True
						End Using
					End Using
				Catch ex As Exception
					fIsSuccess = False
					AppLogger.LogMsg(LogLevel.Error, "Error getting TagType List Information {0}", ex.Message)
				End Try
			End If
			If cnx.State = ConnectionState.Open Then cnx.Close()
		End Using

		Return fIsSuccess
	End Function

	''' <summary>
	''' Every tag type string in TagTypeMaster, in RecordId order; Nothing on failure.
	''' </summary>
	Friend Shared Function GetAllTagTypes() As List(Of String)
		' Returns Nothing when the connection or query fails but an empty list for an empty table,
		' so callers can tell failure from no data.
		Dim TagTypes As New List(Of String)
		Using cnx As New SqlConnection(CoreDBConnect)
			If Not TryCoreDBConnect(cnx) Then Return Nothing
			Try
				Using cmd As New SqlCommand("SELECT TagTypeString FROM [TagTypeMaster] ORDER BY RecordId", cnx)
					Using rdr As SqlDataReader = cmd.ExecuteReader
						While rdr.Read
							TagTypes.Add(SqlConnectionManager.GetStringValue(rdr("TagTypeString"), "", False))
						End While
					End Using
				End Using
			Catch ex As Exception
				AppLogger.LogMsg(LogLevel.Error, "Error getting TagType List Information {0}", ex.Message)
				Return Nothing
			End Try
		End Using
		Return TagTypes
	End Function

	''' <summary>
	''' Opens a temporary connection only to test it. Because it goes through TryCoreDBConnect, a
	''' data source that matches a configured one also updates that source's service status.
	''' </summary>
	Friend Shared Function TryConnect(ConnectionString As String) As Boolean
		Dim fOpenSuccess As Boolean = False
		Using cnx As New SqlConnection(ConnectionString)
			fOpenSuccess = TryCoreDBConnect(cnx)
			cnx.Close()
		End Using
		AppLogger.LogMsg(LogLevel.Debug, "Connection to {0} State Check: {1}", ConnectionString, fOpenSuccess.ToString)
		Return fOpenSuccess
	End Function

	''' <summary>
	''' Sets or clears the Active Bit for Sections of the Core Service.
	''' </summary>
	''' <param name="ss">Reference to the Client Name and ISOpen Value that is being updated</param>
	''' <param name="IsOpen">Flag Value</param>
	''' <remarks></remarks>
	Private Shared Sub SetServiceStatus(ss As ServiceStatus, IsOpen As Boolean, ErrMsg As String)
		' The message is stored on every call, but the event fires only on a change of state. For
		' example, closed then open raises once, and a second open in a row raises nothing. The
		' log line shows the state held before this update.
		ss.ErrMsg = ErrMsg
		AppLogger.LogMsg(LogLevel.Debug, "Service Status Update: {0} state [{1}] IsOpenInput [{2}]",
							 ss.ServiceName, ss.state.ToString, ss.IsOpen.ToString)
		If ss.IsOpen <> IsOpen Then
			ss.IsOpen = IsOpen
			RaiseEvent DBConnectionStateChange(ss)
		End If
	End Sub

	''' <summary>
	''' Provides for consistent client naming and logging associated with the Core DB connections
	''' </summary>
	''' <param name="cnx">Connection to be opened</param>
	''' <param name="ErrMsg">Receives the error message if the connection could not be opened</param>
	''' <returns>True if the connection is open</returns>
	''' <remarks></remarks>
	Friend Shared Function TryCoreDBConnect(cnx As SqlConnection, Optional ByRef ErrMsg As String = "") As Boolean
		' Every database path in the service opens through here, which makes it the single place
		' where service status is tracked. DataSource must match a configured value exactly; any
		' other source updates neither status. Callers that omit ErrMsg pass "", so a success
		' clears the stored message.
		Dim fConnect As Boolean = False
		Try
			cnx.Open()
			fConnect = cnx.State = ConnectionState.Open
		Catch ex As Exception
			fConnect = False
			ErrMsg = ex.Message
			AppLogger.LogMsg(LogLevel.Error, "TryCoreDBConnect: {0}", ex.Message)
		End Try
		Select Case cnx.DataSource
			Case App.Configuration.SQLCabineTrackDataSource
				SetServiceStatus(cnCabineTrackServer, fConnect, ErrMsg)
			Case App.Configuration.SQLCustomerDataSource
				SetServiceStatus(cnCustomerServer, fConnect, ErrMsg)
		End Select

		Return fConnect
	End Function

	Friend Shared Function GetClientIP() As String
		' Needs a current WCF operation context; called outside a service call,
		' OperationContext.Current is Nothing and this throws. When the remote endpoint property
		' is missing, the null-conditional returns Nothing.
		Return TryCast(OperationContext.Current.IncomingMessageProperties(RemoteEndpointMessageProperty.Name),
								 RemoteEndpointMessageProperty)?.Address
	End Function

#End Region 'DB Query Functions

#Region "Boilerplate EPCIS Example Code"

#Region "Channel Management Functions"

	''' <summary>
	''' An instance method that changes the shared list under the same lock used everywhere else.
	''' </summary>
	Private Sub AddOutChannel(oc As ICoreServiceEvents)
		SyncLock _OutChannels
			_OutChannels.Add(oc)
		End SyncLock
	End Sub

	''' <summary>
	''' Shared so that the tag-read handler, itself Shared, can prune failed channels without a
	''' service instance.
	''' </summary>
	Private Shared Sub RemoveOutChannel(oc As ICoreServiceEvents)
		SyncLock _OutChannels
			Try
				_OutChannels.Remove(oc)
			Catch ex As Exception
				'If there is an error from a channel that has dissappeared between when it was flagged for removal, and now, it will result in an exception.
				'This would be a normal occurance in a buisy system
			End Try
		End SyncLock
	End Sub

	''' <summary>
	''' An empty list does nothing. Otherwise each channel is removed under the lock, and the
	''' caller's list is then cleared.
	''' </summary>
	Private Shared Sub RemoveOutChannels(ocl As List(Of ICoreServiceEvents))
		If ocl.Count > 0 Then
			For Each ec As ICoreServiceEvents In ocl
				Try
					RemoveOutChannel(ec)
				Catch ex As Exception
				End Try
			Next
			ocl.Clear()
		End If
	End Sub
#End Region 'Channel Management Functions
#End Region 'Boilerplate EPCIS Example Code

	''' <summary>
	''' Signature of ClientConnectionChanged. IsLoggedOn is True only after a successful
	''' authentication; failed logins and logoffs pass False.
	''' </summary>
	Public Delegate Sub ClientConnectionChangeDelegate(StnMaster As StationMaster, IsLoggedOn As Boolean)
	''' <summary>
	''' Signature of ClientStatusUpdate, carrying the resolved station and the status the client
	''' reported.
	''' </summary>
	Public Delegate Sub ClientStatusUpdatedDelegate(StnMaster As StationMaster, StnStatus As RenleTro.CabineTrack.Zenvilix.Core.StationStatus)
	''' <summary>
	''' Signature of ClientTransactionReceived. TransactionType holds the operation's name, such as
	''' "LogObservation".
	''' </summary>
	Public Delegate Sub ClientTransactionReceivedDelegate(StnMaster As StationMaster, TransactionType As String)

End Class 'CabineTrackService
