''' <summary>
''' Debian's aiosmtpd on 127.0.0.1 at a port, for as long as the test runs; it prints each mail it
''' takes.
''' </summary>
Public Class SmtpServer
    Implements IDisposable

    Private ReadOnly mProcess As Process

    Public Sub New(ByVal port As Integer)
        mProcess = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-u -m aiosmtpd -n -l 127.0.0.1:" & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        For i As Integer = 1 To 100
            Try
                Using New Net.Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>Stops the server and returns what it printed of the mail it took.</summary>
    Public Function Received() As String
        Dispose()
        Return mProcess.StandardOutput.ReadToEnd()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not mProcess.HasExited Then mProcess.Kill()
        mProcess.WaitForExit()
    End Sub
End Class
