Imports System.Data.SqlClient
Imports System.IO
Imports System.ServiceModel
Imports CabineTrack.Zenvilix.Core
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports Xunit

''' <summary>
''' The Core service started in this process as mono-service starts it (SvcMain.OnStart), over the
''' SQL Server stand-in, with station ST1 logged on in the database under Token.
''' </summary>
Public Class CoreServiceFixture
    Implements IDisposable

    Public Const Token As String = "token-ST1"
    Private ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "cabinetrack-tests-" & Guid.NewGuid().ToString("N"))
    Private SqlServer As Process
    Friend ReadOnly Service As New ServiceUnderTest
    Private ReadOnly SettingsFile As String = CType(CabineTrack.Zenvilix.CoreUI.App.Configuration.Provider, Westwind.Utilities.Configuration.ConfigurationFileConfigurationProvider(Of CabineTrack.Zenvilix.CoreUI.AppConfig)).ConfigurationFile
    Private ReadOnly KeptSettings As String = File.ReadAllText(SettingsFile)

    Public Sub New()
        StartSqlServer()
        With CabineTrack.Zenvilix.Core.App.Configuration
            .SQLCabineTrackDataSource = "127.0.0.1,14330"
            .SQLCabineTrackIntegratedSecurity = False
            .SQLCustomerDataSource = "127.0.0.1,14330"
            .SQLCustomerIntegratedSecurity = False
        End With
        Service.Start()
        Sql("INSERT INTO [StationMaster](Name, Description, ActivationKey, LicenseKey, AuthToken, StationType) VALUES('ST1', 'Station one', 'KEY-1', 'LIC-1', @p0, 'Portal')", Token)
        Sql("INSERT INTO [TagTypeMaster](RecordId, TagTypeString) VALUES(1, 'Zenvilix-128')")
    End Sub

    Public Sub StartSqlServer()
        Dim Here As String = AppDomain.CurrentDomain.BaseDirectory
        Dim Schema As String = Path.Combine(Here, "..", "..", "..", "..", "003_CabineTrackZenvilixCore", "src", "Schema.sql")
        SqlServer = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" ""{1}"" ""{2}""", Path.Combine(Here, "SqlServerStandIn.exe"), DataFolder, Schema)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        SqlServer.StandardOutput.ReadLine()
        ' Ends the pools' blocking period after failed logins while the server was down.
        SqlConnection.ClearAllPools()
    End Sub

    Public Sub EnsureSqlServer()
        If SqlServer.HasExited Then StartSqlServer()
    End Sub

    Public Sub StopSqlServer(Optional ClearPools As Boolean = True)
        SqlServer.Kill()
        SqlServer.WaitForExit()
        If ClearPools Then SqlConnection.ClearAllPools()
    End Sub

    ''' <summary>
    ''' Runs one statement on the service's database; values go in as @p0, @p1, …. It enlists in
    ''' no transaction: Mono's WCF leaves an ambient one on threads that open hosts or clients.
    ''' </summary>
    Public Shared Function Sql(Statement As String, ParamArray Values() As Object) As Object
        Using Cnx As New SqlConnection(GlobalFunctions.CoreDBConnect & ";Enlist=false")
            Cnx.Open()
            Using Cmd As New SqlCommand(Statement, Cnx)
                For i As Integer = 0 To Values.Length - 1
                    Cmd.Parameters.AddWithValue("@p" & i, Values(i))
                Next
                Return Cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Shared Function NewClient() As CoreClient
        Return New CoreClient(New InstanceContext(New CoreCallbackHandler), "NetTcpBinding_ICoreService")
    End Function

    Public Shared Function NewUIClient() As CoreUIClient
        Return New CoreUIClient(New InstanceContext(New CoreUICallbackHandler), "netPipe_CoreUI")
    End Function

    ''' <summary>Stops the service and the SQL stand-in, and puts the console's settings file back.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        File.WriteAllText(SettingsFile, KeptSettings)
        Service.Halt()
        StopSqlServer()
    End Sub
End Class

<CollectionDefinition("Core service")>
Public Class CoreServiceCollection
    Implements ICollectionFixture(Of CoreServiceFixture)
End Class

Friend Class ServiceUnderTest
    Inherits SvcMain

    Public Sub Start()
        OnStart(New String() {})
    End Sub

    Public Sub Halt()
        OnStop()
    End Sub

    Public ReadOnly Property SystemManager As SystemManager
        Get
            Return mSysMgr
        End Get
    End Property
End Class

''' <summary>
''' The station manager's work behind its licence check, which no run here passes. Each call first
''' drops the ambient transaction that Mono's WCF client calls leave on the test thread, as the
''' manager's own thread has none.
''' </summary>
Friend Class StationManagerBehindLicence
    Inherits StationManager

    Public Function Load() As Boolean
        System.Transactions.Transaction.Current = Nothing
        Return InitManager()
    End Function

    Public Sub Resync()
        System.Transactions.Transaction.Current = Nothing
        ResetAllStations()
    End Sub

    Public Sub CheckIdle()
        System.Transactions.Transaction.Current = Nothing
        CheckForIdleStations()
    End Sub

    Public Sub Unload()
        ShutdownManager()
    End Sub
End Class

Friend Class SystemManagerAccess
    Inherits SystemManager

    ''' <summary>Shuts down as the manager thread does when InitManager failed before the station manager existed.</summary>
    Public Sub ShutdownWithoutStationManager()
        Dim Kept As StationManager = SwapStationManager(Nothing)
        Try
            ShutdownManager()
        Finally
            SwapStationManager(Kept)
        End Try
    End Sub

    ''' <summary>Puts Manager in place of the service's station manager and answers the one it replaced.</summary>
    Public Shared Function SwapStationManager(Manager As StationManager) As StationManager
        Dim Replaced As StationManager = mStnMgr
        mStnMgr = Manager
        Return Replaced
    End Function
End Class
