Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports CabineTrack.Zenvilix.CoreUI
Imports RenleTro.CabineTrack.Zenvilix.Core
Imports Xunit
Imports UI = CabineTrack.Zenvilix.CoreUI

''' <summary>The console's forms under Xvfb, against the Core service of the fixture.</summary>
<Collection("Core service")>
Public Class ConsoleTests

    ''' <summary>
    ''' The fixture is taken but not used; the Collection attribute places these tests in one xUnit
    ''' collection, so they run one at a time against the same service.
    ''' </summary>
    Public Sub New(Fixture As CoreServiceFixture)
    End Sub

    ''' <summary>Runs the form's messages until Done answers True or ten seconds pass.</summary>
    Private Shared Function Pump(Done As Func(Of Boolean)) As Boolean
        Dim Watch = Stopwatch.StartNew()
        Do
            ' DoEvents lets the form handle pending messages, such as posted callbacks and timer
            ' ticks, before Done is checked on each pass.
            Application.DoEvents()
            If Done() Then Return True
            Thread.Sleep(20)
        Loop While Watch.ElapsedMilliseconds < 10000
        ' Callers assert on the result, so a timeout fails the test instead of hanging it.
        Return False
    End Function

    ''' <summary>Closes the next form that opens, such as a message box, and answers its caption.</summary>
    Private Shared Function CloseNextDialog() As Func(Of String)
        ' Snapshot of the forms open now; the first form found later that is not in this list is
        ' taken to be the dialog.
        Dim Open = Application.OpenForms.Cast(Of Form).ToList()
        Dim Caption As String = Nothing
        ' A WinForms timer ticks on the UI thread, and a modal dialog's own message loop still
        ' dispatches the ticks, so it can close the dialog while PerformClick is waiting on it.
        Dim Ticker As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler Ticker.Tick, Sub()
                                    Dim Dialog = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) Not Open.Contains(f))
                                    If Dialog Is Nothing Then Return
                                    ' Disposing the timer on the first find stops further ticks,
                                    ' so only one dialog is closed.
                                    Ticker.Dispose()
                                    Caption = Dialog.Text
                                    Dialog.Close()
                                End Sub
        Ticker.Start()
        ' The returned function reads Caption after the click; it stays Nothing if no new form
        ' appeared.
        Return Function() Caption
    End Function

    Private Shared Function Key(Text As String) As String
        ' Activation keys are Base64 text, so the tests encode plain strings to build keys that
        ' are valid or invalid by content.
        Return Convert.ToBase64String(Encoding.UTF8.GetBytes(Text))
    End Function

    <Fact>
    Public Sub StationFieldRules()
        Using Form As New frmEditStation(Nothing, New List(Of StationMaster))
            Form.Show()
            ' A name starting with a digit disables OK, while letters, digits and an underscore
            ' enable it.
            Form.txtName.Text = "1st"
            Assert.False(Form.btnOK.Enabled)
            Form.txtName.Text = "Dock_1"
            Assert.True(Form.btnOK.Enabled)
            ' An octet above 255 makes the address invalid and disables OK.
            Form.txtIPAddress.Text = "10.0.0.256"
            Assert.False(Form.btnOK.Enabled)
            Form.txtIPAddress.Text = "10.0.0.6"
            Assert.True(Form.btnOK.Enabled)
            ' The three-part decoded key and the text that is not Base64 are both rejected; only
            ' the two-part key enables OK.
            Form.rtxActivationKey.Text = Key("Portal|A|B")
            Assert.False(Form.btnOK.Enabled)
            Form.rtxActivationKey.Text = "not base64!"
            Assert.False(Form.btnOK.Enabled)
            Form.rtxActivationKey.Text = Key("Portal|0042")
            Assert.True(Form.btnOK.Enabled)
            ' Spaces in the license key disable OK.
            Form.rtxLicenseKey.Text = "no spaces allowed"
            Assert.False(Form.btnOK.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub EditedStationKeepsItsDuplicateTime()
        ' Checks that pressing OK on an edited station keeps TagMgrDupTime as it was.
        Dim Station As New StationMaster With {.Name = "Dock_2", .Description = "Dock", .IPAddress = "10.0.0.7", .ActivationKey = Key("Portal|0042"), .LicenseKey = "LIC", .StationType = "Portal", .TagMgrDupTime = 60}
        Using Form As New frmEditStation(Station, New List(Of StationMaster) From {Station})
            Form.Show()
            Form.btnOK.PerformClick()
            Assert.Equal(60, Form.StnConfig.TagMgrDupTime)
        End Using
    End Sub

    <Fact>
    Public Sub AntennaFieldRulesAndNewAntennaPorts()
        ' An existing antenna on the same station holds ID 5, so entering 5 later has to hit the
        ' duplicate check.
        Dim Taken As New AntennaMaster With {.StationName = "TestST", .AntennaID = 5}
        Using Form As New FrmEditAntenna(Nothing, New List(Of AntennaMaster) From {Taken}, "TestST", New List(Of StationMaster))
            Form.Show()
            Assert.Equal("Add Antenna", Form.Text)
            ' ID 129 disables OK and ID 2 enables it.
            Form.txtAntennaID.Text = "129"
            Assert.False(Form.btnOK.Enabled)
            Form.txtAntennaID.Text = "2"
            Assert.True(Form.btnOK.Enabled)
            ' Power 32.6 and sensitivity -71 each disable OK, while 30 and -65 are accepted.
            Form.txtPower.Text = "32.6"
            Assert.False(Form.btnOK.Enabled)
            Form.txtPower.Text = "30"
            Form.txtSensitivity.Text = "-71"
            Assert.False(Form.btnOK.Enabled)
            Form.txtSensitivity.Text = "-65"
            Form.txtPortal.Text = "Dock 1"
            Form.txtAntennaID.Text = "5"
            ' Set up before the click, since the click does not return until the dialog is closed.
            Dim Shown = CloseNextDialog()
            Form.btnOK.PerformClick()
            Assert.Equal("Antenna ID already exists", Shown())
            ' On a duplicate ID the form shows the message and leaves AntMaster Nothing.
            Assert.Null(Form.AntMaster)
            Form.txtAntennaID.Text = "2"
            Form.btnOK.PerformClick()
            ' For a new antenna, ID 2 is expected to yield RFIDAntenna 17, and StationName comes
            ' from the station passed to the constructor.
            Assert.Equal(17, Form.AntMaster.RFIDAntenna)
            Assert.Equal("TestST", Form.AntMaster.StationName)
        End Using
    End Sub

    <Fact>
    Public Sub EditedAntennaShowsAndKeepsItsOwnState()
        Dim Stamp As New Date(2025, 3, 1, 10, 30, 0)
        Dim Antenna As New AntennaMaster With {.StationName = "ST1", .PortalName = "P", .AntennaID = 4, .RFIDAntenna = 4, .TxPower = 20, .RxSensitivity = -60, .Enabled = -1, .TimeStamp = Stamp}
        Using Form As New FrmEditAntenna(Antenna, New List(Of AntennaMaster) From {Antenna}, "ST1", New List(Of StationMaster))
            Form.Show()
            Assert.Equal("Edit Antenna", Form.Text)
            ' The edit form shows the antenna's TimeStamp as its last update, and saving keeps
            ' Enabled at -1.
            Assert.Equal(Stamp, Form.dateLastUpdate.EditValue)
            Form.btnOK.PerformClick()
            Assert.Equal(-1, Form.AntMaster.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub StationListFollowsAndSavesTheViewOrder()
        ' Two stations are written straight into the database the service reads.
        CoreServiceFixture.Sql("INSERT INTO [StationMaster](Name, ActivationKey) VALUES('VA', 'KVA')")
        CoreServiceFixture.Sql("INSERT INTO [StationMaster](Name, ActivationKey) VALUES('VB', 'KVB')")
        ' The saved order puts VB before VA and names a station that does not exist, which the
        ' list must skip.
        UI.App.Configuration.StationViewOrder = "VB,Gone,VA"
        Using Form As New frmEditStations
            Form.Show()
            Dim Names = Form.lvwStations.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList()
            ' Only the first two rows are checked, so other stations in the database do not affect
            ' the assertion.
            Assert.Equal({"VB", "VA"}, Names.Take(2))
            Form.lvwStations.Items(1).Selected = True
            ' Moving VA up swaps it with VB; closing the form is expected to save the new order,
            ' which is checked after the Using block.
            Form.btnMoveUp.PerformClick()
            Form.Close()
        End Using
        Assert.StartsWith("VA,VB", UI.App.Configuration.StationViewOrder)
    End Sub

    <Fact>
    Public Sub AntennaListFollowsTheStationAndSavesTheViewOrder()
        ' AN1 is a Portal station with three antennas, while AN2 has none.
        CoreServiceFixture.Sql("INSERT INTO [StationMaster](Name, ActivationKey, StationType) VALUES('AN1', 'KAN1', 'Portal')")
        For Each Id In {1, 2, 3}
            CoreServiceFixture.Sql("INSERT INTO [AntennaMaster](StationName, PortalName, AntennaID, RFIDAntenna, Enabled) VALUES('AN1', 'P', @p0, @p0, -1)", Id)
        Next
        CoreServiceFixture.Sql("INSERT INTO [StationMaster](Name, ActivationKey) VALUES('AN2', 'KAN2')")
        ' The saved order names two of the three IDs; the missing ID 2 is expected to follow them.
        UI.App.Configuration.AntennaViewOrder = "3,1"
        Using Form As New frmEditAntennae
            Form.Show()
            ' New stays disabled until a station is chosen.
            Assert.False(Form.btnNew.Enabled)
            Form.cbStationList.SelectedItem = "AN1"
            ' Reads the antenna ID from each row's second column every time it is called.
            Dim Ids = Function() Form.lvwAntennae.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray()
            Assert.Equal({"3", "1", "2"}, Ids())
            Assert.True(Form.btnNew.Enabled)
            Form.lvwAntennae.Items(0).Selected = True
            Form.btnMoveDown.PerformClick()
            Assert.Equal({"1", "3", "2"}, Ids())
            ' Switching station saves the current order at once, before the form closes, and the
            ' list empties for AN2.
            Form.cbStationList.SelectedItem = "AN2"
            Assert.Equal("1,3,2", UI.App.Configuration.AntennaViewOrder)
            Assert.Empty(Ids())
            Form.Close()
        End Using
        Assert.Equal("1,3,2", UI.App.Configuration.AntennaViewOrder)
    End Sub

    <Fact>
    Public Sub MainWindowFollowsTheServiceItsStationsAndSavesItsState()
        ' The main form is expected to report the service online while this lock file holds a live
        ' process ID; deleting the file later takes the status offline.
        Dim LockFile As String = Path.Combine(Path.GetTempPath(), UI.App.Configuration.ServiceNameHost & ".lock")
        File.WriteAllText(LockFile, Process.GetCurrentProcess().Id.ToString())
        ' Set before the form loads, so the checkbox starts unchecked and the later change can be
        ' seen in the saved file.
        UI.App.Configuration.MinimizeToSysTray = False
        Dim Form As New frmMain
        Try
            Form.Show()
            Assert.False(Form.chkMinimizeToSysTray.Checked)
            ' The status texts are updated asynchronously, so messages are pumped until all three
            ' report Online.
            Assert.True(Pump(Function() Form.tsslCoreServiceStatus.Text.EndsWith("Online") AndAlso Form.tsslGalaxyTrackDBStatus.Text.EndsWith("Online") AndAlso Form.tsslCustomerDBStatus.Text.EndsWith("Online")))
            Assert.Equal(CoreUIMsgs.CoreUI_005_CabineTrack_Zenvilix_DB & " - Online", Form.tsslGalaxyTrackDBStatus.Text)
            Assert.Equal(CoreUIMsgs.CoreUI_008_CustomerDB & " - Online", Form.tsslCustomerDBStatus.Text)

            ' Calls the callback handler directly, as the service would, then pumps until the grid
            ' shows each change.
            Dim Callback As New CoreUICallbackHandler
            Dim Station As New StationInfo(New StationMaster With {.Name = "GRID1", .Description = "grid", .IPAddress = "10.1.1.1"})
            Dim Row As Func(Of DataGridViewRow) = Function() Form.dgvStationStatus.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(r) CStr(r.Cells(0).Value) = "GRID1")
            Callback.StationChanged(StationEventType.Modified, Station)
            Assert.True(Pump(Function() Row() IsNot Nothing))
            ' Cell 3 holds the connection status and cell 4 the enabled status.
            Assert.Equal(CoreUIMsgs.CoreUI_011_Offline, Row().Cells(3).Value)
            Station.StnStatus.IsOnLine = True
            Callback.StationChanged(StationEventType.ConnectionStatusChanged, Station)
            Assert.True(Pump(Function() CStr(Row().Cells(3).Value) = CoreUIMsgs.CoreUI_010_Online))
            Station.StnStatus.IsEnabled = True
            Callback.StationChanged(StationEventType.StatusChanged, Station)
            Assert.True(Pump(Function() CStr(Row().Cells(4).Value) = CoreUIMsgs.CoreUI_012_Enabled))
            ' Removed drops the station's row.
            Callback.StationChanged(StationEventType.Removed, Station)
            Assert.True(Pump(Function() Row() Is Nothing))

            File.Delete(LockFile)
            Assert.True(Pump(Function() Form.tsslCoreServiceStatus.Text.EndsWith("Offline")))

            ' Closing the form is expected to write these settings, which a fresh AppConfig then
            ' reads back from the file.
            Form.chkKeepWindowOnTop.Checked = True
            Form.chkMinimizeToSysTray.Checked = True
            Form.Close()
        Finally
            ' File.Delete does not throw when the file is already gone, so this also cleans up
            ' when an assertion failed earlier.
            File.Delete(LockFile)
            Form.Dispose()
        End Try
        Dim Saved As New UI.AppConfig
        Saved.Initialize()
        Assert.True(Saved.KeepWindowOnTop)
        Assert.True(Saved.MinimizeToSysTray)
        ' The bounds saved on close must match those in the in-memory configuration.
        Assert.Equal(UI.App.Configuration.Bounds, Saved.Bounds)
    End Sub

    ''' <summary>Runs in a new application domain, where App's shared constructor reads the file.</summary>
    Private Shared Sub LoadSettings()
        ' Touching App here runs its shared constructor in the new domain, which loads the
        ' settings file; the result goes back through the domain's data.
        AppDomain.CurrentDomain.SetData("ServiceNameHost", UI.App.Configuration.ServiceNameHost)
    End Sub

    <Fact>
    Public Sub CorruptSettingsAreSetAsideAndReset()
        ' The settings file path comes from the file provider that App.Configuration uses.
        Dim SettingsFile As String = CType(UI.App.Configuration.Provider, Westwind.Utilities.Configuration.ConfigurationFileConfigurationProvider(Of UI.AppConfig)).ConfigurationFile
        Dim Backups As String = Path.Combine(Path.GetDirectoryName(SettingsFile), "BackupConfig")
        ' The original contents are put back in Finally, whatever the outcome.
        Dim Kept As String = File.ReadAllText(SettingsFile)
        Try
            ' Cut-off XML that XmlDocument.Load cannot parse.
            File.WriteAllText(SettingsFile, "<configuration><AppConfig><add key=")
            ' A new domain is needed because a shared constructor runs only once per domain, and
            ' it has already run in this one.
            Dim Domain As AppDomain = AppDomain.CreateDomain("settings", Nothing, AppDomain.CurrentDomain.SetupInformation)
            Domain.DoCallBack(AddressOf LoadSettings)
            ' Loading must still succeed and give the default service name.
            Assert.Equal("CabineTrack-Zenvilix", Domain.GetData("ServiceNameHost"))
            AppDomain.Unload(Domain)
            ' The corrupt file must have been copied into BackupConfig.
            Assert.Contains(Directory.GetFiles(Backups), Function(f) File.ReadAllText(f) = "<configuration><AppConfig><add key=")
            Dim Reset As New UI.AppConfig
            Reset.Initialize()
            ' A fresh read sees the default endpoint, showing the file was reset.
            Assert.Equal("netPipe_CoreUI", Reset.CoreEndpointName)
        Finally
            File.WriteAllText(SettingsFile, Kept)
        End Try
    End Sub

End Class
