' Stand-in for the ray-tracing host SollaTor, which is a whole program that is not rebuilt here.
' It lets the project's code (019 clsTPBasicClass through 015 and the NDde stand-in) run: it
' listens on 127.0.0.1 at the port in the environment variable DDE_PORT (default 47100) for the
' service "SollaTor" (topics "System" and "Scheme") and answers each Request by evaluating the
' item as a small Scheme expression (Scheme.vb). Fragments are buffered until the parentheses
' balance. Requests are run one after the other on one thread, so a long run goes on after the
' client has timed out. It traces no rays: the maps and tables it saves hold uniform data.
' At start the bundled program records itself as an installed version in the registry key
' HKEY_LOCAL_MACHINE\SOFTWARE\SollaTor\<version> (values Platform and InstallDir), as an
' installer would, so 019's dlgLaunchSollaTor and LaunchSollaTor(True) find it.
Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets

<Assembly: Reflection.AssemblyVersion("1.0.0.0")>

Module Host

    Private ReadOnly Queue As New BlockingCollection(Of DdeCall)
    ' The bundled program (SollaTor.exe) knows its folder only from its process file.
    Private ReadOnly Bundled As Boolean = Process.GetCurrentProcess().MainModule.FileName.ToLower().Contains("sollator")
    Public ReadOnly Home As String = If(Bundled, Path.GetDirectoryName(Process.GetCurrentProcess().MainModule.FileName) & Path.DirectorySeparatorChar, AppDomain.CurrentDomain.BaseDirectory)

    Sub Main()
        Dim p As String = Environment.GetEnvironmentVariable("DDE_PORT")
        Dim port As Integer = If(String.IsNullOrEmpty(p), 47100, CInt(p))
        Register()
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("SollaTor stand-in listening on 127.0.0.1:" & port)
        Dim accept As New Threading.Thread(Sub() AcceptLoop(listener))
        accept.IsBackground = True
        accept.Start()
        Dim engine As New Scheme()
        For Each c As DdeCall In Queue.GetConsumingEnumerable()
            Answer(c, engine.Submit(c.Text))
        Next
    End Sub

    Private Sub Register()
        If Not Bundled Then Return
        Try
            Dim ver As String = GetType(Host).Assembly.GetName().Version.ToString()
            Using key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\SollaTor\" & ver)
                key.SetValue("Platform", If(Environment.Is64BitProcess, "x64", "x86"))
                key.SetValue("InstallDir", Home)
            End Using
        Catch ex As Exception
            Console.WriteLine("Not registered: " & ex.Message)
        End Try
    End Sub

    ' Each call is read here in arrival order. A connection request is answered at once;
    ' Execute and Request go to the engine queue.
    Private Sub AcceptLoop(ByVal listener As TcpListener)
        Do
            Dim tcp As TcpClient = listener.AcceptTcpClient()
            Try
                tcp.ReceiveTimeout = 2000
                Dim r As New BinaryReader(tcp.GetStream())
                Dim c As New DdeCall With {.Tcp = tcp, .Kind = r.ReadString(), .Service = r.ReadString(), .Topic = r.ReadString(), .Text = r.ReadString()}
                If c.Kind = "C" OrElse Not c.Known Then Answer(c, "") Else Queue.Add(c)
            Catch ex As Exception
                tcp.Close()
            End Try
        Loop
    End Sub

    Private Sub Answer(ByVal c As DdeCall, ByVal reply As String)
        Try
            Using c.Tcp
                Dim w As New BinaryWriter(c.Tcp.GetStream())
                w.Write(c.Known)
                w.Write(If(c.Known, reply, "No server for " & c.Service & "|" & c.Topic))
                w.Flush()
            End Using
        Catch ex As Exception
            ' The client gave up (timeout) or hung up; the command was still run.
        End Try
    End Sub

    Private Class DdeCall
        Public Tcp As TcpClient
        Public Kind, Service, Topic, Text As String
        Public Function Known() As Boolean
            Return Service.ToLower() = "sollator" AndAlso (Topic = "System" OrElse Topic = "Scheme")
        End Function
    End Class

End Module
