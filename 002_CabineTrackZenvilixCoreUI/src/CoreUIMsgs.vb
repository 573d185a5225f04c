''' <summary>
''' The console's log formats and status texts.
''' </summary>
Module CoreUIMsgs
    Public Const CoreUI_001_AppHasStarted As String = "{0} {1} has started in a {2}."
    Public Const CoreUI_002_ClientSess As String = "remote session"
    Public Const CoreUI_003_LocalSess As String = "local session"
    Public Const CoreUI_004_CoreUI As String = "CabineTrack Core Service"
    ''' <summary>The name under which the Core service reports its database.</summary>
    Public Const CoreUI_005_CabineTrack_Zenvilix_DB As String = "CabineTrack Zenvilix DB"
    Public Const CoreUI_006_InitializingSrvcMontr As String = "{0}: starting the monitor of service {1}."
    Public Const CoreUI_007_ErrorInitialzng As String = "{0}: error while starting: {1}"
    ''' <summary>The name under which the Core service reports the customer database.</summary>
    Public Const CoreUI_008_CustomerDB As String = "Customer DB"
    Public Const CoreUI_009_AppHasTerminated As String = "{0} has ended."
    Public Const CoreUI_010_Online As String = "Online"
    Public Const CoreUI_011_Offline As String = "Offline"
    Public Const CoreUI_012_Enabled As String = "Enabled"
    Public Const CoreUI_013_Disabled As String = "Disabled"
    Public Const CoreUI_014_Running As String = "Running"
    Public Const CoreUI_015_NotRunning As String = "Not Running"
    Public Const CoreUI_018_ServiceChngdStatus As String = "Service {0} is now {1}."

    ''' <summary>The name of the monitored Core service.</summary>
    Public ReadOnly Property CoreUI_017_Service As String
        Get
            Return App.Configuration.ServiceNameHost
        End Get
    End Property
End Module
