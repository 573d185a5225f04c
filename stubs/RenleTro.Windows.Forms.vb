' Stand-in for the maker's WinForms library (RenleTro.Windows.Forms), which is not to be had: a
' form validator, a monitor of the Core service's state, and minimize-to-tray.
Imports System.Globalization
Imports System.IO
Imports System.ServiceProcess
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace RenleTro.Windows.Forms

    ''' <summary>
    ''' Fills each control with its initial value and checks it by its rule whenever its text
    ''' changes, reporting each check through ControlValidated.
    ''' </summary>
    Public Class FormValidator
        Public Event ControlValidated(Control As Control, IsValid As Boolean)

        Private ReadOnly Rules As New Dictionary(Of Control, Func(Of String, Boolean))

        Private Sub Add(Ctrl As Control, Value As String, Rule As Func(Of String, Boolean))
            Rules(Ctrl) = Rule
            Ctrl.Text = If(Value, "")
            AddHandler Ctrl.TextChanged, Sub(sender, e) Check(Ctrl)
            Check(Ctrl)
        End Sub

        Private Function Check(Ctrl As Control) As Boolean
            Dim IsValid As Boolean = Rules(Ctrl)(Ctrl.Text)
            RaiseEvent ControlValidated(Ctrl, IsValid)
            Return IsValid
        End Function

        ''' <summary>Required: the text may not be empty; otherwise an empty text is valid.</summary>
        Public Sub AddCustomRegEx(Ctrl As Control, Value As String, Pattern As String, Required As Boolean)
            Add(Ctrl, Value, Function(t) If(t = "", Not Required, Regex.IsMatch(t, Pattern)))
        End Sub

        Public Sub AddCustom(Ctrl As Control, Value As String, Rule As Func(Of Control, Boolean), Required As Boolean)
            Add(Ctrl, Value, Function(t) If(t = "" AndAlso Not Required, True, Rule(Ctrl)))
        End Sub

        ''' <summary>A dotted IPv4 address.</summary>
        Public Sub AddIPAddress(Ctrl As Control, Value As String)
            Add(Ctrl, Value, Function(t) Regex.IsMatch(t, "^(25[0-5]|2[0-4]\d|1\d\d|[1-9]?\d)(\.(25[0-5]|2[0-4]\d|1\d\d|[1-9]?\d)){3}$"))
        End Sub

        Public Sub AddInteger(Ctrl As Control, Value As Integer, Min As Integer, Max As Integer, AllowEmpty As Boolean, AllowThousands As Boolean)
            Dim Style As NumberStyles = If(AllowThousands, NumberStyles.Integer Or NumberStyles.AllowThousands, NumberStyles.Integer)
            Add(Ctrl, Value.ToString(CultureInfo.CurrentCulture), Function(t)
                                                                       Dim n As Integer
                                                                       If t.Trim() = "" Then Return AllowEmpty
                                                                       Return Integer.TryParse(t, Style, CultureInfo.CurrentCulture, n) AndAlso n >= Min AndAlso n <= Max
                                                                   End Function)
        End Sub

        Public Sub AddDouble(Ctrl As Control, Value As Double, Min As Double, Max As Double, Decimals As Integer, AllowEmpty As Boolean, AllowThousands As Boolean)
            Dim Style As NumberStyles = If(AllowThousands, NumberStyles.Float Or NumberStyles.AllowThousands, NumberStyles.Float)
            Add(Ctrl, Value.ToString("0." & New String("#"c, Decimals), CultureInfo.CurrentCulture), Function(t)
                                                                                                       Dim n As Double
                                                                                                       If t.Trim() = "" Then Return AllowEmpty
                                                                                                       Return Double.TryParse(t, Style, CultureInfo.CurrentCulture, n) AndAlso n >= Min AndAlso n <= Max AndAlso Math.Round(n, Decimals) = n
                                                                                                   End Function)
        End Sub

        Public Function AllControlsAreValid() As Boolean
            Dim AllValid As Boolean = True
            For Each Ctrl In Rules.Keys.ToList()
                AllValid = Check(Ctrl) AndAlso AllValid
            Next
            Return AllValid
        End Function
    End Class

    ''' <summary>
    ''' Watches a service's state. The Windows service controller is not implemented on Mono, so
    ''' the service counts as Running while its mono-service lock file, /tmp/ServiceName.lock,
    ''' names a live process.
    ''' </summary>
    Public Class ServiceMonitor
        Inherits Threading.ThreadManager

        Public Delegate Sub StatusChangedDelegate(Name As String, Status As ServiceControllerStatus)
        Public Event StatusChanged As StatusChangedDelegate

        Private ReadOnly ServiceName As String
        Private mStatus As ServiceControllerStatus

        Public Sub New(ServiceName As String)
            Me.ServiceName = ServiceName
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return "ServiceMonitor " & ServiceName
            End Get
        End Property

        Public ReadOnly Property CurrentStatus As ServiceControllerStatus
            Get
                Return mStatus
            End Get
        End Property

        Private Function ReadStatus() As ServiceControllerStatus
            Try
                Dim Pid As String = File.ReadAllText(Path.Combine(Path.GetTempPath(), ServiceName & ".lock")).Trim()
                If Pid <> "" AndAlso Directory.Exists("/proc/" & Pid) Then Return ServiceControllerStatus.Running
            Catch ex As IOException
            End Try
            Return ServiceControllerStatus.Stopped
        End Function

        ''' <summary>Reports the state when it starts, then each change, checking every second.</summary>
        Protected Overrides Sub ThreadMain()
            Dim First As Boolean = True
            Do
                Dim Status As ServiceControllerStatus = ReadStatus()
                If First OrElse Status <> mStatus Then
                    mStatus = Status
                    First = False
                    RaiseEvent StatusChanged(ServiceName, Status)
                End If
            Loop Until ShutdownEvent.WaitOne(1000)
        End Sub
    End Class

End Namespace

Namespace RenleTro.Windows.Forms.Ex

    ''' <summary>While enabled, a minimized form leaves the taskbar for a tray icon that restores it.</summary>
    Public Class MinToSysTrayMgr
        Private ReadOnly Form As Form
        Private ReadOnly Icon As New NotifyIcon

        Public Property Enabled As Boolean

        Public Sub New(Form As Form, Enabled As Boolean)
            Me.Form = Form
            Me.Enabled = Enabled
            Icon.Text = Form.Text
            AddHandler Form.Resize, AddressOf OnResize
            AddHandler Icon.MouseClick, AddressOf Restore
            AddHandler Form.FormClosed, Sub(sender, e) Icon.Dispose()
        End Sub

        Private Sub OnResize(sender As Object, e As EventArgs)
            If Enabled AndAlso Form.WindowState = FormWindowState.Minimized Then
                Icon.Icon = Form.Icon
                Icon.Visible = True
                Form.Hide()
            End If
        End Sub

        Private Sub Restore(sender As Object, e As EventArgs)
            Icon.Visible = False
            Form.Show()
            Form.WindowState = FormWindowState.Normal
            Form.Activate()
        End Sub
    End Class

End Namespace
