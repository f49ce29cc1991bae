Imports System.Net.Sockets

' For the fixtures that start the host stand-in (stubs/SollaTor): waits until it accepts on its port,
' instead of for a fixed time, so a slow start on a busy machine fails no test.
Public Module HostStandIn
    Public Sub WaitUntilListening(ByVal host As Process, ByVal port As String)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do
            Try
                Using c As New TcpClient("127.0.0.1", CInt(port))
                End Using
                Return
            Catch ex As SocketException
                If host.HasExited OrElse sw.ElapsedMilliseconds > 30000 Then Throw
                Threading.Thread.Sleep(50)
            End Try
        Loop
    End Sub
End Module
