' Starts the stand-in server of stubs/ on a free port of 127.0.0.1 and points WebRequest at it.
Public Class StandIn
    Implements IDisposable

    Private ReadOnly server As Process

    Public Sub New()
        ' Port 0 lets the system pick a free port, and stopping the probe frees it for the server.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        server = Process.Start("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "stubs.exe") & """ " & port)
        ' Every WebRequest now goes through the server as a proxy.
        WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", port)
        ' Polls for up to about ten seconds until the server answers.
        For tries = 1 To 50
            Try
                Call New WebClient().DownloadString("http://auth.example/")
                Exit For
            Catch ex As WebException
                Thread.Sleep(200)
            End Try
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server loops forever, so it is killed.
        server.Kill()
    End Sub
End Class
