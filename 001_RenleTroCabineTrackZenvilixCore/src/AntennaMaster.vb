' Carries one antenna's settings for a station and portal as a data-contract message, with error
' fields inherited from CoreMessage. An instance is built empty, as an error carrier, or as a copy
' of another. Equality is field by field in Compare, and CompareTo and the = and <> operators all
' route through it.
Imports System.ServiceModel
Imports System.Runtime.Serialization

<Serializable, System.Diagnostics.DebuggerDisplay("{ToString(),nq}")>
<DataContract>
Public Class AntennaMaster
    Inherits CoreMessage
    <DataMember(Order:=0)>
    Public StationName As String = Nothing
    <DataMember(Order:=1)>
    Public PortalName As String = Nothing
    <DataMember(Order:=2)>
    Public AntennaID As Integer
    <DataMember(Order:=3)>
    Public RFIDAntenna As Integer
    <DataMember(Order:=4)>
    Public TxPower As Single
    <DataMember(Order:=5)>
    Public RxSensitivity As Integer
    <DataMember(Order:=6)>
    Public Enabled As Integer
    <DataMember(Order:=7)>
    Public TimeStamp As DateTime

#Region "interface implementation"

    ''' <summary>
    ''' Has no DataMember attribute, so data-contract serialization leaves it out, and the copy
    ''' constructor does not copy it either.
    ''' </summary>
    Public subscriber As ICoreServiceEvents

#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ErrCode As ErrorCode, ErrMsg As String)
        Me.ErrCode = ErrCode
        Me.ErrMsg = ErrMsg
    End Sub

    ''' <summary>
    ''' Copies the eight data members plus ErrCode and ErrMsg; passing Nothing throws
    ''' NullReferenceException on the first field read.
    ''' </summary>
    Public Sub New(AntMaster As AntennaMaster)
        StationName = AntMaster.StationName
        PortalName = AntMaster.PortalName
        AntennaID = AntMaster.AntennaID
        RFIDAntenna = AntMaster.RFIDAntenna
        TxPower = AntMaster.TxPower
        RxSensitivity = AntMaster.RxSensitivity
        Enabled = AntMaster.Enabled
        TimeStamp = AntMaster.TimeStamp
        Me.ErrCode = AntMaster.ErrCode
        Me.ErrMsg = AntMaster.ErrMsg
    End Sub

    Public Overrides Function ToString() As String
        ' The numbers and TimeStamp are formatted with the current culture; for example S1, P1, 3,
        ' 1, 27.5, -70, 1 gives text beginning "S1,P1,3,1,27.5,-70,1,".
        Return String.Join(",", StationName, PortalName, CStr(AntennaID), CStr(RFIDAntenna), CStr(TxPower), CStr(RxSensitivity), CStr(Enabled), TimeStamp.ToString)
    End Function

    Public Shared Function Compare(ByVal sc1 As AntennaMaster, ByVal sc2 As AntennaMaster) As Boolean
        ' And, unlike AndAlso, evaluates every comparison. ErrCode and ErrMsg are ignored, TxPower
        ' must match exactly as a Single, and VB string = treats Nothing the same as an empty
        ' string.
        Compare = sc1.StationName = sc2.StationName And sc1.PortalName = sc2.PortalName And sc1.AntennaID = sc2.AntennaID And
            sc1.RFIDAntenna = sc2.RFIDAntenna And sc1.TxPower = sc2.TxPower And sc1.RxSensitivity = sc2.RxSensitivity And
            sc1.Enabled = sc2.Enabled And sc1.TimeStamp = sc2.TimeStamp
    End Function

    Public Function CompareTo(ByVal AntMaster As AntennaMaster) As Boolean
        Return Compare(Me, AntMaster)
    End Function

    Public Shared Operator =(ByVal sc1 As AntennaMaster, ByVal sc2 As AntennaMaster) As Boolean
        ' If either side is Nothing this throws NullReferenceException, because CompareTo and
        ' Compare read fields without a null check.
        Return sc1.CompareTo(sc2)
    End Operator

    Public Shared Operator <>(ByVal sc1 As AntennaMaster, ByVal sc2 As AntennaMaster) As Boolean
        Return Not (sc1.CompareTo(sc2))
    End Operator

End Class
