Imports RenleTro.CabineTrack.Zenvilix.Core

' A station as a station program writes it: CoreClientControl on the station endpoint with the
' station's serial (its activation key), reporting what the Core service answers.
Module Program
    Sub Main(Args() As String)
        Dim Serial As String = If(Args.Length > 0, Args(0), "station-serial")
        Dim Seconds As Integer = If(Args.Length > 1, CInt(Args(1)), 10)
        Dim Control As New CoreClientControl("NetTcpBinding_ICoreService", Serial)
        AddHandler Control.AuthenticationChanged, Sub(Sender, Reply) Console.WriteLine("Authentication: {0}", Reply)
        AddHandler Control.ConnectionStatusChanged, Sub(Sender, IsConnected) Console.WriteLine("Connected: {0}", IsConnected)
        Control.Start()
        Threading.Thread.Sleep(Seconds * 1000)
        Control.ShutdownWithWait(5000)
        Console.WriteLine("Last error: {0} {1}", Control.LastErrorCode, Control.LastErrorMessage)
    End Sub
End Module
