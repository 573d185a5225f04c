Imports System.Runtime.Serialization

''' <summary>
''' The state of one service the Core depends on, such as its database, by name.
''' </summary>
<Serializable>
<DataContract>
Public Class ServiceStatus
    ''' <summary>Ok and Connected are one value: the service answers.</summary>
    Public Enum ServiceState
        Unknown = 0
        Ok = 1
        Connected = Ok
        Offline = 2
    End Enum

    <DataMember(Order:=0)> Public ServiceName As String
    <DataMember(Order:=1)> Public IsOpen As Boolean
    <DataMember(Order:=2)> Public ErrMsg As String
    <DataMember(Order:=3)> Public state As ServiceState

    Public Sub New(ServiceName As String, IsOpen As Boolean)
        Me.New(ServiceName, IsOpen, "")
    End Sub

    Public Sub New(ServiceName As String, IsOpen As Boolean, ErrMsg As String)
        Me.ServiceName = ServiceName
        SetState(IsOpen, ErrMsg)
    End Sub

    Public Sub SetState(IsOpen As Boolean, ErrMsg As String)
        Me.IsOpen = IsOpen
        Me.ErrMsg = ErrMsg
        Me.state = If(IsOpen, ServiceState.Ok, ServiceState.Offline)
    End Sub
End Class
