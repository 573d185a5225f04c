Imports System.Data.SqlClient
Imports System.Threading
Imports CabineTrack.Zenvilix.Core
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports Xunit

<Collection("Core service")>
Public Class CoreServiceTests
    ''' <summary>
    ''' This is the token the fixture writes into ST1's AuthToken, so any call made with it
    ''' authenticates as ST1.
    ''' </summary>
    Private Const Token As String = CoreServiceFixture.Token
    Private ReadOnly Fixture As CoreServiceFixture

    Public Sub New(Fixture As CoreServiceFixture)
        Me.Fixture = Fixture
    End Sub

    ''' <summary>
    ''' Each call opens a fresh non-enlisting connection and returns ExecuteScalar's result: the
    ''' first column of the first row, Nothing when there is no row, or DBNull when that column is
    ''' NULL.
    ''' </summary>
    Private Shared Function Sql(Statement As String, ParamArray Values() As Object) As Object
        Return CoreServiceFixture.Sql(Statement, Values)
    End Function

    ''' <summary>
    ''' Code1 is the only field that varies, and later SELECTs filter on it to find the rows a test
    ''' wrote.
    ''' </summary>
    Private Shared Function NewObservation(Code1 As String) As Observation
        Return New Observation(Date.Now, ClientLibraryTests.PalletHex, "", 3, Observation.ObservationType.Visibility, "user1", 0, Code1)
    End Function

    <Fact>
    Public Sub VersionAndRefusedAuthentication()
        ' Nullable, so that the Assert.False below passes only if the event actually fired with
        ' False; a value still Nothing fails it.
        Dim LoggedOn As Boolean? = Nothing
        Dim Handler As CabineTrackCoreService.ClientConnectionChangeDelegate = Sub(Station, IsLoggedOn) LoggedOn = IsLoggedOn
        AddHandler CabineTrackCoreService.ClientConnectionChanged, Handler
        Dim Client = CoreServiceFixture.NewClient()
        Try
            Assert.False(String.IsNullOrEmpty(Client.GetVersion()))
            ' An unknown activation key gets NotAuthorized, which is distinct from the
            ' InvalidActivationKey that a known key with a refused licence gets below.
            Assert.Equal(ErrorCode.NotAuthorized, Client.AuthenticateStation("no such key").ErrCode)
            ' ST1 has a licence key, which the licensing library refuses.
            Dim Reply = Client.AuthenticateStation("KEY-1")
            Assert.Equal(ErrorCode.InvalidActivationKey, Reply.ErrCode)
            Assert.Null(Reply.AuthToken)
            Assert.False(LoggedOn)
            ' The refused log-on leaves ST1's stored token untouched, and every other test depends
            ' on that token.
            Assert.Equal(Token, Sql("SELECT AuthToken FROM [StationMaster] WHERE Name='ST1'"))
        Finally
            RemoveHandler CabineTrackCoreService.ClientConnectionChanged, Handler
            Client.Close()
        End Try
    End Sub

    <Fact>
    Public Sub StartFailsWhenAHostCannotOpenAndStopsNeedNoHostsOrStationManager()
        ' The fixture's service holds the ports.
        Assert.ThrowsAny(Of Exception)(Sub() Call New ServiceUnderTest().Start())
        ' Halt on an instance whose Start never ran must complete without throwing.
        Call New ServiceUnderTest().Halt()
        ' This sets mStnMgr to Nothing around ShutdownManager and restores it in Finally, so the
        ' fixture's own station manager survives.
        Call New SystemManagerAccess().ShutdownWithoutStationManager()
    End Sub

    <Fact>
    Public Sub LogObservationWritesTheRowAndBroadcastsTheRead()
        Dim Received As RFIDTagReadInfo = Nothing
        ' The callback arrives on another thread; Got lets the test wait up to 10 s for it instead
        ' of sleeping for a fixed time.
        Dim Got As New ManualResetEvent(False)
        Dim Handler As RFIDTagReadDelegate = Sub(Info)
                                                 Received = Info
                                                 Got.Set()
                                             End Sub
        AddHandler CoreCallbackHandler.RFIDTagReadEvent, Handler
        Try
            Dim Listener = CoreServiceFixture.NewClient()
            Dim Client = CoreServiceFixture.NewClient()
                ' Listener subscribes before Client logs the observation, so the broadcast of that
                ' read has a subscriber to reach.
                Listener.Subscribe()
                Dim Reply = Client.LogObservation(Token, NewObservation("obs1"))
                ' ErrMsg serves as the assertion message, so a failure shows the service's own
                ' explanation.
                Assert.False(Reply.IsError, Reply.ErrMsg)
                Assert.True(Got.WaitOne(10000))
            Listener.Close()
            Client.Close()
        Finally
            RemoveHandler CoreCallbackHandler.RFIDTagReadEvent, Handler
        End Try
        ' The assertions run after the clients are closed and the handler is removed; Received was
        ' set before Got was signalled, so it is already filled in.
        Assert.Equal(100S, Received.RFIDTag.IdType)
        Assert.Equal(RFIDTagReadInfo.ObservationType.Visibility, Received.ObsType)
        Assert.Equal("ST1", Received.StationName)
        Assert.Equal(2, CInt(Sql("SELECT FilterValue FROM [ObservationLog] WHERE Code1='obs1'")))
        ' The row stores the filter value as the number 2 and the Visibility type as the code SH,
        ' not as enum names.
        Assert.Equal("SH", Sql("SELECT ObsType FROM [ObservationLog] WHERE Code1='obs1'"))
    End Sub

    <Fact>
    Public Sub ScanAndPortalObservationsAreLogged()
        Dim Client = CoreServiceFixture.NewClient()
        Assert.False(Client.LogScanObservation(Token, NewObservation("scan2")).IsError)
        ' Both portal observations share Code1 "portal" and both are stored, so the count below is
        ' one scan plus two portal rows, which makes 3.
        Assert.False(Client.LogPortalObservation(Token, New List(Of Observation) From {NewObservation("portal"), NewObservation("portal")}).IsError)
        ' The refused batch uses Code1 "x", which is outside the counted set, so this line cannot
        ' change the count whatever happens.
        Assert.Equal(ErrorCode.NotAuthorized, Client.LogPortalObservation("unknown token", New List(Of Observation) From {NewObservation("x")}).ErrCode)
        Client.Close()
        Assert.Equal(3, CInt(Sql("SELECT COUNT(*) FROM [ObservationLog] WHERE Code1 IN ('scan2', 'portal')")))
    End Sub

    <Fact>
    Public Sub StationControlReportsTheRefusedLicence()
        ' The control sends its serial Base64-encoded, which is how the activation key is stored.
        Sql("INSERT INTO [StationMaster](Name, ActivationKey, LicenseKey) VALUES('ST5', @p0, 'LIC-5')", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("serial-5")))
        Dim Reply As CoreAuthResponse = Nothing
        ' Counts AuthenticationChanged raises; it is incremented with Interlocked because the
        ' control raises the event from its own thread.
        Dim Answers As Integer = 0
        Dim Answered As New ManualResetEvent(False)
        Dim Control As New CoreClientControl("NetTcpBinding_ICoreService", "serial-5")
        AddHandler Control.AuthenticationChanged, Sub(Sender, Response)
                                                      Reply = Response
                                                      Interlocked.Increment(Answers)
                                                      Answered.Set()
                                                  End Sub
        Control.Start()
        Try
            Assert.True(Answered.WaitOne(15000))
            Assert.Equal(ErrorCode.InvalidActivationKey, Reply.ErrCode)
            ' A refused activation key waits longer than the 5 s loop before the next try.
            Thread.Sleep(6000)
            ' Exactly one answer after the extra 6 s shows that no second authentication attempt
            ' followed within one loop period.
            Assert.Equal(1, Answers)
            Assert.False(Control.IsConnected)
            ' While it is unauthenticated, the control answers False to an observation.
            Assert.False(Control.LogObservation(NewObservation("refused"), Nothing))
        Finally
            ' Runs even when an assertion fails, so the control's loop does not outlive the test.
            Control.ShutdownWithWait(5000)
        End Try
    End Sub

    <Fact>
    Public Sub LogInitializationWritesTheInitializationLog()
        Dim Client = CoreServiceFixture.NewClient()
            Assert.False(Client.LogInitialization(Token, NewObservation("init1")).IsError)
        Client.Close()
        Assert.Equal(2, CInt(Sql("SELECT FilterValue FROM [InitializationLog] WHERE Code1='init1'")))
        ' StationName comes from the token's station, since the observation itself carries no
        ' station name.
        Assert.Equal("ST1", Sql("SELECT StationName FROM [InitializationLog] WHERE Code1='init1'"))
    End Sub

    <Fact>
    Public Sub TableMasterInsertUpdateAndGets()
        Dim Client = CoreServiceFixture.NewClient()
            Dim Row As New TableMaster With {.TableName = "Colors", .TableEntry = "Red", .Description = "a colour", .Status = "A", .TimeStamp = Date.Now}
            Assert.False(Client.TableMaster_Insert(Token, Row).IsError)
            ' The new RecordId is read back by table name; Single requires exactly one Colors row,
            ' so no other test may write that table name.
            Dim ByName = Client.TableMaster_GetByTableName(Token, "Colors")
            Assert.Equal("Red", ByName.TableMasterList.Single().TableEntry)
            Row.RecordId = ByName.TableMasterList(0).RecordId
            Assert.True(Row.RecordId > 0)
            Row.TableEntry = "Blue"
            Assert.False(Client.TableMaster_Update(Token, Row).IsError)
            Assert.Equal("Blue", Client.TableMaster_GetByRecordId(Token, Row.RecordId).TableMasterList.Single().TableEntry)
            Assert.Contains(Client.TableMaster_GetAll(Token).TableMasterList, Function(t) t.RecordId = Row.RecordId)
            ' An unknown table name is reported as an error, but the reply still carries an empty,
            ' non-null list.
            With Client.TableMaster_GetByTableName(Token, "Nothing here")
                Assert.True(.IsError)
                Assert.Empty(.TableMasterList)
            End With
        Client.Close()
    End Sub

    <Fact>
    Public Sub StationOperations()
        ' Seeded directly so that GetAntennaListByStation has AntennaID 1 with RFIDAntenna 9 to
        ' return and UpdateAntenna has a row to change.
        Sql("INSERT INTO [AntennaMaster](StationName, PortalName, AntennaID, RFIDAntenna, TxPower, RxSensitivity, Enabled) VALUES('ST1', 'P1', 1, 9, 30, -70, 1)")
        Dim Client = CoreServiceFixture.NewClient()
            Assert.False(Client.SetStationStatus(Token, New StationStatus With {.IsEnabled = True}).IsError)
            Dim Station = Client.GetStationByAuth(Token)
            Assert.Equal("ST1", Station.Name)
            Assert.Equal("Portal", Station.StationType)
            Assert.False(Client.LogObservation(Token, NewObservation("act1")).IsError)
            Assert.Contains(Client.GetStationActivity(Token, "ST1").RFIDTagReadInfoList, Function(r) r.Code1 = "act1")
            Dim Antenna = Client.GetAntennaListByStation("ST1").Single(Function(a) a.AntennaID = 1)
            Assert.Equal(9, Antenna.RFIDAntenna)
            Antenna.TxPower = 27.5
            Assert.True(Client.UpdateAntenna(Antenna))
            ' Reading the column back shows that the fractional TxPower 27.5 survives the round
            ' trip through the service.
            Assert.Equal(27.5, CDbl(Sql("SELECT TxPower FROM [AntennaMaster] WHERE StationName='ST1' AND AntennaID=1")))
            Station.Description = "Renamed"
            ' The edited Description is written, and StationType stays "Portal", as the two reads
            ' below check.
            Assert.True(Client.UpdateStationPort(Station))
            Assert.Equal("Renamed", Sql("SELECT Description FROM [StationMaster] WHERE Name='ST1'"))
            Assert.Equal("Portal", Sql("SELECT StationType FROM [StationMaster] WHERE Name='ST1'"))
            ' Tag type 1 is the row the fixture's constructor seeded.
            Assert.Equal("Zenvilix-128", Client.GetTagTypeByID(1))
        Client.Close()
    End Sub

    <Fact>
    Public Sub StationLogOffClearsTheToken()
        ' ST2 is a separate station, so clearing its token leaves ST1's token intact for the other
        ' tests.
        Sql("INSERT INTO [StationMaster](Name, ActivationKey, AuthToken) VALUES('ST2', 'KEY-2', 'token-ST2')")
        Dim Client = CoreServiceFixture.NewClient()
            Client.StationLogOff("token-ST2")
            ' Log-off sets the column to NULL, so a later call with the old token is refused.
            Assert.IsType(Of DBNull)(Sql("SELECT AuthToken FROM [StationMaster] WHERE Name='ST2'"))
            Assert.Equal(ErrorCode.NotAuthorized, Client.LogObservation("token-ST2", NewObservation("late")).ErrCode)
        Client.Close()
    End Sub

    <Fact>
    Public Sub EmbeddedContract()
        ' The embedded endpoint takes no callback InstanceContext, unlike NewClient.
        Dim Client As New EmbeddedCoreClient("NetTcpBinding_ICoreServiceEmbedded")
            Assert.False(String.IsNullOrEmpty(Client.GetVersion()))
            Assert.Equal(ErrorCode.NotAuthorized, Client.AuthenticateStation("no such key").ErrCode)
            Assert.False(Client.LogScanObservation(Token, NewObservation("scan1")).IsError)
            Assert.False(Client.LogObservation(Token, NewObservation("emb1")).IsError)
            ' An all-default StationStatus is accepted as well.
            Assert.False(Client.SetStationStatus(Token, New StationStatus).IsError)
            Assert.Equal("Zenvilix-128", Client.GetTagTypeByID(1))
            Assert.Equal({"Zenvilix-128"}, Client.GetAllTagTypes())
        Client.Close()
        ' Both the scan and the plain observation are stored with FilterValue 2.
        Assert.Equal(2, CInt(Sql("SELECT COUNT(*) FROM [ObservationLog] WHERE Code1 IN ('scan1', 'emb1') AND FilterValue=2")))
    End Sub

    <Fact>
    Public Sub ConsoleContractStationsAndAntennas()
        Dim Client = CoreServiceFixture.NewUIClient()
            ' ST9 is created and deleted within this test, with its antenna deleted before the
            ' station.
            Assert.True(Client.InsertStation(New StationMaster With {.Name = "ST9", .Description = "nine", .ActivationKey = "KEY-9", .CreationDate = Date.Now, .AuthTimestamp = Date.Now, .StationType = "Mobile"}))
            Dim Station = Client.GetStationList().Single(Function(s) s.Name = "ST9")
            Station.Description = "nine, edited"
            Assert.True(Client.UpdateStation(Station))
            Assert.Equal("nine, edited", Client.GetStationList().Single(Function(s) s.Name = "ST9").Description)
            Dim Antenna As New AntennaMaster With {.StationName = "ST9", .PortalName = "P", .AntennaID = 2, .RFIDAntenna = 17, .TxPower = 30, .Enabled = 1, .TimeStamp = Date.Now}
            Assert.True(Client.InsertAntennaMaster(Antenna))
            Assert.Equal(17, Client.GetAntennaMasterList("ST9").Single().RFIDAntenna)
            Antenna.RFIDAntenna = 25
            Assert.True(Client.UpdateAntennaMaster(Antenna))
            ' The lookup by station and AntennaID 2 sees the update made through the same object
            ' that was inserted.
            Assert.Equal(25, Client.GetAntennaMasterByStationAndAntID("ST9", 2).RFIDAntenna)
            Assert.True(Client.DeleteAntennaMaster("ST9", 2))
            Assert.Empty(Client.GetAntennaMasterList("ST9"))
            Assert.True(Client.DeleteStation("ST9"))
            Assert.DoesNotContain(Client.GetStationList(), Function(s) s.Name = "ST9")
        Client.Close()
    End Sub

    <Fact>
    Public Sub ConsoleContractStatusesAndStationList()
        Dim Client = CoreServiceFixture.NewUIClient()
            ' DBSRV_DB picks out the database's entry among the service statuses.
            Dim Database = Client.GetServiceStatuses().Single(Function(s) s.ServiceName = GlobalFunctions.DBSRV_DB)
            Assert.True(Database.IsOpen)
            Assert.Equal(ServiceStatus.ServiceState.Ok, Database.state)
            ' The service's own station manager stops at the licence check, so it lists no station.
            Assert.Empty(Client.GetAllStations())
            ' The list update reports success even though the manager holds no stations.
            Assert.True(Client.UpdateStationList())
        Client.Close()
    End Sub

    <Fact>
    Public Sub DatabaseDownIsReportedAndBroadcast()
        Dim Changed As New ManualResetEvent(False)
        ' Only a closed status signals, so status broadcasts made while the database is open don't
        ' end the wait early.
        Dim Handler As ServiceStateChangedDelegate = Sub(Status) If Not Status.IsOpen Then Changed.Set()
        AddHandler CoreUICallbackHandler.ServiceStateChangedEvent, Handler
        Try
            Dim UI = CoreServiceFixture.NewUIClient()
            Dim Client = CoreServiceFixture.NewClient()
                UI.Subscribe()
                Assert.Equal(ErrorCode.NotAuthorized, Client.LogObservation("unknown token", NewObservation("x")).ErrCode)
                Assert.True(UI.GetServiceStatuses().Single(Function(s) s.ServiceName = GlobalFunctions.DBSRV_DB).IsOpen)
                ' Pools are left as they are here, so pooled connections to the stopped server
                ' still exist when the status is queried right after.
                Fixture.StopSqlServer(ClearPools:=False)
                Dim Database = UI.GetServiceStatuses().Single(Function(s) s.ServiceName = GlobalFunctions.DBSRV_DB)
                Assert.False(Database.IsOpen)
                Assert.NotEqual(ServiceStatus.ServiceState.Ok, Database.state)
                Assert.True(Changed.WaitOne(10000))
                ' With the pools cleared, the next call must open a new connection, which fails
                ' and comes back as a DatabaseError reply.
                SqlConnection.ClearAllPools()
                Assert.Equal(ErrorCode.DatabaseError, Client.LogObservation(Token, NewObservation("down")).ErrCode)
                Fixture.StartSqlServer()
                Assert.True(UI.GetServiceStatuses().Single(Function(s) s.ServiceName = GlobalFunctions.DBSRV_DB).IsOpen)
            UI.Close()
            Client.Close()
        Finally
            RemoveHandler CoreUICallbackHandler.ServiceStateChangedEvent, Handler
            Fixture.EnsureSqlServer()
        End Try
    End Sub

    <Fact>
    Public Sub StationManagerBehindTheLicenceCheck()
        Sql("INSERT INTO [StationMaster](Name, Description, ActivationKey, AuthToken) VALUES('ST3', 'three', 'KEY-3', 'token-ST3')")
        Dim Events As New List(Of String)
        Dim UIEvents As New List(Of String)
        Dim UIHandler As StationChangedDelegate = Sub(Type, Info)
                                                      SyncLock UIEvents
                                                          UIEvents.Add(Type & ":" & Info.UniqueID)
                                                      End SyncLock
                                                  End Sub
        ' The service's own manager stops at the licence check, so this subclass loads the
        ' stations itself and is swapped in afterwards.
        Dim Manager As New StationManagerBehindLicence
        Dim Replaced As StationManager = Nothing
        AddHandler Manager.StationChanged, Sub(Type, Info) Events.Add(Type.ToString() & ":" & Info.UniqueID & ":" & Info.IsOnLine)
        ' Also wiring the SystemManager's handler makes this manager's events reach console
        ' subscribers, as events from the service's own manager would.
        AddHandler Manager.StationChanged, AddressOf Fixture.Service.SystemManager.mStnMgr_StationChanged
        AddHandler CoreUICallbackHandler.StationEvent, UIHandler
        Try
            Dim UI = CoreServiceFixture.NewUIClient()
                UI.Subscribe()
                ' InitManager reads StationMaster, and ST3 arrives as Added and offline.
                Assert.True(Manager.Load())
                Assert.Contains("Added:ST3:False", Events)
                ' Swapped only after a successful Load; the console's GetAllStations then lists
                ' this manager's stations, and Replaced is restored in Finally.
                Replaced = SystemManagerAccess.SwapStationManager(Manager)
                Assert.Contains(UI.GetAllStations(), Function(s) s.UniqueID = "ST3")

                Sql("INSERT INTO [StationMaster](Name, ActivationKey) VALUES('ST4', 'KEY-4')")
                Sql("UPDATE [StationMaster] SET Description='three, edited' WHERE Name='ST3'")
                ' Resync rereads StationMaster: ST4 raises Added, and ST3 picks up its edited
                ' description.
                Manager.Resync()
                Assert.Contains("Added:ST4:False", Events)
                Assert.Equal("three, edited", Manager.GetStationList().Single(Function(s) s.UniqueID = "ST3").StnMaster.Description)
                Sql("DELETE FROM [StationMaster] WHERE Name='ST4'")
                Manager.Resync()
                Assert.Contains("Removed:ST4:False", Events)

                Events.Clear()
                ' The address that a log-on stores, then the station's first call after it.
                Sql("UPDATE [StationMaster] SET IPAddress='127.0.0.1' WHERE Name='ST3'")
                Dim Station = CoreServiceFixture.NewClient()
                ' Assert.Equal compares the sequence, so the first authenticated call must raise
                ' StatusChanged before ConnectionStatusChanged, both online.
                Station.SetStationStatus("token-ST3", New StationStatus With {.IsEnabled = True})
                Station.Close()
                Assert.Equal({"StatusChanged:ST3:True", "ConnectionStatusChanged:ST3:True"}, Events)
                Assert.Equal("127.0.0.1", Manager.GetStationList().Single(Function(s) s.UniqueID = "ST3").IPAddress)

                Events.Clear()
                ' Backdating LastTxTime by 5 minutes makes ST3 idle, so CheckIdle takes it offline
                ' and its AuthToken is cleared.
                Manager.GetStationList().Single(Function(s) s.UniqueID = "ST3").LastTxTime = Date.Now.AddMinutes(-5)
                Manager.CheckIdle()
                Assert.Equal({"ConnectionStatusChanged:ST3:False"}, Events)
                Assert.IsType(Of DBNull)(Sql("SELECT AuthToken FROM [StationMaster] WHERE Name='ST3'"))

                Dim Watch = Stopwatch.StartNew()
                ' Console events arrive through asynchronous callbacks, so the loop polls up to 10
                ' s for the last expected one; both sides build the key with the same &
                ' concatenation, so the enum becomes the same text.
                While Not UIEvents.Contains(StationEventType.Removed & ":ST4") AndAlso Watch.ElapsedMilliseconds < 10000
                    Thread.Sleep(50)
                End While
                Assert.Contains(StationEventType.Added & ":ST3", UIEvents)
                Assert.Contains(StationEventType.Removed & ":ST4", UIEvents)
            UI.Close()
        Finally
            RemoveHandler CoreUICallbackHandler.StationEvent, UIHandler
            ' Runs even when an assertion fails, so the test's manager is shut down and the
            ' service's own manager is back for other tests.
            Manager.Unload()
            SystemManagerAccess.SwapStationManager(Replaced)
        End Try
    End Sub

End Class
