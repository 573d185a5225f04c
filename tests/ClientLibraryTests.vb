Imports System.IO
Imports System.Runtime.Serialization
Imports MELLELIO.CabineTrack.TagStructure
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports Xunit

Public Class ClientLibraryTests

    ''' <summary>
    ''' Shared with the other tests of the assembly, since it is Friend; the assertions that use it
    ''' expect fixed IdType and UnitId values, so they must change together with this text.
    ''' </summary>
    Friend Const PalletHex As String = "0x410A00000000000000000000001900000005"

    ''' <summary>
    ''' Writes the value with DataContractSerializer and reads it back, so a test sees only what the
    ''' data contract carries, much as a client and service would over the wire.
    ''' </summary>
    Private Shared Function RoundTrip(Of T)(Value As T) As T
        Dim Serializer As New DataContractSerializer(GetType(T))
        Using Stream As New MemoryStream
            Serializer.WriteObject(Stream, Value)
            ' Rewinds the stream, because ReadObject would otherwise start at the end and find no
            ' data.
            Stream.Position = 0
            Return CType(Serializer.ReadObject(Stream), T)
        End Using
    End Function

    <Fact>
    Public Sub ObservationParsesItsTagAndSurvivesTheWire()
        ' Built from hex text, so the observation must parse the tag itself; the assertions after
        ' it check the parsed fields, not just the raw text.
        Dim Obs As New Observation(Date.Now, PalletHex, "ST1", 2, Observation.ObservationType.Visibility, "user", 0, Nothing)
        Assert.Equal(100S, Obs.RFIDTag.IdType)
        Assert.Equal("urn:mellelio:tag:zenvilix-128:2.100.0000000005", Obs.TagAsString)
        ' Checks that the parsed tag, the raw EPC text and the station name all survive
        ' serialization.
        Dim Received = RoundTrip(Obs)
        Assert.Equal(5, Received.RFIDTag.UnitId)
        Assert.Equal(PalletHex, Received.EPCData)
        Assert.Equal("ST1", Received.StationName)
        ' Assert.Same requires the clone to share the same TagId instance, while EPCData only has
        ' to be equal text.
        Dim Copy = Obs.Clone()
        Assert.Same(Obs.TagId, Copy.TagId)
        Assert.Equal(Obs.EPCData, Copy.EPCData)
    End Sub

    <Fact>
    Public Sub EpcTextThatDoesNotParseIsKeptAndEmptyClears()
        ' Text that does not parse leaves TagId Nothing, yet TagAsString falls back to the raw
        ' text.
        Dim Obs As New Observation With {.EPCData = "not a tag"}
        Assert.Null(Obs.TagId)
        Assert.Equal("not a tag", Obs.TagAsString)
        ' An empty string is expected to clear EPCData to Nothing rather than keep an empty value.
        Obs.EPCData = ""
        Assert.Null(Obs.EPCData)
        ' Built from an already parsed tag; EPCData is expected to give back the same hex text the
        ' tag came from.
        Dim Info As New RFIDTagReadInfo(Date.Now, Zenvilix128.TryConvertTagHexToZenvilix128(PalletHex), 1, RFIDTagReadInfo.ObservationType.PortalVisibility)
        Assert.Equal(PalletHex, Info.EPCData)
        Assert.Equal(100S, RoundTrip(Info).RFIDTag.IdType)
        ' Clearing EPCData is expected to clear the parsed tag as well.
        Info.EPCData = Nothing
        Assert.Null(Info.TagId)
    End Sub

    <Fact>
    Public Sub ObservationTypeCodesRoundTripOrFallBackToUnknown()
        Dim Obs As New Observation
        ' Every enum member must survive ObservationTypeToCode followed by SetObsType, except
        ' ItemBackordered here and Deactivate in the second loop, which are expected to come back
        ' as Unknown.
        For Each Type As Observation.ObservationType In [Enum].GetValues(GetType(Observation.ObservationType))
            Obs.SetObsType(Observation.ObservationTypeToCode(Type))
            Assert.Equal(If(Type = Observation.ObservationType.ItemBackordered, Observation.ObservationType.Unknown, Type), Obs.ObsType)
        Next
        Dim Info As New RFIDTagReadInfo
        For Each Type As RFIDTagReadInfo.ObservationType In [Enum].GetValues(GetType(RFIDTagReadInfo.ObservationType))
            Info.SetObsType(RFIDTagReadInfo.ObservationTypeToCode(Type))
            Assert.Equal(If(Type = RFIDTagReadInfo.ObservationType.Deactivate, RFIDTagReadInfo.ObservationType.Unknown, Type), Info.ObsType)
        Next
        ' A Nothing code also maps to Unknown instead of failing.
        Info.SetObsType(Nothing)
        Assert.Equal(RFIDTagReadInfo.ObservationType.Unknown, Info.ObsType)
    End Sub

    <Fact>
    Public Sub CoreMessageErrorRules()
        Dim Reply As New CoreResponse
        Assert.False(Reply.IsError)
        ' SerialNumberNotInShipment counts as an error but not a transport error, while
        ' ServerFault counts as both, so IsTxError depends on the code.
        Reply.SetError(ErrorCode.SerialNumberNotInShipment, "x")
        Assert.True(Reply.IsError)
        Assert.False(Reply.IsTxError)
        Reply.SetError(ErrorCode.ServerFault, "y")
        Assert.True(Reply.IsTxError)
        ' ClearError resets both the flag and the message, leaving ErrMsg an empty string rather
        ' than Nothing.
        Reply.ClearError()
        Assert.False(Reply.IsError)
        Assert.Equal("", Reply.ErrMsg)
        ' The constructor taking a code and a message must keep ErrCode across serialization.
        Dim Reply2 = RoundTrip(New StationMaster(ErrorCode.InvalidActivationKey, "bad"))
        Assert.Equal(ErrorCode.InvalidActivationKey, Reply2.ErrCode)
    End Sub

    <Fact>
    Public Sub AntennaMasterCompare()
        Dim A As New AntennaMaster With {.StationName = "S", .AntennaID = 1, .RFIDAntenna = 9, .TxPower = 30}
        Dim B As New AntennaMaster With {.StationName = "S", .AntennaID = 1, .RFIDAntenna = 9, .TxPower = 30}
        ' Compare is expected to include TxPower, so a one-unit change makes two otherwise equal
        ' antennas differ.
        Assert.True(AntennaMaster.Compare(A, B))
        B.TxPower = 29
        Assert.False(AntennaMaster.Compare(A, B))
    End Sub

    <Fact>
    Public Sub TagStoreOffersTheOldestUntilAcknowledged()
        Dim Store As New TagObservationStore
        ' Cnt and Obs are filled by EntriesAvailable through its ByRef parameters.
        Dim Cnt As Integer, Obs As Observation = Nothing
        Assert.True(Store.IsEmpty())
        Assert.False(Store.EntriesAvailable(Cnt, Obs))
        Dim First As New Observation With {.StationName = "1"}
        Store.Enqueue(First)
        Store.Enqueue(New Observation With {.StationName = "2"})
        ' The oldest entry is offered, and offered again on the next call, until its count is
        ' acknowledged.
        Assert.True(Store.EntriesAvailable(Cnt, Obs))
        Assert.Same(First, Obs)
        Dim FirstCnt = Cnt
        Assert.True(Store.EntriesAvailable(Cnt, Obs))
        Assert.Same(First, Obs)
        ' Acknowledging the count from the first offer lets the next entry come forward.
        Store.Acknowledge(FirstCnt)
        Assert.True(Store.EntriesAvailable(Cnt, Obs))
        Assert.Equal("2", Obs.StationName)
        Store.ClearAll()
        Assert.True(Store.IsEmpty())
    End Sub

    <Fact>
    Public Sub DisconnectedControlQueuesAndMovesObservationsToTheStore()
        ' An endpoint name with no server behind it, so the control cannot connect and has to
        ' buffer.
        Dim Control As New CoreClientControl("NoServer_ICoreService", "serial")
        Dim Obs As New Observation(Date.Now, PalletHex, "ST1", 1, Observation.ObservationType.Visibility, "u", 0, Nothing)
        Dim Accepted As Integer = 0
        ' Logs until LogObservation refuses, which shows the in-memory queue has a limit.
        While Control.LogObservation(Obs)
            Accepted += 1
        End While
        Assert.True(Accepted > 0)
        Assert.False(Control.LogObservation(Obs))
        ' Once started, the control is expected to move its full queue into the store within
        ' twenty seconds, so LogObservation accepts again while still disconnected.
        Control.Start()
        Try
            Dim Watch = Stopwatch.StartNew()
            While Not Control.LogObservation(Obs) AndAlso Watch.ElapsedMilliseconds < 20000
                Threading.Thread.Sleep(50)
            End While
            Assert.True(Watch.ElapsedMilliseconds < 20000)
            Assert.False(Control.IsConnected)
        Finally
            ' Runs even when an assertion fails, so the started control is shut down before the
            ' next test.
            Control.ShutdownWithWait(5000)
        End Try
    End Sub

End Class
