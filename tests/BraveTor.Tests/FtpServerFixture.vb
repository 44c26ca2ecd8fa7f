' Debian's pyftpdlib on a free port of 127.0.0.1, with write access, serving a folder of its own.
Public Class FtpServerFixture
    Implements IDisposable

    Public ReadOnly User As String = "bravetor"
    Public ReadOnly Password As String = "bravetor"
    ''' <summary>
    ''' Each fixture gets a new folder under the temp path, and pyftpdlib serves it as the FTP root,
    ''' so tests check uploads by reading files there directly.
    ''' </summary>
    Public ReadOnly Root As String = NewTempFolder()
    ''' <summary>
    ''' The port is picked before the server starts, because it goes on pyftpdlib's command line.
    ''' </summary>
    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly server As Process

    Public Sub New()
        ' The -w flag gives the user write access; the constructor returns only after the port
        ' accepts connections.
        server = StartServer(Port, "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -d " & Root & " -u " & User & " -P " & Password & " -w")
    End Sub

    Public Shared Function NewTempFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "bravetor-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Shared Function FreePort() As Integer
        ' Port 0 lets the system choose an unused port; the listener stops at once so the server
        ' process can bind that port.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    ' Starts Debian's python3 with the arguments and waits until the port takes connections.
    Public Shared Function StartServer(port As Integer, arguments As String) As Process
        Dim info As New ProcessStartInfo("/usr/bin/python3", arguments) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        Dim server = Process.Start(info)
        ' Reading both redirected streams asynchronously keeps their buffers drained while the
        ' process runs.
        server.BeginOutputReadLine()
        server.BeginErrorReadLine()
        ' Polls up to 100 times with 100 ms sleeps, about ten seconds in all, then kills the
        ' process and throws.
        For tries = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", port)
                    Return server
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        server.Kill()
        Throw New InvalidOperationException("server did not start: " & arguments)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waiting for exit means the server has ended before disposal returns.
        server.Kill()
        server.WaitForExit()
    End Sub
End Class
