' Enumerates numbered result codes, with zero as Success; the enum is serializable and mapped to
' the XML type name ErrorCode.
Imports System

<Serializable()> _
<System.Xml.Serialization.XmlType(TypeName:="ErrorCode")> _
Public Enum ErrorCode As Integer

    Success = 0
    NotAuthorized = 1
    InvalidActivationKey = 2
    InvalidStationNumber = 3
    DatabaseError = 4
    NotFound = 5
    ItemDoesNotExist = 6
    LoadAlreadyOpened = 7
    LoadAlreadyCompleted = 8
    LoadDoesNotExist = 9
    SerialNumberNotInShipment = 10
    ServerFault = 11
    NoResponse = 12
    BaseNotAuthorized = 13
    ''' <summary>
    ''' Unknown stands apart at 255, beyond the consecutive codes 0 to 13.
    ''' </summary>
    Unknown = 255

End Enum
