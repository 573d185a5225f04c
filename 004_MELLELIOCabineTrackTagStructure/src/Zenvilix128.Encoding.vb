Imports RenleTro.RFID.EPCglobal.TDS

Partial Public Class Zenvilix128

    ''' <summary>
    ''' Registers this class with the factory, so that its tag URIs and its PC/EPC data parse
    ''' as Zenvilix-128 tags.
    ''' </summary>
    Shared Sub New()
        EPCEncodingFactory.Register(AddressOf FromTagData, AddressOf ParseTagEncodingURI)
    End Sub

    Private Shared Function FromTagData(ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16) As EPCEncoding
        If Not IsValidGen2PC(Gen2PC) Then Return Nothing
        Return New Zenvilix128(Gen2PC, EPCData)
    End Function

    ''' <summary>
    ''' A 128-bit tag with the given filter value and ID type, every other bit clear.
    ''' </summary>
    Public Sub New(ByVal FilterValue As FilterValues, ByVal IdType As Short)
        MyBase.New(NumBits, FilterValueToAFI(FilterValue))
        Me.FilterValue = FilterValue
        Me.IdType = IdType
    End Sub

    ''' <summary>
    ''' Filter value, ID type (at least three digits below 10) and ten-digit Unit ID, as
    ''' UriRegexPatternTagBody reads them: for example "2.100.0000000005".
    ''' </summary>
    Protected Overrides Function GetUriTagBody() As String
        Return String.Format("{0}.{1}.{2:D10}", CByte(FilterValue), IdType.ToString(If(IdType < 10, "000", "0")), UnitId)
    End Function

End Class
