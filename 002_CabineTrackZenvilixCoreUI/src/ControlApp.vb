Imports RenleTro.Logger
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Windows.Forms
Imports System.Collections.ObjectModel
Imports System.Threading

''' <summary>
''' On Run, the base class calls OnInitialize, then OnCreateMainForm, and pumps messages until
''' frmMain closes.
''' </summary>
Friend Class ControlApp
    Inherits WindowsFormsApplicationBase

    ''' <summary>
    ''' Assigned in Main before Run; it is Nothing until then, and both GetInstance and
    ''' CloseSplashScreen read it.
    ''' </summary>
    Private Shared _app As ControlApp

    <STAThread()>
    Public Shared Sub Main(args As String())
        _app = New ControlApp()

        _app.Run(args)

    End Sub

    Public Shared Function GetInstance() As ControlApp
        Return _app
    End Function

    Public Sub New()
        MyBase.New(AuthenticationMode.Windows)
        ' Setting for this application.
        Me.EnableVisualStyles = True
        ' A second launch hands its arguments to the running instance instead of starting another
        ' process.
        Me.IsSingleInstance = True
        Me.SaveMySettingsOnExit = True
        Me.ShutDownStyle = ShutdownMode.AfterMainFormCloses
    End Sub

    ' Closes the SplashScreen.
    Public Shared Sub CloseSplashScreen()
        ' Nothing when no splash form exists; the empty OnCreateSplashScreen override creates
        ' none.
        If _app.SplashScreen IsNot Nothing Then
            If _app.SplashScreen.InvokeRequired Then
                ' Re-enters this method on the splash form's own thread, where InvokeRequired is
                ' False and Close can run.
                _app.SplashScreen.Invoke(New MethodInvoker(AddressOf ControlApp.CloseSplashScreen))
            Else
                _app.SplashScreen.Close()
            End If
        End If
    End Sub

    ''' <summary>True when the console runs in a remote (terminal server) session.</summary>
    Public Shared Function IsRemoteSession() As Boolean
        Return SystemInformation.TerminalServerSession
    End Function

    ' Shows whether the application is 64 Bits.
    Public Shared Function IsOS64Bit() As Boolean
        ' Pointers are 8 bytes in a 64-bit process and 4 in a 32-bit one, so this reports the
        ' process's bitness, not the OS's.
        Return IntPtr.Size = 8
    End Function

    ' Creates an instance of WindowsForm Main.
    Protected Overrides Sub OnCreateMainForm()
        MainForm = New frmMain()
    End Sub

    ' Creates an instance of a custom SplashScreen.
    Protected Overrides Sub OnCreateSplashScreen()
    End Sub

    ' Initializes an application on Windows.
    Protected Overrides Function OnInitialize(ByVal commandLineArgs As ReadOnlyCollection(Of String)) As Boolean
        ' Names the thread that runs the message loop.
        Thread.CurrentThread.Name = "UIThread"
        Dim proc = Process.GetCurrentProcess()
        ' Mask 1 sets only bit 0, which pins every thread of the process to the first logical
        ' processor.
        proc.ProcessorAffinity = New IntPtr(1)
        Return MyBase.OnInitialize(commandLineArgs)
    End Function

    Protected Overrides Function OnStartup(ByVal eventArgs As StartupEventArgs) As Boolean
        Return MyBase.OnStartup(eventArgs)
    End Function

    Protected Overrides Function OnUnhandledException(ByVal eventArgs As UnhandledExceptionEventArgs) As Boolean
        ' Shows the message first; the base handler then raises UnhandledException and decides
        ' whether the application exits.
        MessageBox.Show("Fatal Error:" & eventArgs.Exception.Message, "Fatal Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return MyBase.OnUnhandledException(eventArgs)
    End Function
End Class
