Imports RenleTro.CabineTrack.Zenvilix.Core
Imports RenleTro.Logger
Imports System.ServiceModel
Imports Westwind.Utilities

''' <summary>
''' Each method opens a fresh CoreUIClient on the endpoint named in App.Configuration. It closes the
''' client on success, and on any exception it aborts the client, logs the error and returns a
''' default.
''' </summary>
Public Class DBManager
    ''' <summary>
    ''' A single InstanceContext with one CoreUICallbackHandler is shared by all clients, so service
    ''' callbacks reach the same handler object.
    ''' </summary>
    Private Shared ReadOnly _context As New InstanceContext(New CoreUICallbackHandler)

    '
    ' Station(s)
    '

    Public Shared Function GetStationList() As Generic.List(Of StationMaster)
        ' Declared outside Try so Catch can abort it; it stays Nothing if the constructor throws,
        ' hence the ?. call.
        Dim client As CoreUIClient = Nothing

        Try
            client = New CoreUIClient(_context, App.Configuration.CoreEndpointName)
            Dim ret = client.GetStationList()
            ' If Close throws, the list already fetched is discarded and Nothing is returned.
            client.Close()
            Return ret
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "Cannot GetStationList", ex)
            client?.Abort()
        End Try

        ' Nothing marks failure and is distinct from an empty list.
        Return Nothing

    End Function


    Public Shared Function UpdateStation(StnInfo As StationMaster) As Boolean
        Dim client As CoreUIClient = Nothing
        Dim ret As Boolean = False

        Try
            client = New CoreUIClient(_context, App.Configuration.CoreEndpointName)
            ret = client.UpdateStation(StnInfo)
            client.Close()
        Catch ex As Exception
            client?.Abort()
            AppLogger.LogMsg(LogLevel.Error, "UpdateStation", ex)
        End Try

        ' False covers both a service refusal and any exception.
        Return ret

    End Function


    ''' <summary>
    ''' Private; callers reach it through AddStation.
    ''' </summary>
    Private Shared Function InsertStation(StnInfo As StationMaster) As Boolean
        Dim client As CoreUIClient = Nothing
        Dim ret As Boolean = False

        Try
            client = New CoreUIClient(_context, App.Configuration.CoreEndpointName)
            ret = client.InsertStation(StnInfo)
            client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "InsertStation", ex)
            client?.Abort()
        End Try
        Return ret

    End Function


    Public Shared Function DeleteStation(LineNumber As String) As Boolean
        Dim client As CoreUIClient = Nothing
        Dim ret As Boolean = False

        Try
            client = New CoreUIClient(_context, App.Configuration.CoreEndpointName)
            ret = client.DeleteStation(LineNumber)
            client.Close()
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "DeleteStation", ex)
            client?.Abort()
        End Try
        Return ret
    End Function


    Public Shared Function AddStation(StnInfo As StationMaster, SeqNum As Integer) As Boolean
        ' Returns InsertStation's result unchanged.
        Return InsertStation(StnInfo)
    End Function

End Class
