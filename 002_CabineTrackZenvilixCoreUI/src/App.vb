Imports System.IO
Imports RenleTro.Logger
Imports Westwind.Utilities.Configuration

Public Class App
    Public Shared Configuration As AppConfig

    ''' <summary>
    ''' Shared constructor that runs once, before the first use of App, so App.Configuration is
    ''' loaded by the time other classes, such as DBManager, read it.
    ''' </summary>
    Shared Sub New()
        Configuration = New AppConfig()
        Try
            Configuration.Initialize()
        Catch ex As Exception
            ' DirectCast requires the provider to be the file-based one; any other provider type
            ' throws here, inside the Catch.
            Dim fileConfig = DirectCast(Configuration.Provider, ConfigurationFileConfigurationProvider(Of AppConfig))
            Dim configFile = fileConfig.ConfigurationFile

            ' Builds a path like <config dir>\BackupConfig\<name>-<yyyy-MM-dd HH-mm-ss>.config;
            ' hyphens are used in the time because colons are not allowed in Windows file names.
            Dim newConfigFile = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(configFile),
                                                       $"BackupConfig/{System.IO.Path.GetFileNameWithoutExtension(configFile)}-{Now.ToString("yyyy-MM-dd HH-mm-ss")}.config")
            Directory.CreateDirectory(System.IO.Path.GetDirectoryName(newConfigFile))
            ' Moving the corrupt file aside means the second Initialize does not read that content
            ' again.
            File.Move(configFile, newConfigFile)

            ' create a default config by simply not passing configData
            Configuration = New AppConfig()
            Configuration.Initialize()

            ' Logged only after the reset, so if the retry throws, the error escapes before this
            ' entry is written.
            AppLogger.LogMsgUncond(LogLevel.Error, "Configuration file was corrupt and was reset.", ex)

        End Try


    End Sub

End Class
