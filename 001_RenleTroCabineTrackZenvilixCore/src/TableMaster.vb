Imports System.Runtime.Serialization

<Serializable, System.Diagnostics.DebuggerDisplay("{ToString(),nq}")>
<DataContract>
Public Class TableMaster
    <DataMember(Order:=0)> Public RecordId As Integer
    <DataMember(Order:=1)> Public TableName As String
    <DataMember(Order:=2)> Public TableEntry As String
    <DataMember(Order:=3)> Public Description As String
    <DataMember(Order:=4)> Public Status As String
    <DataMember(Order:=5)> Public TimeStamp As DateTime

    ''' <summary>
    ''' For example RecordId 7, TableName "Station", TableEntry "Type", Description "Reader" and
    ''' Status "A" give "7: Station.Type (Reader) A"; DebuggerDisplay shows the same text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}: {1}.{2} ({3}) {4}", RecordId, TableName, TableEntry, Description, Status)
    End Function
End Class

<Serializable, DataContract>
Public Class CoreTableMasterResponse
    Inherits CoreMessage
    ''' <summary>
    ''' This starts as an empty list when the object is built with New. DataContractSerializer does
    ''' not run field initialisers when it reads a message, so a received reply that lacks this
    ''' member has Nothing here.
    ''' </summary>
    <DataMember(Order:=0)> Public TableMasterList As New List(Of TableMaster)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Builds a failure reply whose list stays empty.
    ''' </summary>
    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

<Serializable, DataContract>
Public Class RFIDTagReadInfoResponse
    Inherits CoreMessage
    <DataMember(Order:=0)> Public RFIDTagReadInfoList As New List(Of RFIDTagReadInfo)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

''' <summary>
''' Has no members of its own: it reports only the outcome held by CoreMessage.
''' </summary>
<Serializable, DataContract>
Public Class ScanObservationResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class

<Serializable, DataContract>
Public Class lstScanObservationResponse
    Inherits CoreMessage

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        MyBase.New(ErrCode, ErrMsg)
    End Sub
End Class
