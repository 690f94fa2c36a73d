' The web services' stand-in (stubs/web-services/server.py) on a data folder of the test's own,
' on a free port of localhost.
Public Class WebServices
    Implements IDisposable

    ''' <summary>
    ''' Each instance gets its own uniquely named folder, so no test sees another test's files.
    ''' </summary>
    Public ReadOnly Data As String = Path.Combine(Path.GetTempPath(), "ws-data-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly port As Integer
    Private ReadOnly server As Process

    Public Sub New()
        ' Port 0 makes the system pick a free port, and the listener is stopped at once so the
        ' server process can bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' server.py has to sit beside the test binaries.
        Dim script As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "server.py")
        ' Paths are quoted so that spaces survive; the script receives the data folder and the
        ' port as arguments.
        server = Process.Start(New ProcessStartInfo("python3", """" & script & """ """ & Data & """ " & port) With {.UseShellExecute = False})
        ' Polls up to 100 times, 100 ms apart (about ten seconds), until a connection succeeds; if
        ' none does, the constructor returns anyway.
        For i As Integer = 1 To 100
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch e As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Function Url(service As String) As String
        ' The service name becomes the first path segment, in front of Service1.asmx.
        Return "http://localhost:" & port & "/" & service & "/Service1.asmx"
    End Function

    ' Writes a file of the data folder: service, then its path there.
    Public Sub Put(file As String, bytes As Byte())
        Dim target As String = Path.Combine(Data, file)
        ' Creates any missing parent folders, such as scripts or tabelas, on the first write.
        Directory.CreateDirectory(Path.GetDirectoryName(target))
        IO.File.WriteAllBytes(target, bytes)
    End Sub

    Public Sub Put(file As String, content As String)
        ' Text is stored as UTF-8 bytes without a byte order mark.
        Put(file, Text.Encoding.UTF8.GetBytes(content))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Waits for the process to exit before deleting the folder it was serving.
        server.Kill()
        server.WaitForExit()
        If Directory.Exists(Data) Then Directory.Delete(Data, True)
    End Sub
End Class
