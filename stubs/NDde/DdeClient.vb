' Stand-in for the NDde DDE client library, which is not available here (and Linux has no DDE).
' Only the members 015 DDEClient calls. Each call is carried to the host stand-in
' (stubs/SollaTor) over the loopback interface: one TCP connection per call to 127.0.0.1 on the
' port named by the environment variable DDE_PORT (default 47100). A call sends kind, service,
' topic and text; the host answers with a success flag and the reply text.
Imports System.IO
Imports System.Net.Sockets

Namespace NDde

    Public Class DdeException
        Inherits Exception
        Public Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class

End Namespace

Namespace NDde.Client

    Public Class DdeClient
        Implements IDisposable

        Private mService As String
        Private mTopic As String
        Private mConnected As Boolean = False

        Public Sub New(ByVal service As String, ByVal topic As String)
            mService = service
            mTopic = topic
        End Sub

        Public Shared ReadOnly Property Port() As Integer
            Get
                Dim p As String = Environment.GetEnvironmentVariable("DDE_PORT")
                If String.IsNullOrEmpty(p) Then Return 47100
                Return CInt(p)
            End Get
        End Property

        Public Sub Connect()
            Transact("C", "", 5000)
            mConnected = True
        End Sub

        Public Sub Execute(ByVal command As String, ByVal timeout As Integer)
            Transact("E", command, timeout)
        End Sub

        Public Function Request(ByVal item As String, ByVal timeout As Integer) As String
            Return Transact("R", item, timeout)
        End Function

        Public Function Request_Uni(ByVal item As String, ByVal timeout As Integer) As String
            Return Transact("R", item, timeout)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mConnected = False
        End Sub

        Private Function Transact(ByVal kind As String, ByVal text As String, ByVal timeout As Integer) As String
            If kind <> "C" AndAlso Not mConnected Then Throw New DdeException("The client is not connected.")
            Try
                Using tcp As New TcpClient()
                    If Not tcp.ConnectAsync("127.0.0.1", Port).Wait(timeout) Then Throw New TimeoutException()
                    tcp.ReceiveTimeout = timeout
                    tcp.SendTimeout = timeout
                    Dim w As New BinaryWriter(tcp.GetStream())
                    w.Write(kind) : w.Write(mService) : w.Write(mTopic) : w.Write(text)
                    w.Flush()
                    Dim r As New BinaryReader(tcp.GetStream())
                    Dim ok As Boolean = r.ReadBoolean()
                    Dim reply As String = r.ReadString()
                    If Not ok Then Throw New DdeException(reply)
                    Return reply
                End Using
            Catch ex As DdeException
                Throw
            Catch ex As Exception
                Throw New DdeException("The DDE call to " & mService & "|" & mTopic & " failed.", ex)
            End Try
        End Function

    End Class

End Namespace
