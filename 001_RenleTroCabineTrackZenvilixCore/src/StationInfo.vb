Imports System.Runtime.Serialization
Imports RenleTro.Logger

''' <summary>
''' What the service knows of one station: its master record and its running status.
''' </summary>
<Serializable>
<DataContract>
Public Class StationInfo
    <DataMember(Order:=0)> Public StnMaster As StationMaster
    <DataMember(Order:=1)> Public StnStatus As StationStatus
    <DataMember(Order:=3)> Public LastTxTime As DateTime

    Public Sub New(StnMaster As StationMaster)
        Me.StnMaster = StnMaster
        Me.StnStatus = New StationStatus
        Me.LastTxTime = DateTime.Now
    End Sub

    ''' <summary>The station's name, which identifies it.</summary>
    Public ReadOnly Property UniqueID As String
        Get
            Return StnMaster.Name
        End Get
    End Property

    ''' <summary>The address the station last logged on from, as its current master record holds it.</summary>
    Public ReadOnly Property IPAddress As String
        Get
            Return StnMaster.IPAddress
        End Get
    End Property

    Public ReadOnly Property IsOnLine As Boolean
        Get
            Return StnStatus IsNot Nothing AndAlso StnStatus.IsOnLine
        End Get
    End Property

    ''' <summary>Records a transaction with the station, which keeps it from idling out.</summary>
    Public Sub LogTransaction(Msg As String)
        LastTxTime = DateTime.Now
        AppLogger.LogMsg(LogLevel.Details, "{0}: {1}", UniqueID, Msg)
    End Sub

    Public Sub StationLoggedOn()
        StnStatus.IsOnLine = True
        LogTransaction("Logged on")
    End Sub

    Public Sub StationLoggedOff()
        StnStatus.IsOnLine = False
        LogTransaction("Logged off")
    End Sub
End Class

<Serializable>
<DataContract>
Public Class StationStatus
    <DataMember(Order:=0)> Public IsEnabled As Boolean
    <DataMember(Order:=1)> Public IsRunning As Boolean
    <DataMember(Order:=2)> Public IsOnLine As Boolean

    Public Sub Copy(Other As StationStatus)
        IsEnabled = Other.IsEnabled
        IsRunning = Other.IsRunning
        IsOnLine = Other.IsOnLine
    End Sub
End Class
