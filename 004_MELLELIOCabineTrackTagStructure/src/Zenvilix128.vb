Imports System.Text.RegularExpressions
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.Functions
Imports RenleTro.Utility

''' <summary>
''' Represents a Zenvilix-128 RFID tag.
''' </summary>
Partial Public Class Zenvilix128
    Inherits MelleLio.MelleLioTag
    Implements IEquatable(Of Zenvilix128), IComparable(Of Zenvilix128)

    Private Shared mSharedByte As Byte
    Private Shared mSharedString1 As String
    Private Shared mSharedString2 As String

    ''' <summary>
    ''' Defines the number of bits in the tag's EPC data.
    ''' </summary>
    Public Const NumBits As Integer = 128
    ''' <summary>
    ''' Defines the EPC tag encoding scheme name.
    ''' </summary>
    Public Const EncodingScheme As String = "Zenvilix-128"

    ''' <summary>
    ''' Defines the tag type for this class in the tag URI.
    ''' </summary>
    Public Const UriTagType As String = "zenvilix-128"
    ''' <summary>
    ''' Defines the URI prefix for this class (encoding scheme name followed
    ''' colon -> urn:mellelio:tag:zenvilix-128:).
    ''' </summary>
    Public Const UriRegexPatternPrefix As String = "urn:mellelio:tag:" & UriTagType & ":"

    ''' <summary>
    ''' Filter values 0 to 7 pass ValidateFilterValue, but a tag URI accepts only 0 to 3.
    ''' </summary>
    Private Const UriRegexPatternFilterValue As String = "[0-3]"

    Public Const MinChar As Byte = 48
    Public Const MaxChar As Byte = 122

    Private Const ApplicationId52 As String = "(52)"
    Private Const ApplicationId09 As String = "(09)"

    ''' <summary>
    ''' Accepts 1 to 127 as 120-127, 100-119 or 10-99; values 1 to 9 match only when written
    ''' with three digits, as 001 to 009.
    ''' </summary>
    Private Const UriRegexPatternIdType As String = "[1][2][0-7]|[1][0-1][0-9]|[1-9][0-9]|[0][0][1-9]"
    ''' <summary>
    ''' Exactly ten digits, so Unit IDs are zero-padded in a URI; the largest field value,
    ''' 1073741823, is itself ten digits.
    ''' </summary>
    Private Const UriRegexPatternUnitId As String = "[0-9]{10}"

    ''' <summary>
    ''' Defines the minimum value of the Filter Value field.
    ''' </summary>
    Public Const MinFilterValue As Byte = 0
    ''' <summary>
    ''' Defines the maximum value of the Filter Value field.
    ''' </summary>
    Public Const MaxFilterValue As Byte = 7
    ''' <summary>
    ''' Defines the minimum value of the ID Type segment.
    ''' </summary>
    Public Const MinIDType As Short = 1
    ''' <summary>
    ''' Defines the maximum value of the ID Type segment.
    ''' </summary>
    Public Const MaxIDType As Short = 2 ^ 7 - 1
    ''' <summary>
    ''' Defines the minimum value of the Unit ID segment.
    ''' </summary>
    Public Const MinUnitId As Integer = 1
    ''' <summary>
    ''' Defines the maximum value of the Unit ID segment.
    ''' </summary>
    Public Const MaxUnitId As Integer = 2 ^ 30 - 1

    ''' <summary>
    ''' Defines a regular expression pattern for this class's tag body in a
    ''' tag URI.
    ''' </summary>
    ''' <remarks>
    ''' <ol>
    ''' <li>Filter Value segment</li>
    ''' <li>ID Type segment</li>
    ''' <li>Unit ID segment</li>
    ''' </ol>
    ''' </remarks>
    Public Const UriRegexPatternTagBody As String =
        UriRegexPatternFilterValue & "\." &
        "(?:" & UriRegexPatternIdType & ")" & "\." &
        UriRegexPatternUnitId
    ''' <summary>
    ''' Defines a complete regular expression pattern for this class's tag
    ''' in a tag URI.
    ''' </summary>
    ''' <remarks>
    ''' <ol>
    ''' <li>URI prefix (encoding scheme) for the MelleLio Zenvilix-128 tag.</li>
    ''' <li>Filter Value segment</li>
    ''' <li>ID Type segment</li>
    ''' <li>Unit ID segment</li>
    ''' </ol>
    ''' </remarks>
    Public Const UriRegexPatternTag As String =
        "^(?i)" & UriRegexPatternPrefix & "(?-i)" & UriRegexPatternTagBody & "$"
    ''' <summary>
    ''' Defines a short-form complete regular expression pattern for this
    ''' class's tag in a tag URI (doesn't include the "urn:" prefix).
    ''' </summary>
    ''' <remarks>
    ''' <ol>
    ''' <li>URI prefix (encoding scheme) for the MelleLio Zenvilix-128 tag.</li>
    ''' <li>Filter Value segment</li>
    ''' <li>ID Type segment</li>
    ''' <li>Unit ID segment</li>
    ''' </ol>
    ''' </remarks>
    Public Const UriRegexPatternTagShort As String =
        "^(?i)" & UriTagType & ":(?-i)" & UriRegexPatternTagBody & "$"

    ''' <summary>
    ''' Eight values fill the 0 to 7 range that ValidateFilterValue allows; only 0 to 2 carry a
    ''' meaning, and 3 to 7 are reserved placeholders.
    ''' </summary>
    Public Enum FilterValues As Byte
        SingleItem = 0
        Grouping = 1
        Pallet = 2
        _Reserved_3 = 3
        _Reserved_4 = 4
        _Reserved_5 = 5
        _Reserved_6 = 6
        _Reserved_7 = 7
    End Enum


#Region " Properties "

    ''' <summary>
    ''' The filter value is held in the AFI of the protocol control word, not in the EPC data
    ''' bits.
    ''' </summary>
    Public Property FilterValue() As FilterValues
        Get
            Dim Result As FilterValues = AFIToFilterValue(MyBase.AFI)
            ' AFIToFilterValue only clears the value-8 bit, so any AFI of 16 or more yields a
            ' result above 7 and throws here. For example, AFI 0x0A gives Pallet (2), while
            ' AFI 0x12 gives 0x12 and throws.
            ValidateFilterValue(Result)
            Return Result
        End Get
        Set(ByVal value As FilterValues)
            ValidateFilterValue(value)
            ' Replaces the whole PC word, so its length field and toggle bit are also
            ' rewritten to this class's 128-bit values.
            mProtocolControl = FilterValueToGen2PC(value)
        End Set
    End Property

    ''' <summary>
    ''' Spans bits 127 down to 37, the 91 bits above IdType; 91 + 7 + 30 fill all 128 bits.
    ''' </summary>
    Public Property Reserved() As Integer
        Get
            Return CInt(MyBase.GetEPCField("Reserved", 127, 37, 0UL, 0UL))
        End Get
        Set(ByVal value As Integer)
            MyBase.SetEPCField("Reserved", 127, 37, 0UL)
        End Set
    End Property

    ''' <summary>
    ''' Seven bits, 36 down to 30, which is why the limits are 1 to 127 (2^7 - 1), matching
    ''' MinIDType and MaxIDType.
    ''' </summary>
    Public Property IdType() As Short
        Get
            Return CShort(MyBase.GetEPCField("IdType", 36, 30, MinIDType, MaxIDType))
        End Get
        Set(ByVal value As Short)
            MyBase.SetEPCField("IdType", 36, 30, MinIDType, MaxIDType, CULng(value))
        End Set
    End Property

    ''' <summary>
    ''' Thirty bits, 29 down to 0, limited to 1 to 1073741823 (2^30 - 1, MaxUnitId); any value
    ''' in that range fits a signed Integer.
    ''' </summary>
    Public Property UnitId() As Integer
        Get
            Return CInt(MyBase.GetEPCField("UnitId", 29, 0, MinUnitId, MaxUnitId))
        End Get
        Set(ByVal value As Integer)
            MyBase.SetEPCField("UnitId", 29, 0, MinUnitId, MaxUnitId, CULng(value))
        End Set
    End Property

#End Region

#Region " Overridden Properties "

    Protected Overrides ReadOnly Property _EncodingScheme() As String
        Get
            Return EncodingScheme
        End Get
    End Property

    Protected Overrides ReadOnly Property _UriTagType() As String
        Get
            Return UriTagType
        End Get
    End Property

#End Region

#Region " Property's Methods "

    ''' <summary>
    ''' Accepts 0 to 7. FilterValues is a Byte, so the lower bound can never fail and only
    ''' values above 7 throw.
    ''' </summary>
    Protected Shared Sub ValidateFilterValue(ByVal FilterValue As FilterValues)
        If FilterValue < MinFilterValue Or MaxFilterValue < FilterValue Then
            Throw New EPCFieldOutOfRangeException(
                EncodingScheme, "Filter Value", FilterValue,
                MinFilterValue, MaxFilterValue
            )
        End If
    End Sub

    Protected Shared Function IsIdTypeValid(ByVal IdType As Short) As Boolean
        Return (MinIDType <= IdType) And (IdType <= MaxIDType)
    End Function

    Protected Shared Function IsUnitIdValid(ByVal UnitId As Integer) As Boolean
        Return (MinUnitId <= UnitId) And (UnitId <= MaxUnitId)
    End Function

#End Region


#Region " Constructors "

    ''' <summary>
    ''' Only AFI 7 to 10 is accepted. Through AFIToFilterValue, AFI 8, 9 and 10 map to filter
    ''' values 0, 1 and 2, and AFI 7 maps to 7.
    ''' </summary>
    Protected Friend Sub New(ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16)
        Dim AFI As Byte = Functions.GetAFIFromPC(Gen2PC)
        If Not (AFI >= 7 And AFI <= 10) Then
            Throw New ArgumentException(String.Format("The specified protocol control word is incorrect for this Cabinet Track tag." & vbCrLf & _
                    "Protocol control word = 0x{0:X4}" & vbCrLf & _
                    "AFI = 0x{1:X2}", Gen2PC, AFI), "Gen2PC")
        End If
        InitMelleLioTag(NumBits, Gen2PC, EPCData)
    End Sub

#End Region

#Region " Methods for Encoding and Decoding into the String Format "

    ''' <summary>
    ''' Yields, for example, "100,5": no padding and no filter value, so tags that differ only
    ''' in filter value give the same string.
    ''' </summary>
    Public Overrides Function GetEncodingString() As String
        Return String.Format("{0},{1}", IdType, UnitId)
    End Function

#End Region


#Region " Sorting Methods "

    ''' <inheritdoc />
    Public Function CompareTo(ByVal obj As Object) As Integer
        ' Any object that is not a MelleLioTag reaches Compare as Nothing.
        Return Compare(Me, TryCast(obj, MelleLio.MelleLioTag))
    End Function

    ''' <inheritdoc />
    Public Function CompareTo(ByVal other As Zenvilix128) As Integer Implements IComparable(Of Zenvilix128).CompareTo
        Return Compare(Me, other)
    End Function

    ''' <inheritdoc />
    Public Overloads Function Equals(ByVal other As Zenvilix128) As Boolean Implements IEquatable(Of Zenvilix128).Equals
        ' Equality means only that EPCMemory.Compare reports 0, so it follows whatever that
        ' comparison covers.
        Return Compare(Me, other) = 0
    End Function

    ''' <summary>
    ''' Sorting method.
    ''' </summary>
    Public Overloads Shared Function Compare(ByVal v1 As MelleLio.MelleLioTag, ByVal v2 As MelleLio.MelleLioTag) As Integer
        ' Takes any MelleLioTag, so tags of other MelleLio types can be ordered against this one.
        Return EPCMemory.Compare(v1, v2)
    End Function

#End Region

#Region " Validation Methods "

    ''' <summary>
    ''' Validates the tag components.
    ''' </summary>
    Public Function IsValid() As Boolean

        ' Only IdType and Unit ID are checked here; filter value and reserved bits are not.
        Dim ValidIdType As Boolean = IsIdTypeValid(IdType)
        ' AndAlso skips reading the Unit ID when IdType is already invalid.
        Dim ValidUnitId As Boolean = ValidIdType AndAlso IsUnitIdValid(CInt(MyBase.GetEPCField("UnitId", 0, 29)))

        Return ValidIdType And ValidUnitId
    End Function

#End Region

#Region " Conversion Methods "

    ''' <summary>
    ''' Extracts tag data bytes and converts to a Zenvilix-128 tag.
    ''' </summary>
    ''' <param name="Data">Tag data bytes, including Gen2 PC word and EPC Data bytes.</param>
    ''' <returns>Decoded Zenvilix-128 tag reference if success, otherwise Nothing
    ''' (on error).</returns>
    ''' <remarks>
    ''' If Nothing is returned, we don't know why exactly (a non-Zenvilix-128
    ''' tag, or a damaged tag).
    ''' </remarks>
    Public Shared Function TryConvertTagDataToZenvilix128(ByVal Data() As UInt16) _
            As Zenvilix128

        If Data Is Nothing Then
            Return Nothing
        Else
            ' Only nine words are accepted, one PC word followed by eight EPC words; any other
            ' length, including empty, returns Nothing.
            Select Case Data.Length
                Case 1 + 8
                    Dim Gen2PC As UInt16 = Data(0)
                    ' Word 0 is the PC; the words after it are passed on as EPC data.
                    Dim EPCData() As UInt16 = ArrayEx.GetSubset(Data, 1, 8)
                    Return TryConvertTagDataToZenvilix128(Gen2PC, EPCData)
                Case Else
                    Return Nothing
            End Select
        End If
    End Function

    ''' <summary>
    ''' Converts tag Gen2 PC word and EPC Data bytes to a Zenvilix-128 tag.
    ''' </summary>
    ''' <param name="Gen2PC">Tag's Gen2 PC word.</param>
    ''' <param name="EPCData">Tag's EPC Data bytes.</param>
    ''' <returns>Decoded Zenvilix-128 tag reference if success, otherwise Nothing
    ''' (on error).</returns>
    Public Shared Function TryConvertTagDataToZenvilix128(ByVal Gen2PC As UInt16, _
                                                          ByVal EPCData() As UInt16) _
            As Zenvilix128

        If EPCData Is Nothing Then
            Return Nothing
        Else
            ' The EPC data must be exactly eight words (128 bits); any other length returns Nothing
            ' without parsing.
            Select Case EPCData.Length
                Case 8
                    ' TryCast gives Nothing when the factory decodes the data as some other
                    ' encoding.
                    Return TryCast(TryConvertTagDataToEPCEncoding(
                        Gen2PC, EPCData), Zenvilix128)
                Case Else
                    Return Nothing
            End Select
        End If
    End Function

    ''' <summary>
    ''' Converts a raw URI to a Zenvilix-128 tag.
    ''' </summary>
    ''' <param name="RawURI">Pure URI value, such as
    ''' "urn:mellelio:tag:zenvilix-128:0.100.0123456789".</param>
    ''' <returns>Decoded Zenvilix-128 tag reference if success, otherwise Nothing
    ''' (on error).</returns>
    Public Shared Function TryConvertRawURItoZenvilix128(ByVal RawURI As String) _
            As Zenvilix128

        If String.IsNullOrEmpty(RawURI) Then
            Return Nothing
        Else
            Return TryCast(TryConvertRawURIToEPCEncoding(RawURI), Zenvilix128)
        End If
    End Function

    ''' <summary>
    ''' Converts tag Hex-string to a Zenvilix-128 tag.
    ''' </summary>
    ''' <param name="HexString">Tag hex-string value.</param>
    ''' <returns>Decoded Zenvilix-128 tag reference if success, otherwise Nothing
    ''' (on error).</returns>
    ''' <remarks>
    ''' Tag's Hex-encoding examples:
    ''' <ol>
    ''' <li>"30123ABC456789012345678901234567" or "0x30123abc456789012345678901234567"</li>
    ''' <li>"30123ABC45678901234567 8901234567" or "0x30123abc45678901234567 8901234567"</li>
    ''' </ol>
    ''' </remarks>
    Public Shared Function TryConvertTagHexToZenvilix128(ByVal HexString As String) _
            As Zenvilix128

        If String.IsNullOrEmpty(HexString) Then
            Return Nothing
        Else
            ' The match is case-sensitive and needs pure hex, so lowercase or spaced input
            ' gets no "0x" prefix here and goes to the parser as given.
            If Regex.IsMatch(HexString, "^[0-9A-F]+$") Then
                'This is a raw Hex-string -> append the '0x' prefix:
                HexString = "0x" & HexString
            End If

            Dim TagData As Zenvilix128 = Nothing

            Dim Encoding As EPCEncoding = TryConvertTagHexToEPCEncoding(HexString)
            If Encoding IsNot Nothing Then
                ' An AFI outside 7 to 10 makes this constructor throw ArgumentException: not a
                ' Zenvilix-128 tag, so Nothing is returned.
                Try
                    TagData = New Zenvilix128(Encoding.ProtocolControl, Encoding.GetEPCData)
                Catch ex As ArgumentException
                End Try
            End If

            Return TagData
        End If
    End Function

    Public Shared Function TryConvertTagDataToEPCEncoding(ByVal Gen2PC As UInt16, _
                                                          ByVal EPCData() As UInt16) _
            As EPCEncoding

        Try
            ' For example, PC 0x3000 with words {0x1234, 0xABCD} becomes "3000-1234ABCD". An
            ' exception anywhere in this step, such as a Nothing array, returns Nothing.
            Dim TagHex As String = Gen2PC.ToString("X4") & "-" & _
                ArrayEx.AsString(EPCData, "X4", "")
            Dim EPC As EPCEncoding = Nothing
            ' The Boolean result is ignored, so failure shows only through EPC, which starts
            ' as Nothing.
            EPCEncodingFactory.TryParseHex(TagHex, EPC)
            Return EPC
        Catch
            Return Nothing
        End Try
    End Function

    Public Shared Function TryConvertTagHexToEPCEncoding(ByVal TagHex As String) _
            As EPCEncoding

        Try
            Dim EPC As EPCEncoding = Nothing
            ' The Boolean result is ignored, so failure shows only through EPC, which starts
            ' as Nothing.
            EPCEncodingFactory.TryParseHex(TagHex, EPC)
            Return EPC
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function TryConvertRawURIToEPCEncoding(ByVal RawURI As String) _
            As EPCEncoding

        Try
            Dim EPC As EPCEncoding = Nothing
            ' The Boolean result is ignored, so failure shows only through EPC, which starts
            ' as Nothing.
            EPCEncodingFactory.TryParseRawUri(RawURI, EPC)
            Return EPC
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Parse Tag URI and Construct a Proper Zenvilix-128 Object "

    ''' <summary>
    ''' Fully-validated and properly initialized tag constructing method
    ''' that conforms to the Tag Encoding URI's pure encoding structure
    ''' defined in section 5.1.4 of the TDS 1.6 standard, as well as to the
    ''' specific coding structure defined for a Zenvilix-128 tag:
    ''' <list type="number">
    ''' <item>Check Syntax Conformance (defined by the <see cref="UriRegexPatternTag"/>
    ''' constant).</item>
    ''' <item>Extract the key-parts to work further with: {"Filter Value",
    ''' "ID Type", "Unit ID"}</item>
    ''' </list>
    ''' </summary>
    ''' <param name="Uri">Full or pure Tag Encoding URI, such as
    ''' "urn:mellelio:tag:zenvilix-128:2.100.0123456789" or pure URI,
    ''' such as "zenvilix-128:2.100.0123456789".</param>
    ''' <returns>Initialized Zenvilix-128 tag. If any error occurs - throws an
    ''' exception.</returns>
    Public Shared Function ParseTagEncodingURI(ByVal Uri As String) As Zenvilix128

        ' The short form gets "urn:mellelio:tag:" prepended so that the full pattern below can
        ' match it. A Nothing Uri makes Regex throw ArgumentNullException here.
        If Regex.IsMatch(Uri, UriRegexPatternTagShort) Then
            Uri = MelleLio.MelleLioTag.UriMelleLioTagTypePrefix & Uri
        End If

        If Regex.Match(Uri, UriRegexPatternTag).Success Then
            ' Index 4 after splitting on ":" is the tag body. For example,
            ' "urn:mellelio:tag:zenvilix-128:2.100.0123456789" gives {"2", "100", "0123456789"}.
            Dim GeneralData() As String =
                Uri.Split(New Char() {":"c})(4).Split(New Char() {"."c})
            Dim FilterValue As UInt16 = GeneralData(0)
            Dim IdType As Short = CShort(GeneralData(1))

            Return New Zenvilix128(FilterValue, IdType) With {.UnitId = CInt(GeneralData(2))}
        Else
            ' Anything that fails the full pattern throws, and TryParseTagEncodingURI turns
            ' that into False.
            Throw New EPCUriInvalidException("Zenvilix-128", Uri)
        End If
    End Function

    ''' <summary>
    ''' Fully-validated and properly initialized tag constructing method
    ''' that conforms to the Tag Encoding URI's pure encoding structure
    ''' defined in section 5.1.4 of the TDS 1.6 standard, as well as to the
    ''' specific coding structure defined for a Zenvilix-128 tag.
    ''' </summary>
    ''' <param name="Str">Full or pure Tag Encoding URI, such as
    ''' "urn:mellelio:tag:zenvilix-128:2.100.0123456789" or pure URI,
    ''' such as "zenvilix-128:2.100.0123456789".</param>
    ''' <param name="Tag">Initialized Zenvilix-128 tag.</param>
    ''' <returns>True if success and false otherwise.</returns>
    Public Shared Function TryParseTagEncodingURI(ByVal Str As String, _
                                                  ByRef Tag As Zenvilix128) As Boolean
        ' Every exception, including one for a Nothing Str, becomes False with Tag set to
        ' Nothing.
        Try
            Tag = ParseTagEncodingURI(Str)
            Return True
        Catch
            Tag = Nothing
            Return False
        End Try
    End Function

#End Region

#Region " Useful Conversion Routines For Zenvilix-128 "

    ''' <summary>
    ''' Sets the value-8 bit. Filter values 0 to 7 become AFI 8 to 15; of these, the constructor
    ''' accepts only 8, 9 and 10. For example, Pallet (2) becomes 10.
    ''' </summary>
    Public Shared Function FilterValueToAFI(ByVal FilterValue As FilterValues) As Byte
        Return FilterValue Or 8
    End Function

    ''' <summary>
    ''' Clears the value-8 bit. For example, 10 gives 2, and both 7 and 15 give 7, so distinct
    ''' AFIs can share one filter value.
    ''' </summary>
    Public Shared Function AFIToFilterValue(ByVal AFI As Byte) As FilterValues
        Return CByte(AFI And Not 8)
    End Function

    ''' <summary>
    ''' The toggle is always True, which IsValidGen2PC requires.
    ''' </summary>
    Public Shared Function FilterValueToGen2PC(ByVal FilterValue As FilterValues) As UInt16
        Return EncodeProtocolControl( _
            WordsForNumBits(NumBits), True, FilterValueToAFI(FilterValue))
    End Function

    Public Shared Function Gen2PCToFilterValue(ByVal Gen2PC As UInt16) As FilterValues
        Return AFIToFilterValue(GetAFIFromPC(Gen2PC))
    End Function

    Public Shared Function IsValidGen2PC(ByVal Gen2PC As UInt16) As Boolean
        ' The PC length field must equal the word count for 128 bits.
        Select Case GetNumWordsFromPC(Gen2PC)
            Case Is <> WordsForNumBits(NumBits)
                Return False
            Case Else
        End Select

        ' The toggle bit must be set, as it is in every PC this class builds.
        If Not GetNSIToggleBitFromPC(Gen2PC) Then
            Return False
        End If

        Dim AFI As Byte = GetAFIFromPC(Gen2PC)
        Try
            Dim FilterValue As FilterValues = AFIToFilterValue(AFI)
            ValidateFilterValue(FilterValue)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

#End Region

End Class
