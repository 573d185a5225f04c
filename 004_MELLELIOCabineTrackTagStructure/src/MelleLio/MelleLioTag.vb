Imports System.Text.RegularExpressions
Imports RenleTro.Utility
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.Functions
Imports RenleTro.RFID.EPCglobal.TDS.EPCEncoding

Namespace MelleLio

    ''' <summary>
    ''' Represents a MelleLio tag.
    ''' </summary>
    <System.Diagnostics.DebuggerDisplay("{ToString(),nq}"), _
        CLSCompliant(False)> _
    Public MustInherit Class MelleLioTag
        Inherits NonEPCTag

        ''' <summary>
        ''' Defines the MelleLio namespace ID.
        ''' </summary>
        ''' <remarks>
        ''' For use in building EPC tag URIs: urn:mellelio.
        ''' </remarks>
        Public Const UrnMelleLioNamespaceId As String = "mellelio"
        ''' <summary>
        ''' Defines the MelleLio tag type prefix.
        ''' </summary>
        Public Const UriMelleLioTagTypePrefix As String = "urn:" & UrnMelleLioNamespaceId & ":tag:"
        ''' <summary>
        ''' Defines the MelleLio tag type regex pattern (one for all MelleLio tags).
        ''' </summary>
        Public Const UriMelleLioTagTypeRegexPattern As String = "[a-z]+-[0-9]+"
        ''' <summary>
        ''' Defines the MelleLio tag body regex pattern (altered version for all
        ''' MelleLio tags).
        ''' </summary>
        Public Const UriMelleLioTagBodyRegexPattern As String = ".+"
        ''' <summary>
        ''' Defines the full MelleLio tag encoding regex pattern.
        ''' </summary>
        Public Const UriMelleLioTagEncodingRegexPattern As String = _
            "^" & UriMelleLioTagTypePrefix & UriMelleLioTagTypeRegexPattern & ":" & _
            UriMelleLioTagBodyRegexPattern & "$"
        ''' <summary>
        ''' Defines the full MelleLio tag encoding regex pattern (Short version).
        ''' </summary>
        Public Const UriMelleLioTagEncodingRegexPatternTagShort As String = _
            "^" & UriMelleLioTagTypeRegexPattern & ":" & _
            UriMelleLioTagBodyRegexPattern & "$"


        ''' <summary>
        ''' The high byte of the first EPC word. For example, word 0x3012 gives header 0x30 and
        ''' sub-header 0x12.
        ''' </summary>
        Public ReadOnly Property Header() As Byte
            Get
                ' Empty EPC data has no header byte, so this throws instead of returning a value.
                If mEPCData.Length < 1 Then
                    Throw New Exception("Insufficient EPC Data bytes in this tag.")
                End If

                Return CByte(mEPCData(0) >> 8)
            End Get
        End Property

        Public ReadOnly Property SubHeader() As Byte
            Get
                If mEPCData.Length < 1 Then
                    Throw New Exception("Insufficient EPC Data bytes in this tag.")
                End If

                Return CByte(mEPCData(0) And 255)
            End Get
        End Property

        ''' <summary>
        ''' For example, "urn:mellelio:tag:zenvilix-128:". Returns Nothing when the subclass supplies no
        ''' tag type.
        ''' </summary>
        Public Overrides ReadOnly Property UriTagPrefix() As String
            Get
                Dim UriTagType As String = _UriTagType
                If UriTagType Is Nothing Then
                    Return Nothing
                Else
                    Return UriMelleLioTagTypePrefix & UriTagType & ":"
                End If
            End Get
        End Property


        Protected MustOverride ReadOnly Property _UriTagType() As String


        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Builds the PC from the word count for NumBits, with the toggle set and the given AFI.
        ''' </summary>
        Protected Sub New(ByVal NumBits As Integer, ByVal AFI As Byte)
            MyBase.New()
            Dim NewGen2PC As UInt16 = EncodeProtocolControl(
                WordsForNumBits(NumBits), True, AFI)
            Dim NewEPCData() As UInt16 = EPCEncoding.CreateEPCDataArray(WordsForNumBits(NumBits))
            InitMelleLioTag(NumBits, NewGen2PC, NewEPCData)
        End Sub

        Protected Sub New(ByVal NumBits As Integer, ByVal AFI As Byte, _
            ByVal Header As Byte, ByVal SubHeader As Byte)

            MyBase.New()
            Dim NewGen2PC As UInt16 = EncodeProtocolControl(
                WordsForNumBits(NumBits), True, AFI)
            Dim NewEPCData() As UInt16 = CreateEPCDataArray(
                WordsForNumBits(NumBits), Header, SubHeader)
            InitMelleLioTag(NumBits, NewGen2PC, NewEPCData)
        End Sub

        ''' <summary>
        ''' The caller's array is passed on as it is, and its length is not compared with NumBits
        ''' here.
        ''' </summary>
        Protected Sub New(ByVal NumBits As Integer, ByVal AFI As Byte, ByVal EPCData() As UInt16)
            MyBase.New()
            Dim NewGen2PC As UInt16 = EncodeProtocolControl(
                WordsForNumBits(NumBits), True, AFI)

            InitMelleLioTag(NumBits, NewGen2PC, EPCData)
        End Sub

        Protected Sub New(ByVal NumBits As Integer, ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16)
            MyBase.New()
            InitMelleLioTag(NumBits, Gen2PC, EPCData)
        End Sub


        ''' <summary>
        ''' Every constructor and initializer ends here, so setup common to all MelleLio tags belongs
        ''' in this method.
        ''' </summary>
        Protected Sub InitMelleLioTag(ByVal NumBits As Integer, ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16)
            InitNonEPCTag(NumBits, Gen2PC, EPCData)
        End Sub

        Protected Sub InitMelleLioTag(ByVal NumBits As Integer, ByVal Gen2PC As UInt16, ByVal EPCData() As UInt16, ByVal ExpectedHeaderByte As Byte, ByVal ExpectedSubHeaderByte As Byte)
            ' Initialization runs before the header check, so on a mismatch the PC and data are
            ' already set when the exception is thrown.
            InitMelleLioTag(NumBits, Gen2PC, EPCData)
            'Verifying the header bytes:

            Dim aHeader As Byte
            aHeader = CByte(EPCData(0) >> 8)

            If aHeader <> ExpectedHeaderByte Then
                Throw New ArgumentException(String.Format("Header byte validation fails. Header Byte: 0x{0}. Expected Byte: 0x{1}", aHeader, ExpectedHeaderByte), "Value")
            End If

            Dim aSubHeader As Byte
            aSubHeader = CByte(EPCData(0) And 255)

            If aSubHeader <> ExpectedSubHeaderByte Then
                Throw New ArgumentException(String.Format("Sub-Header byte validation fails. Sub-Header Byte: 0x{0}. Expected Byte: 0x{1}", aSubHeader, ExpectedSubHeaderByte), "Value")
            End If
        End Sub


        ''' <summary>
        ''' NumWords must be at least 1, or EPCData(0) throws. For example, header 0x30 and
        ''' sub-header 0x12 give first word 0x3012, and every later word is 0.
        ''' </summary>
        Protected Shared Function CreateEPCDataArray(ByVal NumWords As Integer, ByVal Header As Byte, ByVal SubHeader As Byte) As UInt16()
            Dim EPCData(NumWords - 1) As UInt16
            EPCData(0) = CUShort(Header) << 8 Or SubHeader
            Return EPCData
        End Function

    End Class

End Namespace
