Imports RenleTro.CabineTrack.Zenvilix.Core
Imports RenleTro.Logger
Imports System.ServiceModel

''' <summary>
''' The antenna calls of the console contract, as DBManager makes the station calls.
''' </summary>
Public Class AntennaeDBManager
    ''' <summary>
    ''' One callback context is shared by every client these methods open; the service's calls back
    ''' to the console reach CoreUICallbackHandler through it.
    ''' </summary>
    Private Shared ReadOnly _context As New InstanceContext(New CoreUICallbackHandler)

    Public Shared Function GetAntennaMasterList(StationName As String) As List(Of AntennaMaster)
        Dim client As CoreUIClient = Nothing

        Try
            ' Each call opens a new client on the endpoint the configuration names. It is closed
            ' on success and aborted on failure, since Close on a faulted channel throws.
            client = New CoreUIClient(_context, App.Configuration.CoreEndpointName)
            Dim ret = client.GetAntennaMasterList(StationName)
            client.Close()
            Return ret
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Cannot GetAntennaMasterList {0}", ex)
            client?.Abort()
        End Try

        ' On any failure the caller gets an empty list, the same as for a station with no
        ' antennas.
        Return New List(Of AntennaMaster)
    End Function

    ''' <summary>
    ''' Action is "Creating", "Editing" or "Delete".
    ''' </summary>
    Public Shared Function EditAisleAntennaConfigDB(Antenna As AntennaMaster, Action As String) As Boolean
        Dim client As CoreUIClient = Nothing
        Dim ret As Boolean = False

        Try
            client = New CoreUIClient(_context, App.Configuration.CoreEndpointName)
            ' Any other Action opens and closes a client but leaves ret False.
            Select Case Action
                Case "Creating" : ret = client.InsertAntennaMaster(Antenna)
                Case "Editing" : ret = client.UpdateAntennaMaster(Antenna)
                ' Deleting sends only the station name and the antenna ID.
                Case "Delete" : ret = client.DeleteAntennaMaster(Antenna.StationName, Antenna.AntennaID)
            End Select
            client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EditAisleAntennaConfigDB {0}: {1}", Action, ex)
            client?.Abort()
        End Try

        Return ret
    End Function
End Class
