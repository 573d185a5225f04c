Imports System.Runtime.Serialization

''' <summary>
''' A station's row of the StationMaster table, as the service reads and writes it.
''' </summary>
<Serializable, System.Diagnostics.DebuggerDisplay("{ToString(),nq}")>
<DataContract>
Public Class StationMaster
    Inherits CoreMessage
    ''' <summary>
    ''' StationInfo.UniqueID returns this name, so it is the key a station is known by there.
    ''' </summary>
    <DataMember(Order:=0)> Public Name As String
    <DataMember(Order:=1)> Public Description As String
    <DataMember(Order:=2)> Public CreationDate As DateTime
    <DataMember(Order:=3)> Public ActivationKey As String
    <DataMember(Order:=4)> Public LicenseKey As String
    <DataMember(Order:=5)> Public IPAddress As String
    <DataMember(Order:=6)> Public AuthToken As String
    <DataMember(Order:=7)> Public AuthTimestamp As DateTime
    <DataMember(Order:=8)> Public TagMgrTimeOut As Integer
    <DataMember(Order:=9)> Public TagMgrDupTime As Integer
    <DataMember(Order:=10)> Public StationType As String

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds a reply that carries only the error held by CoreMessage, with every station field
    ''' left empty.
    ''' </summary>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub

    ''' <summary>
    ''' DebuggerDisplay shows this text without quotes; fields left Nothing format as empty, so a
    ''' new record shows as "Station  (, )".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("Station {0} ({1}, {2})", Name, StationType, IPAddress)
    End Function
End Class
