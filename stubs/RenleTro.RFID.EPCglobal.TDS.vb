' Stand-in for the maker's EPC Tag Data Standard library (RenleTro.RFID.EPCglobal.TDS), which is
' not to be had: the Gen2 protocol-control word, EPC bit fields, hex and tag-URI parsing, and a
' factory that hands each tag to the encoding class that registered for it.
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices

Namespace RenleTro.RFID.EPCglobal.TDS

    ''' <summary>Gen2 PC word: EPC length in words in bits 15-11, toggle in bit 8, AFI in bits 7-0.</summary>
    Public Module Functions
        Public Function EncodeProtocolControl(NumWords As Integer, Toggle As Boolean, AFI As Byte) As UInt16
            Return CUShort(((NumWords And &H1F) << 11) Or If(Toggle, &H100, 0) Or AFI)
        End Function
        Public Function WordsForNumBits(NumBits As Integer) As Integer
            Return (NumBits + 15) \ 16
        End Function
        Public Function GetAFIFromPC(Gen2PC As UInt16) As Byte
            Return CByte(Gen2PC And &HFF)
        End Function
        Public Function GetNumWordsFromPC(Gen2PC As UInt16) As Integer
            Return Gen2PC >> 11
        End Function
        Public Function GetNSIToggleBitFromPC(Gen2PC As UInt16) As Boolean
            Return (Gen2PC And &H100) <> 0
        End Function
    End Module

    Public MustInherit Class EPCEncoding
        Protected mProtocolControl As UInt16
        Protected mEPCData() As UInt16 = New UInt16() {}

        Public ReadOnly Property ProtocolControl As UInt16
            Get
                Return mProtocolControl
            End Get
        End Property

        Public ReadOnly Property AFI As Byte
            Get
                Return GetAFIFromPC(mProtocolControl)
            End Get
        End Property

        Public Overridable ReadOnly Property UriTagPrefix As String
            Get
                Return Nothing
            End Get
        End Property

        Protected MustOverride ReadOnly Property _EncodingScheme As String

        Public Function GetEPCData() As UInt16()
            Return CType(mEPCData.Clone(), UInt16())
        End Function

        ''' <summary>"0x", the PC word and the EPC words, in upper-case hex.</summary>
        Public Function GetHexStringFull() As String
            Return "0x" & mProtocolControl.ToString("X4") & Utility.ArrayEx.AsString(mEPCData, "X4", "")
        End Function

        Public Overridable Function GetEncodingString() As String
            Return Utility.ArrayEx.AsString(mEPCData, "X4", "")
        End Function

        ''' <summary>The body of the tag URI after its prefix.</summary>
        Protected Overridable Function GetUriTagBody() As String
            Return GetEncodingString()
        End Function

        Public Function GetTagUriString() As String
            If UriTagPrefix Is Nothing Then Return GetHexStringFull()
            Return UriTagPrefix & GetUriTagBody()
        End Function

        Public Overrides Function ToString() As String
            Return GetTagUriString()
        End Function

        Public Shared Function CreateEPCDataArray(NumWords As Integer) As UInt16()
            Return New UInt16(NumWords - 1) {}
        End Function

        ''' <summary>Bit 0 is the lowest bit of the last EPC word; bits past the data read as 0.</summary>
        Protected Function GetEPCField(FieldName As String, FirstBit As Integer, LastBit As Integer) As ULong
            Dim Value As ULong = 0
            For Bit As Integer = Math.Max(FirstBit, LastBit) To Math.Min(FirstBit, LastBit) Step -1
                Dim Word As Integer = mEPCData.Length - 1 - Bit \ 16
                Value <<= 1
                If Word >= 0 AndAlso (mEPCData(Word) And (1 << (Bit Mod 16))) <> 0 Then Value = Value Or 1UL
            Next
            Return Value
        End Function

        Protected Function GetEPCField(FieldName As String, FirstBit As Integer, LastBit As Integer, MinValue As ULong, MaxValue As ULong) As ULong
            Return GetEPCField(FieldName, FirstBit, LastBit)
        End Function

        Protected Sub SetEPCField(FieldName As String, FirstBit As Integer, LastBit As Integer, Value As ULong)
            Dim Low As Integer = Math.Min(FirstBit, LastBit)
            For Bit As Integer = Low To Math.Max(FirstBit, LastBit)
                Dim Word As Integer = mEPCData.Length - 1 - Bit \ 16
                If Word < 0 Then Continue For
                Dim Mask As UInt16 = CUShort(1 << (Bit Mod 16))
                If Bit - Low < 64 AndAlso ((Value >> (Bit - Low)) And 1UL) <> 0 Then
                    mEPCData(Word) = mEPCData(Word) Or Mask
                Else
                    mEPCData(Word) = mEPCData(Word) And Not Mask
                End If
            Next
        End Sub

        Protected Sub SetEPCField(FieldName As String, FirstBit As Integer, LastBit As Integer, MinValue As ULong, MaxValue As ULong, Value As ULong)
            If Value < MinValue OrElse Value > MaxValue Then
                Throw New EPCFieldOutOfRangeException(_EncodingScheme, FieldName, Value, MinValue, MaxValue)
            End If
            SetEPCField(FieldName, FirstBit, LastBit, Value)
        End Sub
    End Class

    ''' <summary>A tag outside the EPC header scheme, and the encoding of any tag no class claims.</summary>
    Public Class NonEPCTag
        Inherits EPCEncoding

        Protected Overrides ReadOnly Property _EncodingScheme As String
            Get
                Return "Raw"
            End Get
        End Property

        Protected Friend Sub InitNonEPCTag(NumBits As Integer, Gen2PC As UInt16, EPCData() As UInt16)
            mProtocolControl = Gen2PC
            mEPCData = If(EPCData, CreateEPCDataArray(WordsForNumBits(NumBits)))
        End Sub
    End Class

    ''' <summary>A 96-bit SGTIN (header 0x30).</summary>
    Public Class SGTIN96
        Inherits NonEPCTag

        Protected Overrides ReadOnly Property _EncodingScheme As String
            Get
                Return "SGTIN-96"
            End Get
        End Property
    End Class

    Public NotInheritable Class EPCMemory
        ''' <summary>Orders by PC word, then EPC words; Nothing sorts first.</summary>
        Public Shared Function Compare(v1 As EPCEncoding, v2 As EPCEncoding) As Integer
            If v1 Is Nothing OrElse v2 Is Nothing Then Return If(v1 Is Nothing, 0, 1) - If(v2 Is Nothing, 0, 1)
            Dim Result As Integer = v1.ProtocolControl.CompareTo(v2.ProtocolControl)
            Dim d1 = v1.GetEPCData(), d2 = v2.GetEPCData()
            For i As Integer = 0 To Math.Min(d1.Length, d2.Length) - 1
                If Result <> 0 Then Exit For
                Result = d1(i).CompareTo(d2(i))
            Next
            Return If(Result <> 0, Result, d1.Length.CompareTo(d2.Length))
        End Function
    End Class

    ''' <summary>
    ''' Hands text or tag memory to the encoding classes. Each class registers from its shared
    ''' constructor, which the factory runs for every encoding class it finds in the assemblies
    ''' loaded or referenced by its caller.
    ''' </summary>
    Public NotInheritable Class EPCEncodingFactory
        Private Shared ReadOnly DataParsers As New List(Of Func(Of UInt16, UInt16(), EPCEncoding))
        Private Shared ReadOnly UriParsers As New List(Of Func(Of String, EPCEncoding))
        Private Shared ReadOnly Searched As New HashSet(Of String)

        Public Shared Sub Register(DataParser As Func(Of UInt16, UInt16(), EPCEncoding), UriParser As Func(Of String, EPCEncoding))
            SyncLock Searched
                DataParsers.Add(DataParser)
                UriParsers.Add(UriParser)
            End SyncLock
        End Sub

        Private Shared Sub FindEncodings(Caller As Reflection.Assembly)
            Dim Assemblies As New List(Of Reflection.Assembly)(AppDomain.CurrentDomain.GetAssemblies())
            Dim NewCaller As Boolean
            SyncLock Searched
                NewCaller = Searched.Add("caller " & Caller.FullName)
            End SyncLock
            For Each Name In If(NewCaller, Caller.GetReferencedAssemblies(), New Reflection.AssemblyName() {})
                Try
                    Assemblies.Add(Reflection.Assembly.Load(Name))
                Catch
                End Try
            Next
            For Each Asm In Assemblies
                SyncLock Searched
                    If Not Searched.Add(Asm.FullName) Then Continue For
                End SyncLock
                Dim Types() As Type
                Try
                    Types = Asm.GetTypes()
                Catch ex As Reflection.ReflectionTypeLoadException
                    Types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try
                For Each T In Types
                    If T.IsSubclassOf(GetType(EPCEncoding)) Then RuntimeHelpers.RunClassConstructor(T.TypeHandle)
                Next
            Next
        End Sub

        Private Shared Function Parsers(Of T)(List As List(Of T)) As T()
            SyncLock Searched
                Return List.ToArray()
            End SyncLock
        End Function

        ''' <summary>Takes "0x" + PC + EPC words, "PPPP-EEEE...", or the same without a prefix; spaces are ignored.</summary>
        Public Shared Function TryParseHex(Text As String, ByRef Result As EPCEncoding) As Boolean
            FindEncodings(Reflection.Assembly.GetCallingAssembly())
            Return ParseHex(Text, Result)
        End Function

        Private Shared Function ParseHex(Text As String, ByRef Result As EPCEncoding) As Boolean
            Result = Nothing
            If Text Is Nothing Then Return False
            Dim Hex As String = Regex.Replace(Text, "\s", "")
            If Hex.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then Hex = Hex.Substring(2)
            If Hex.Length > 4 AndAlso Hex(4) = "-"c Then Hex = Hex.Remove(4, 1)
            If Not Regex.IsMatch(Hex, "^([0-9A-Fa-f]{4})+$") Then Return False
            Dim PC As UInt16 = Convert.ToUInt16(Hex.Substring(0, 4), 16)
            Dim Data(Hex.Length \ 4 - 2) As UInt16
            For i As Integer = 0 To Data.Length - 1
                Data(i) = Convert.ToUInt16(Hex.Substring(4 + 4 * i, 4), 16)
            Next
            For Each Parser In Parsers(DataParsers)
                Try
                    Result = Parser(PC, CType(Data.Clone(), UInt16()))
                Catch
                    Result = Nothing
                End Try
                If Result IsNot Nothing Then Return True
            Next
            Dim Tag As NonEPCTag = If(Data.Length = 6 AndAlso Data(0) >> 8 = &H30, New SGTIN96, New NonEPCTag)
            Tag.InitNonEPCTag(Data.Length * 16, PC, Data)
            Result = Tag
            Return True
        End Function

        Public Shared Function TryParseRawUri(Uri As String, ByRef Result As EPCEncoding) As Boolean
            FindEncodings(Reflection.Assembly.GetCallingAssembly())
            Return ParseRawUri(Uri, Result)
        End Function

        Private Shared Function ParseRawUri(Uri As String, ByRef Result As EPCEncoding) As Boolean
            Result = Nothing
            If String.IsNullOrEmpty(Uri) Then Return False
            For Each Parser In Parsers(UriParsers)
                Try
                    Result = Parser(Uri)
                Catch
                    Result = Nothing
                End Try
                If Result IsNot Nothing Then Return True
            Next
            Return False
        End Function

        ''' <summary>A tag URI or any of the hex forms.</summary>
        Public Shared Function TryParse(Text As String, ByRef Result As EPCEncoding) As Boolean
            FindEncodings(Reflection.Assembly.GetCallingAssembly())
            If Text IsNot Nothing AndAlso Text.Contains(":") Then Return ParseRawUri(Text, Result)
            Return ParseHex(Text, Result)
        End Function
    End Class

    Public Class EPCFieldOutOfRangeException
        Inherits ArgumentOutOfRangeException

        Public Sub New(EncodingScheme As String, FieldName As String, Value As Object, MinValue As Object, MaxValue As Object)
            MyBase.New(FieldName, Value, String.Format("{0}: {1} must lie between {2} and {3}.", EncodingScheme, FieldName, MinValue, MaxValue))
        End Sub
    End Class

    Public Class EPCUriInvalidException
        Inherits FormatException

        Public Sub New(EncodingScheme As String, Uri As String)
            MyBase.New(String.Format("Not a valid {0} tag URI: {1}", EncodingScheme, Uri))
        End Sub
    End Class

End Namespace

Namespace RenleTro.Utility
    Public NotInheritable Class ArrayEx
        Public Shared Function GetSubset(Of T)(Source() As T, Start As Integer, Count As Integer) As T()
            Dim Result(Count - 1) As T
            Array.Copy(Source, Start, Result, 0, Count)
            Return Result
        End Function

        Public Shared Function AsString(Of T As IFormattable)(Source() As T, Format As String, Separator As String) As String
            Return String.Join(Separator, Source.Select(Function(v) v.ToString(Format, Nothing)))
        End Function
    End Class
End Namespace
