''' <summary>
''' The service's settings: those of CoreUI.config, which the console shares.
''' </summary>
Module GlobalSettings

    Public ReadOnly Property CoreServiceSettings As AppConfig
        Get
            Return App.Configuration
        End Get
    End Property

    ''' <summary>The station list is reloaded from the database whenever a reload is asked for.</summary>
    Public Const Station_ResyncEnabled As Boolean = True

End Module
