' Holds one RFID tag observation as a serializable record, keeping the raw EPC text (mEPCData) and
' its parsed EPCEncoding (mTagId) in step. The EPCData and TagId setters each rewrite both fields,
' so callers may set either one. Reads of EPCData prefer the raw text and fall back to the parsed
' tag, while TagAsString prefers the parsed tag's URI form. Observation types convert to and from
' short text codes through ObservationTypeToCode and SetObsType. Under DataContract serialization
' only the DataMember members travel, so on deserialization the parsed tag is rebuilt by the
' EPCData setter.
Imports System.Runtime.Serialization
Imports RenleTro.RFID.EPCglobal.TDS
Imports System.Xml

<Serializable()> _
<DataContract()> _
Partial Public Class Observation
#Region " Observation Type Enumeration"
	''' <summary>
	''' Numeric values match RFIDTagReadInfo.ObservationType only through Visibility_Duplicate;
	''' PortalVisibility is 6 here and 5 there, so convert between the two by code or name, never by
	''' casting.
	''' </summary>
	Public Enum ObservationType
		Unknown
		Initialize
		Visibility
		Visibility_New
		Visibility_Duplicate
		PalletVisibility
		PortalVisibility
		Deactivate
		InitializePallet
		AssociateBundles
		ReAssociateBundles
		''' <summary>
		''' ItemBackordered has no code of its own: ObservationTypeToCode gives "UK", which
		''' SetObsType turns back into Unknown.
		''' </summary>
		ItemBackordered
	End Enum

#End Region

	<DataMember(IsRequired:=True, Order:=0)> Public ObservationTime As DateTime
	<DataMember(IsRequired:=True, Order:=1)> Public Property EPCData As String
		Get
			EPCData = mEPCData
			' The fallback is taken only when no raw text is held, which can happen after XmlTagId
			' fills mTagId, since that setter leaves mEPCData untouched.
			If mEPCData Is Nothing AndAlso mTagId IsNot Nothing Then EPCData = mTagId.ToString
		End Get
		Set(value As String)
			' Null or empty input clears both fields, so a blank string never leaves a stale
			' parsed tag behind.
			If Not String.IsNullOrEmpty(value) Then
				TagId = Nothing
				EPCEncodingFactory.TryParse(value, TagId)
				' Assigned after the parse so mEPCData keeps the caller's exact text, even when
				' the TagId setter has just stored the parsed tag's hex form.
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
	''' DataContract writes enum values by member name, so renaming a member breaks already
	''' serialized data.
	''' </summary>
	<DataMember(IsRequired:=True, Order:=5)> Public ObsType As ObservationType
	<DataMember(IsRequired:=True, Order:=6)> Public UserId As String
	<DataMember(IsRequired:=False, Order:=7)> Public ErrorCode As Integer
	<DataMember(IsRequired:=False, Order:=8)> Public Code1 As String
	<DataMember(IsRequired:=False, Order:=9)> Public Portal As String
	<DataMember(IsRequired:=False, Order:=10)> Public TagFilterValue As Integer
	<DataMember(IsRequired:=False, Order:=11)> Public TagType As Integer
	<DataMember(IsRequired:=False, Order:=12)> Public UnitID As Integer
	<DataMember(IsRequired:=False, Order:=13)> Public CartID As String

	''' <summary>
	''' mEPCData and mTagId form one pair; code that sets only one of them, like XmlTagId, can leave
	''' them describing different tags.
	''' </summary>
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
				' Keeps mEPCData in step with the new tag as its full hex string, replacing any
				' earlier raw text.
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
			' Returns Nothing when no tag is parsed or the parsed tag uses another encoding.
			Return TryCast(mTagId, MELLELIO.CabineTrack.TagStructure.Zenvilix128)
		End Get
	End Property
	<System.Xml.Serialization.XmlElement("TagId")> _
	Protected Property XmlTagId() As String
		Get
			Return mTagId.ToString()
		End Get
		Set(value As String)
			' Unlike the TagId setter, this leaves mEPCData as it was, so EPCData may still return
			' the older text.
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
	''' Each member except Unknown and ItemBackordered has its own code; those two both give "UK".
	''' </summary>
	Public Shared Function ObservationTypeToCode(ObsType As ObservationType) As String
		Select Case ObsType
			Case ObservationType.PortalVisibility : Return "PV"
			Case ObservationType.Deactivate : Return "DA"
			Case ObservationType.InitializePallet : Return "IP"
			Case ObservationType.AssociateBundles : Return "AB"
			Case ObservationType.ReAssociateBundles : Return "RA"
			Case ObservationType.Initialize : Return "IN"
			Case ObservationType.Visibility : Return "SH"
			Case ObservationType.Visibility_New : Return "N"
			Case ObservationType.Visibility_Duplicate : Return "D"
			Case ObservationType.PalletVisibility : Return "PL"
			Case Else : Return "UK"
		End Select
	End Function

	Public ReadOnly Property ObsTypeAsCode As String
		Get
			Return ObservationTypeToCode(ObsType)
		End Get
	End Property

	''' <summary>
	''' Reverse of ObservationTypeToCode; any text not listed, including "UK" and Nothing, yields
	''' Unknown.
	''' </summary>
	Public Sub SetObsType(ByVal value As String)
		Select Case value
			Case "IN" : ObsType = ObservationType.Initialize
			Case "SH" : ObsType = ObservationType.Visibility
			Case "N" : ObsType = ObservationType.Visibility_New
			Case "D" : ObsType = ObservationType.Visibility_Duplicate
			Case "PV" : ObsType = ObservationType.PortalVisibility
			Case "PL" : ObsType = ObservationType.PalletVisibility
			Case "DA" : ObsType = ObservationType.Deactivate
			Case "IP" : ObsType = ObservationType.InitializePallet
			Case "AB" : ObsType = ObservationType.AssociateBundles
			Case "RA" : ObsType = ObservationType.ReAssociateBundles
			Case Else : ObsType = ObservationType.Unknown
		End Select
	End Sub

	''' <summary>
	''' Copies the backing fields directly instead of going through EPCData, so nothing is reparsed
	''' and the raw text stays exactly as held; the clone shares the same mTagId object as the
	''' source.
	''' </summary>
	Public Function Clone() As Observation
		Dim temp As New Observation
		temp.ObservationTime = ObservationTime
		temp.mEPCData = mEPCData
		temp.SerializedTID = SerializedTID
		temp.StationName = StationName
		temp.Antenna = Antenna
		temp.ObsType = ObsType
		temp.UserId = UserId
		temp.ErrorCode = Me.ErrorCode
		temp.Code1 = Code1
		temp.Portal = Portal
		temp.TagFilterValue = TagFilterValue
		temp.TagType = TagType
		temp.UnitID = UnitID
		temp.CartID = CartID
		temp.mTagId = mTagId
		Return temp
	End Function

	Public Sub New()

	End Sub

	Public Sub New(ByVal Timestamp As DateTime, ByVal EPCData As String, ByVal TagTID As String, ByVal StnName As String, ByVal Antenna As Integer,
				   ByVal ObsType As ObservationType, ByVal UserId As String,
				   ByVal ErrorCode As Integer, ByVal Code1 As String, ByVal Portal As String,
				   ByVal TagFilterValue As Integer, ByVal TagType As Integer,
				   ByVal UnitID As Integer, ByVal CartID As String)

		Me.ObservationTime = Timestamp
		' Set through the property, so the text is parsed into TagId here.
		Me.EPCData = EPCData
		Me.SerializedTID = TagTID
		Me.StationName = StnName
		Me.Antenna = Antenna
		Me.ObsType = ObsType
		Me.UserId = UserId
		Me.ErrorCode = ErrorCode
		Me.Code1 = Code1
		Me.Portal = Portal
		Me.TagFilterValue = TagFilterValue
		Me.TagType = TagType
		Me.UnitID = UnitID
		Me.CartID = CartID
	End Sub

	''' <summary>
	''' Portal, TagFilterValue, TagType, UnitID and CartID keep their defaults of Nothing or 0.
	''' </summary>
	Public Sub New(ByVal Timestamp As DateTime, ByVal EPCData As String, ByVal StnName As String, ByVal Antenna As Integer, ByVal ObsType As ObservationType, ByVal UserId As String, ByVal ErrorCode As Integer, ByVal Code1 As String)
		Me.ObservationTime = Timestamp
		Me.EPCData = EPCData
		Me.SerializedTID = Nothing
		Me.StationName = StnName
		Me.Antenna = Antenna
		Me.ObsType = ObsType
		Me.UserId = UserId
		Me.ErrorCode = ErrorCode
		Me.Code1 = Code1
	End Sub

	Public Sub New(ByVal Timestamp As DateTime, ByVal EPCData As EPCEncoding, ByVal Antenna As Integer, ByVal ObsType As ObservationType, ByVal UserId As String)
		' EPCData must not be Nothing, because its hex string is read before the call; the EPCData
		' setter then reparses that string, StationName and Code1 stay Nothing and ErrorCode is 0.
		Me.New(Timestamp, EPCData.GetHexStringFull, Nothing, Antenna, ObsType, UserId, 0, Nothing)
	End Sub

	Public Overrides Function ToString() As String
		' Output shows the time, the tag string and TID joined by a colon, the station, the type
		' name, the error code and Code1.
		Return String.Format("Time={0};TagTID={1}:{2}, StnName={3}, ObsType={5}, ErrorCode={7}, Code1={8}", ObservationTime, TagAsString, SerializedTID, StationName, Antenna.ToString(), ObsType.ToString(), UserId, ErrorCode.ToString(), Code1, mEPCData)
	End Function
End Class
