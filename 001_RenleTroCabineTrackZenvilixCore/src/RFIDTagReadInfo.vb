' Holds one RFID tag read with its own set of event types, pairing raw EPC text (mEPCData) with
' its parsed EPCEncoding (mTagId) by the same rules as Observation: either setter rewrites both
' fields, EPCData reads prefer the raw text and TagAsString prefers the parsed URI form. RFIDTag
' and SGTIN96Tag each cast the parsed tag to one encoding. Event types map to short codes through
' ObservationTypeToCode and SetObsType, which are not full inverses. On DataContract
' deserialization the EPCData setter rebuilds the parsed tag.
Imports RenleTro.RFID.EPCglobal.TDS
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

<Serializable()> _
<DataContract()> _
Partial Public Class RFIDTagReadInfo
#Region " RFIDTagReadInfo.ObservationType enumeration "
	''' <summary>
	''' Only Unknown through Visibility_Duplicate share numeric values with
	''' Observation.ObservationType, so map between the two by code, not by casting.
	''' </summary>
	Public Enum ObservationType
		Unknown
		Initialize
		Visibility
		Visibility_New
		Visibility_Duplicate
		PortalVisibility
		''' <summary>
		''' SetObsType reads "DA" as Deactivate, but ObservationTypeToCode has no case for it, so it
		''' is written as "UK" and comes back as Unknown.
		''' </summary>
		Deactivate
		ItemRetrieved
		ItemRemoved
		ItemAdded
		ItemLoaded
		ItemUnloaded
		ItemLoadedError
		ItemUnloadedError
		ItemBackordered
	End Enum

#End Region

	<DataMember(IsRequired:=True, Order:=0)> Public ObservationTime As DateTime
	<DataMember(IsRequired:=True, Order:=1)> Public Property EPCData As String
		Get
			EPCData = mEPCData
			' Falls back to the parsed tag's text only when no raw text is held, as after XmlTagId
			' sets mTagId alone.
			If mEPCData Is Nothing AndAlso mTagId IsNot Nothing Then EPCData = mTagId.ToString
		End Get
		Set(value As String)
			' Null or empty input clears both fields together.
			If Not String.IsNullOrEmpty(value) Then
				TagId = Nothing
				EPCEncodingFactory.TryParse(value, TagId)
				' Stored after the parse so mEPCData keeps the caller's exact text rather than the
				' hex form the TagId setter writes.
				mEPCData = value
			Else
				mEPCData = Nothing
				mTagId = Nothing
			End If
		End Set
	End Property
	<DataMember(IsRequired:=False, Order:=2)> Public SerializedTID As String
	<DataMember(IsRequired:=True, Order:=3)> Public StationName As String
	<DataMember(IsRequired:=False, Order:=4)> Public Antenna As Integer
	''' <summary>
	''' Enum values are serialized by member name, so renaming a member breaks stored data.
	''' </summary>
	<DataMember(IsRequired:=True, Order:=5)> Public ObsType As ObservationType
	<DataMember(IsRequired:=False, Order:=6)> Public ErrorCode As Integer
	<DataMember(IsRequired:=False, Order:=7)> Public Code1 As String
	''' <summary>
	''' PalletId is unsigned 64-bit, and Portal here is an Integer, unlike the String Portal in
	''' Observation.
	''' </summary>
	<DataMember(IsRequired:=False, Order:=8)> Public PalletId As ULong
	<DataMember(IsRequired:=False, Order:=9)> Public Type As String
	<DataMember(IsRequired:=False, Order:=10)> Public Status As String
	<DataMember(IsRequired:=False, Order:=11)> Public Portal As Integer

	Protected mEPCData As String
	Protected mTagId As EPCEncoding
	<System.Xml.Serialization.XmlIgnore> _
	Public Property TagId As EPCEncoding
		Get
			TagId = mTagId
		End Get
		Set(value As EPCEncoding)
			If value IsNot Nothing Then
				mTagId = value
				' Keeps mEPCData equal to the new tag's full hex string.
				mEPCData = mTagId.GetHexStringFull
			Else
				mTagId = Nothing
				mEPCData = Nothing
			End If
		End Set
	End Property
	<System.Xml.Serialization.XmlIgnore> _
	Public ReadOnly Property RFIDTag As MELLELIO.CabineTrack.TagStructure.Zenvilix128
		Get
			Return TryCast(mTagId, MELLELIO.CabineTrack.TagStructure.Zenvilix128)
		End Get
	End Property
	<System.Xml.Serialization.XmlIgnore> _
	Public ReadOnly Property SGTIN96Tag As SGTIN96
		Get
			' Nothing unless a tag is parsed and that tag is an SGTIN96.
			Return TryCast(mTagId, SGTIN96)
		End Get
	End Property
	<System.Xml.Serialization.XmlElement("TagId")> _
	Protected Property XmlTagId() As String
		Get
			Return mTagId.ToString()
		End Get
		Set(value As String)
			' Sets only mTagId; mEPCData keeps its earlier value, so the two can disagree
			' afterwards.
			mTagId = Nothing
			EPCEncodingFactory.TryParse(value, mTagId)
		End Set
	End Property

	Public ReadOnly Property TagAsString As String
		Get
			If mTagId IsNot Nothing Then	'if a tag id object exists, returns "standard" string representation 
				Return mTagId.GetTagUriString
			Else
				Return mEPCData
			End If
		End Get
	End Property

	''' <summary>
	''' Each member except Unknown and Deactivate has its own code; those two give "UK".
	''' </summary>
	Public Shared Function ObservationTypeToCode(ObsType As ObservationType) As String
		Select Case ObsType
			Case ObservationType.ItemAdded : Return "IA"
			Case ObservationType.ItemLoaded : Return "IL"
			Case ObservationType.ItemUnloaded : Return "IU"
			Case ObservationType.ItemLoadedError : Return "LE"
			Case ObservationType.ItemUnloadedError : Return "UE"
			Case ObservationType.ItemBackordered : Return "BO"
			Case ObservationType.Initialize : Return "IN"
			Case ObservationType.Visibility : Return "SH"
			Case ObservationType.Visibility_New : Return "N"
			Case ObservationType.Visibility_Duplicate : Return "D"
			Case ObservationType.PortalVisibility : Return "PV"
			Case ObservationType.ItemRetrieved : Return "IR"
			Case ObservationType.ItemRemoved : Return "IO"
			Case Else : Return "UK"
		End Select
	End Function

	Public ReadOnly Property ObsTypeAsCode As String
		Get
			Return ObservationTypeToCode(ObsType)
		End Get
	End Property

	''' <summary>
	''' Any text not listed, including "UK" and Nothing, yields Unknown.
	''' </summary>
	Public Sub SetObsType(ByVal value As String)
		Select Case value
			Case "IN" : ObsType = ObservationType.Initialize
			Case "SH" : ObsType = ObservationType.Visibility
			Case "N" : ObsType = ObservationType.Visibility_New
			Case "D" : ObsType = ObservationType.Visibility_Duplicate
			Case "PV" : ObsType = ObservationType.PortalVisibility
			Case "DA" : ObsType = ObservationType.Deactivate
			Case "IR" : ObsType = ObservationType.ItemRetrieved
			Case "IO" : ObsType = ObservationType.ItemRemoved
			Case "IA" : ObsType = ObservationType.ItemAdded
			Case "IL" : ObsType = ObservationType.ItemLoaded
			Case "IU" : ObsType = ObservationType.ItemUnloaded
			Case "LE" : ObsType = ObservationType.ItemLoadedError
			Case "UE" : ObsType = ObservationType.ItemUnloadedError
			Case "BO" : ObsType = ObservationType.ItemBackordered
			Case Else : ObsType = ObservationType.Unknown
		End Select
	End Sub

	Public Sub New()

	End Sub

	Public Sub New(ByVal Timestamp As DateTime, ByVal EPCData As String, ByVal TagTID As String, ByVal StnName As String, ByVal Antenna As Integer, _
				   ByVal ObsType As ObservationType, ByVal ErrorCode As Integer, ByVal Code1 As String, ByVal PalletId As ULong, _
				   ByVal Type As String, ByVal Status As String, ByVal Portal As Integer)

		Me.ObservationTime = Timestamp
		' Set through the property, so the text is parsed into TagId here.
		Me.EPCData = EPCData
		Me.SerializedTID = TagTID
		Me.StationName = StnName
		Me.Antenna = Antenna
		Me.ObsType = ObsType
		Me.ErrorCode = ErrorCode
		Me.Code1 = Code1
		Me.PalletId = PalletId
		Me.Type = Type
		Me.Status = Status
		Me.Portal = Portal
	End Sub

	Public Sub New(ByVal Timestamp As DateTime, ByVal EPCData As EPCEncoding, ByVal Antenna As Integer, ByVal ObsType As ObservationType)
		' EPCData must not be Nothing, since its hex string is read first; that string is reparsed
		' by the EPCData setter, StationName, Code1, Type and Status stay Nothing, and the numeric
		' fields are 0.
		Me.New(Timestamp, EPCData.GetHexStringFull, Nothing, Nothing, Antenna, ObsType, 0, Nothing, 0, Nothing, Nothing, 0)
	End Sub
End Class
