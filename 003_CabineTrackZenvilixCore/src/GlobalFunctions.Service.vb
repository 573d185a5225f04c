Imports System.Data.SqlClient
Imports System.IO

Partial Module GlobalFunctions

    ''' <summary>The names under which the two database statuses are reported to the console.</summary>
    Public Const DBSRV_DB As String = "CabineTrack Zenvilix DB"
    Public Const DBSRV_HOST As String = "Customer DB"

    ''' <summary>How long a build runs, counted from the time it was built.</summary>
    Private Const BuildLifetimeDays As Integer = 365

    ''' <summary>
    ''' True once this build is older than its lifetime. The build time is the link time in the
    ''' service assembly's own PE header.
    ''' </summary>
    Function BuildExpired() As Boolean
        Dim Header(4095) As Byte
        Using Image As New FileStream(GetType(SvcMain).Assembly.Location, FileMode.Open, FileAccess.Read)
            Image.Read(Header, 0, Header.Length)
        End Using
        Dim LinkTime As Date = New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(BitConverter.ToUInt32(Header, BitConverter.ToInt32(Header, &H3C) + 8))
        Return Date.UtcNow > LinkTime.AddDays(BuildLifetimeDays)
    End Function

    Private Function ConnectionString(DataSource As String, Catalog As String, Integrated As Boolean, User As String, Password As String, TimeoutSeconds As Integer) As String
        Dim Builder As New SqlConnectionStringBuilder With {.DataSource = DataSource, .InitialCatalog = Catalog, .IntegratedSecurity = Integrated, .ConnectTimeout = TimeoutSeconds}
        If Not Integrated Then
            Builder.UserID = User
            Builder.Password = Password
        End If
        Return Builder.ConnectionString
    End Function

    ''' <summary>The service's database, from the SQLCabineTrack settings.</summary>
    ReadOnly Property CoreDBConnect As String
        Get
            With App.Configuration
                Return ConnectionString(.SQLCabineTrackDataSource, .SQLCabineTrackInitialCatalog, .SQLCabineTrackIntegratedSecurity, .SQLCabineTrackUser, .SQLCabineTrackPassword, 15)
            End With
        End Get
    End Property

    ''' <summary>
    ''' The service's database with a short timeout, for status checks. It takes no pooled
    ''' connection, as a pooled one can be handed back without reaching the server.
    ''' </summary>
    ReadOnly Property FastDBAccessVerify As String
        Get
            With App.Configuration
                Return ConnectionString(.SQLCabineTrackDataSource, .SQLCabineTrackInitialCatalog, .SQLCabineTrackIntegratedSecurity, .SQLCabineTrackUser, .SQLCabineTrackPassword, 2) & ";Pooling=False"
            End With
        End Get
    End Property

    ''' <summary>The customer (registration) database, checked as FastDBAccessVerify checks the service's.</summary>
    ReadOnly Property FastHostAccessVerify As String
        Get
            With App.Configuration
                Return ConnectionString(.SQLCustomerDataSource, .SQLCustomerInitialCatalog, .SQLCustomerIntegratedSecurity, .SQLCustomerUser, .SQLCustomerPassword, 2) & ";Pooling=False"
            End With
        End Get
    End Property

End Module
