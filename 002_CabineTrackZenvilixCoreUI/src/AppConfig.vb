Imports System.IO
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports Westwind.Utilities.Configuration

''' <summary>
''' Represents configuration parameters for the core UI application.
''' </summary>
Public Class AppConfig
    Inherits AppConfiguration


    Friend Const APPNAME = "CabineTrack.Zenvilix.CoreUI"

#Region "Defaults"
    Private Const DefaultVerboseLoggingEnabled = False
    Private Const DefaultPathToTVNC = "C:\Mellelio\TightVNC\tvnviewer.exe"
    Private Const DefaultAntennaViewOrder = ""
    Private Const DefaultStationViewOrder = ""

    Private ReadOnly DefaultBounds As New Rectangle(0, 0, 0, 0)
    Private Const DefaultWindowState = FormWindowState.Normal
    Private Const DefaultKeepWindowOnTop = False
    Private Const DefaultMinimizeToSysTray = False

    ' Core Parameters
    Private Const DefaultCoreEndpointName = "netPipe_CoreUI"

    ' Source Control Service Parameters
    Private Const DefaultServiceNameHost = "CabineTrack-Zenvilix"

    ' SQL Server Parameters CabineTrack
    Private Const DefaultSQLCabineTrackDataSource = "sqlserver.example"
    Private Const DefaultSQLCabineTrackInitialCatalog = "CabineTrack_Zenvilix"
    Private Const DefaultSQLCabineTrackIntegratedSecurity = False
    Private Const DefaultSQLCabineTrackUser = "svc_login"
    Private Const DefaultSQLCabineTrackPassword = "<password>"

    ' SQL Server Parameters CabineTrack Registration DB
    Private Const DefaultSQLCustomerDataSource = "sqlserver.example"
    Private Const DefaultSQLCustomerInitialCatalog = "CabineTrack_Zenvilix"
    Private Const DefaultSQLCustomerIntegratedSecurity = True
    Private Const DefaultSQLCustomerUser = ""
    Private Const DefaultSQLCustomerPassword = ""

#End Region

    ''' <summary>
    ''' Retrieves or sets the VerboseLoggingEnabled value.
    ''' </summary>
    Public Property VerboseLoggingEnabled As Boolean

    ''' <summary>
    ''' Retrieves or sets the path to TVNC viewer.
    ''' </summary>
    Public Property PathToTVNC As String

    ''' <summary>
    ''' Retrieves or sets the Antenna View order.
    ''' </summary>
    Public Property AntennaViewOrder As String

    ''' <summary>
    ''' Retrieves or sets the Station View order.
    ''' </summary>
    Public Property StationViewOrder As String

    ''' <summary>
    ''' Retrieves or sets the window's boundaries on the screen.
    ''' </summary>
    Public Property Bounds As Rectangle

    ''' <summary>
    ''' Retrieves or sets the current state of the window (minimized, maximized or normal).
    ''' </summary>
    Public Property WindowState As FormWindowState

    ''' <summary>
    ''' Retrieves or sets the value that indicates if this window will be forced to stay on top.
    ''' </summary>
    Public Property KeepWindowOnTop As Boolean

    ''' <summary>
    ''' Retrieves or sets the value that indicates if the application will be minimized to the system tray.
    ''' </summary>
    Public Property MinimizeToSysTray As Boolean

    ''' <summary>
    ''' Retrieves or sets the Core's end point name that the client will use to connect to.
    ''' </summary>
    Public Property CoreEndpointName As String

    ''' <summary>
    ''' Retrieves or sets the service name host to connect to.
    ''' </summary>
    Public Property ServiceNameHost As String

    ''' <summary>
    ''' Retrieves or sets the data source for the CabineTrack SQL Server connection.
    ''' </summary>
    Public Property SQLCabineTrackDataSource As String

    ''' <summary>
    ''' Retrieves or sets the initial catalog to be used for the CabineTrack SQL Server connection.
    ''' </summary>
    Public Property SQLCabineTrackInitialCatalog As String

    ''' <summary>
    ''' Retrieves or sets the value that indicates if integrated authentication will be used for the CabineTrack SQL Server connection.
    ''' </summary>
    Public Property SQLCabineTrackIntegratedSecurity As Boolean

    ''' <summary>
    ''' Retrieves or sets the name of the user that will connect to the CabineTrack SQL Server.
    ''' </summary>
    Public Property SQLCabineTrackUser As String

    ''' <summary>
    ''' Retrieves or sets the password of the user that will connect to the CabineTrack SQL Server.
    ''' </summary>
    Public Property SQLCabineTrackPassword As String


    ''' <summary>
    ''' Retrieves or sets the data source for the Customer SQL Server connection.
    ''' </summary>
    Public Property SQLCustomerDataSource As String

    ''' <summary>
    ''' Retrieves or sets the initial catalog to be used for the Customer SQL Server connection.
    ''' </summary>
    Public Property SQLCustomerInitialCatalog As String

    ''' <summary>
    ''' Retrieves or sets the value that indicates if integrated authentication will be used for the Customer SQL Server connection.
    ''' </summary>
    Public Property SQLCustomerIntegratedSecurity As Boolean

    ''' <summary>
    ''' Retrieves or sets the name of the user that will connect to the Customer SQL Server.
    ''' </summary>
    Public Property SQLCustomerUser As String

    ''' <summary>
    ''' Retrieves or sets the password of the user that will connect to the Customer SQL Server.
    ''' </summary>
    Public Property SQLCustomerPassword As String


    Public Sub SetDefaults()
        VerboseLoggingEnabled = DefaultVerboseLoggingEnabled
        PathToTVNC = DefaultPathToTVNC
        AntennaViewOrder = DefaultAntennaViewOrder
        StationViewOrder = DefaultStationViewOrder

        Bounds = DefaultBounds
        WindowState = DefaultWindowState
        KeepWindowOnTop = DefaultKeepWindowOnTop
        MinimizeToSysTray = DefaultMinimizeToSysTray

        ' Core Parameters
        CoreEndpointName = DefaultCoreEndpointName

        ' Source Control Service Parameters
        ServiceNameHost = DefaultServiceNameHost

        ' SQL Server Parameters CabineTrack
        SQLCabineTrackDataSource = DefaultSQLCabineTrackDataSource
        SQLCabineTrackInitialCatalog = DefaultSQLCabineTrackInitialCatalog
        SQLCabineTrackIntegratedSecurity = DefaultSQLCabineTrackIntegratedSecurity
        SQLCabineTrackUser = DefaultSQLCabineTrackUser
        SQLCabineTrackPassword = DefaultSQLCabineTrackPassword

        ' SQL Server Parameters CabineTrack Registration DB
        SQLCustomerDataSource = DefaultSQLCustomerDataSource
        SQLCustomerInitialCatalog = DefaultSQLCustomerInitialCatalog
        SQLCustomerIntegratedSecurity = DefaultSQLCustomerIntegratedSecurity
        SQLCustomerUser = DefaultSQLCustomerUser
        SQLCustomerPassword = DefaultSQLCustomerPassword
    End Sub

    Public Sub New()
        SetDefaults()
    End Sub


    Protected Overrides Function OnCreateDefaultProvider(sectionName As String, configData As Object) As IConfigurationProvider
        If Not Directory.Exists(GlobalFunctions.CommonAppData) Then
            Directory.CreateDirectory(GlobalFunctions.CommonAppData)
        End If

        Dim config = New ConfigurationFileConfigurationProvider(Of AppConfig)()
        config.ConfigurationSection = sectionName
        config.ConfigurationFile = Path.Combine(GlobalFunctions.CommonAppData, "CoreUI.config")

        config.EncryptionKey = APPNAME
        config.PropertiesToEncrypt = ""

        Return config
    End Function
End Class
