Imports MELLELIO.CabineTrack.TagStructure
Imports RenleTro.RFID.EPCglobal.TDS
Imports Xunit

''' <summary>
''' Checks Zenvilix128's conversions between Gen2 hex strings or word arrays, tag URIs, filter
''' values, AFI bytes and PC words, together with the range rules on IdType, UnitId and FilterValue.
''' The decoders are Try-style: for input they refuse they answer Nothing, or False with the tag
''' left Nothing, so the refusal tests assert Null instead of expecting exceptions. The property
''' setters, by contrast, throw EPCFieldOutOfRangeException when a value is out of range. PalletHex
''' is the known-good tag, and the variants swap its PC word or its last three words by substring.
''' </summary>
Public Class TagStructureTests

    ' PC 0x410A: 8 words, toggle set, AFI 10 (filter value Pallet); IdType 100, UnitId 5.
    Private Const PalletHex As String = "410A" & "00000000000000000000" & "0019" & "0000" & "0005"

    <Fact>
    Public Sub HexStringDecodesToTag()
        Dim Tag = Zenvilix128.TryConvertTagHexToZenvilix128(PalletHex)
        Assert.Equal(Zenvilix128.FilterValues.Pallet, Tag.FilterValue)
        Assert.Equal(100S, Tag.IdType)
        Assert.Equal(5, Tag.UnitId)
        Assert.Equal("100,5", Tag.GetEncodingString())
        Assert.True(Tag.IsValid())
    End Sub

    <Fact>
    Public Sub HexWithAfiOutsideSevenToTenIsRefused()
        ' Only the PC word changes, moving the AFI from 10 to 11; non-hex and empty input also
        ' give Nothing rather than throwing.
        Assert.Null(Zenvilix128.TryConvertTagHexToZenvilix128("410B" & PalletHex.Substring(4)))
        Assert.Null(Zenvilix128.TryConvertTagHexToZenvilix128("not hex"))
        Assert.Null(Zenvilix128.TryConvertTagHexToZenvilix128(""))
    End Sub

    <Fact>
    Public Sub TagDataDecodesOnlyAsEightEpcWords()
        ' The array is the PC followed by the eight EPC words it announces; the seven-element
        ' array holds only six and is refused.
        Dim Words() As UInt16 = {&H410A, 0, 0, 0, 0, 0, &H19, 0, 5}
        Dim Tag = Zenvilix128.TryConvertTagDataToZenvilix128(Words)
        Assert.Equal(100S, Tag.IdType)
        Assert.Equal(5, Tag.UnitId)
        Assert.Null(Zenvilix128.TryConvertTagDataToZenvilix128(New UInt16() {&H410A, 0, 0, 0, &H19, 0, 5}))
        ' A PC of another length is not a Zenvilix-128 tag.
        Assert.Null(Zenvilix128.TryConvertTagDataToZenvilix128(&H3000, New UInt16(5) {}))
    End Sub

    <Fact>
    Public Sub TagUriParses()
        Dim Tag As Zenvilix128 = Nothing
        ' The unit 1073741823 equals MaxUnitId, the top of the accepted range.
        Assert.True(Zenvilix128.TryParseTagEncodingURI("urn:mellelio:tag:zenvilix-128:2.100.1073741823", Tag))
        Assert.Equal(Zenvilix128.FilterValues.Pallet, Tag.FilterValue)
        Assert.Equal(100S, Tag.IdType)
        Assert.Equal(Zenvilix128.MaxUnitId, Tag.UnitId)
        Assert.Equal("urn:mellelio:tag:zenvilix-128:2.100.1073741823", Tag.GetTagUriString())
        Assert.True(Tag.IsValid())
        ' The short prefix is accepted in capitals, the zero-padded 005 parses as IdType 5, and
        ' filter 1 is Grouping.
        Assert.True(Zenvilix128.TryParseTagEncodingURI("ZENVILIX-128:1.005.0000000001", Tag))
        Assert.Equal(Zenvilix128.FilterValues.Grouping, Tag.FilterValue)
        Assert.Equal(5S, Tag.IdType)
        ' The raw-URI converter returns the tag itself, accepting filter 0 and IdType 127.
        Dim Raw = Zenvilix128.TryConvertRawURItoZenvilix128("urn:mellelio:tag:zenvilix-128:0.127.0000000007")
        Assert.Equal(127S, Raw.IdType)
    End Sub

    ''' <summary>
    ''' Each case breaks one rule: filter 4, IdType 128, a nine-digit unit, a unit above MaxUnitId,
    ''' another scheme, and Nothing.
    ''' </summary>
    <Theory>
    <InlineData("urn:mellelio:tag:zenvilix-128:4.100.1234567890")>
    <InlineData("urn:mellelio:tag:zenvilix-128:2.128.1234567890")>
    <InlineData("urn:mellelio:tag:zenvilix-128:2.100.123456789")>
    <InlineData("urn:mellelio:tag:zenvilix-128:2.100.1234567890")>
    <InlineData("urn:mellelio:tag:sgtin-96:2.100.1234567890")>
    <InlineData(Nothing)>
    Public Sub UriBreakingThePatternOrTheUnitIdRangeIsRefused(Uri As String)
        Dim Tag As Zenvilix128 = Nothing
        Assert.False(Zenvilix128.TryParseTagEncodingURI(Uri, Tag))
        Assert.Null(Tag)
        Assert.Null(Zenvilix128.TryConvertRawURItoZenvilix128(Uri))
    End Sub

    <Fact>
    Public Sub TagUriTextOrderingAndEquality()
        Dim Tag = Zenvilix128.TryConvertTagHexToZenvilix128(PalletHex)
        ' Formatting pads IdType to three digits and the unit to ten.
        Assert.Equal("urn:mellelio:tag:zenvilix-128:2.100.0000000005", Tag.GetTagUriString())
        Dim Small = Zenvilix128.TryConvertTagHexToZenvilix128("410A" & "00000000000000000000" & "0000" & "4000" & "0001")
        Assert.Equal("urn:mellelio:tag:zenvilix-128:2.001.0000000001", Small.GetTagUriString())
        ' A leading "0x" is accepted and gives an equal tag.
        Dim Same = Zenvilix128.TryConvertTagHexToZenvilix128("0x" & PalletHex)
        Assert.True(Tag.Equals(Same))
        Assert.Equal(0, Tag.CompareTo(Same))
        ' Small has IdType 1, so it sorts before Tag with IdType 100.
        Assert.True(Small.CompareTo(Tag) < 0)
        ' Comparing with an object of another type gives a positive result instead of throwing.
        Assert.True(Tag.CompareTo(CObj("text")) > 0)
        ' Same ID type and unit, other filter value: equal encoding strings, unequal tags.
        Dim Single1 = Zenvilix128.TryConvertTagHexToZenvilix128("4108" & PalletHex.Substring(4))
        Assert.Equal(Tag.GetEncodingString(), Single1.GetEncodingString())
        Assert.False(Tag.Equals(Single1))
    End Sub

    <Fact>
    Public Sub IsValidChecksIdTypeAndUnitId()
        ' Decoding does not range-check: a zero IdType or a zero UnitId still yields a tag, and
        ' IsValid rejects it.
        Assert.False(Zenvilix128.TryConvertTagHexToZenvilix128("410A" & PalletHex.Substring(4, 20) & "0000" & "0000" & "0005").IsValid())
        Assert.False(Zenvilix128.TryConvertTagHexToZenvilix128("410A" & PalletHex.Substring(4, 20) & "0019" & "0000" & "0000").IsValid())
        Dim Tag As New Zenvilix128(Zenvilix128.FilterValues.SingleItem, 3)
        ' Unlike the decoders, the setters throw on out-of-range values; MaxUnitId itself is
        ' accepted.
        Assert.Throws(Of EPCFieldOutOfRangeException)(Sub() Tag.IdType = 0)
        Assert.Throws(Of EPCFieldOutOfRangeException)(Sub() Tag.UnitId = Zenvilix128.MaxUnitId + 1)
        Tag.UnitId = Zenvilix128.MaxUnitId
        Assert.True(Tag.IsValid())
    End Sub

    <Fact>
    Public Sub FilterValueAfiAndPcConversions()
        Assert.Equal(CByte(10), Zenvilix128.FilterValueToAFI(Zenvilix128.FilterValues.Pallet))
        ' AFI 15 still maps to a filter value, the reserved one.
        Assert.Equal(Zenvilix128.FilterValues._Reserved_7, Zenvilix128.AFIToFilterValue(15))
        Assert.Equal(CUShort(&H4109), Zenvilix128.FilterValueToGen2PC(Zenvilix128.FilterValues.Grouping))
        Assert.Equal(Zenvilix128.FilterValues.Grouping, Zenvilix128.Gen2PCToFilterValue(&H4109))
        Assert.True(Zenvilix128.IsValidGen2PC(&H4109))
        ' Each near-miss of the valid PC 0x4109 is refused.
        Assert.False(Zenvilix128.IsValidGen2PC(&H4009))
        Assert.False(Zenvilix128.IsValidGen2PC(&H3109))
        Assert.False(Zenvilix128.IsValidGen2PC(&H4110))
        Dim Tag As New Zenvilix128(Zenvilix128.FilterValues.SingleItem, 3)
        Tag.FilterValue = Zenvilix128.FilterValues.Pallet
        ' Setting FilterValue rewrites the ProtocolControl word, here to the Pallet PC.
        Assert.Equal(CUShort(&H410A), Tag.ProtocolControl)
        Assert.Throws(Of EPCFieldOutOfRangeException)(Sub() Tag.FilterValue = CType(8, Zenvilix128.FilterValues))
    End Sub

End Class
