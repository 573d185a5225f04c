' Implements the embedded core service contract as a thin pass-through. Every member except
' GetVersion hands its work to shared members of CabineTrackCoreService and keeps no state of its
' own, so token checks and storage are handled there. GetVersion reports the running application's
' assembly version.
Imports RenleTro.CabineTrack.Zenvilix.Core


Public Class CabineTrackCoreServiceEmbedded
    Implements RenleTro.CabineTrack.Zenvilix.Core.ICoreServiceEmbedded




    Public Function GetVersion() As String Implements ICoreServiceEmbedded.GetVersion
        Return My.Application.Info.Version.ToString()
    End Function


    Public Function AuthenticateStation(ActivationKey As String) As CoreAuthResponse Implements ICoreServiceEmbedded.AuthenticateStation
        Return CabineTrackCoreService.InternalAuthenticateStation(ActivationKey)

    End Function

    Public Sub StationLogOff(AuthToken As String) Implements ICoreServiceEmbedded.StationLogOff
        CabineTrackCoreService.InternalStationLogOff(AuthToken)
    End Sub

    Public Function LogObservation(AuthToken As String, Obs As Observation) As CoreResponse Implements ICoreServiceEmbedded.LogObservation
        Return CabineTrackCoreService.InternalLogObservation(AuthToken, Obs)
    End Function

    Public Function LogScanObservation(AuthToken As String, Obs As Observation) As ScanObservationResponse Implements ICoreServiceEmbedded.LogScanObservation
        ' Reuses the ordinary observation logging and copies only its ErrCode and ErrMsg into a
        ' ScanObservationResponse, so a scan is recorded exactly as LogObservation would record
        ' it.
        With CabineTrackCoreService.InternalLogObservation(AuthToken, Obs)
            Return New ScanObservationResponse(.ErrCode, .ErrMsg)
        End With
    End Function


    Public Function SetStationStatus(AuthToken As String, Status As StationStatus) As CoreResponse Implements ICoreServiceEmbedded.SetStationStatus
        Return CabineTrackCoreService.InternalSetStationStatus(AuthToken, Status)
    End Function

    Public Function GetTagTypeByID(TagTypeID As Integer) As String Implements ICoreServiceEmbedded.GetTagTypeByID
        Return CabineTrackCoreService.InternalGetTagTypeByID(TagTypeID)
    End Function

    Public Function GetAllTagTypes() As List(Of String) Implements ICoreServiceEmbedded.GetAllTagTypes
        Return CabineTrackCoreService.GetAllTagTypes()
    End Function
End Class
