' Stand-in for the update server that clsUpdate asks for http://updates.example/Versions.txt,
' which can't be had here. It listens on the loopback address and answers a GET for Versions.txt
' with the version list it is given ("Name Version" lines); anything else gets 404 Not Found.
' A setting points clsUpdate's request at it: WebRequest.DefaultWebProxy = New WebProxy(Address).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class UpdateServer
    Implements IDisposable

    Private ReadOnly m_Listener As New TcpListener(IPAddress.Loopback, 0)

    ''' <summary>
    ''' The text of the version list that a GET for Versions.txt gets.
    ''' </summary>
    Public Property Versions As String

    Public Sub New(Versions As String)
        Me.Versions = Versions
        m_Listener.Start()
        Task.Run(AddressOf Serve)
    End Sub

    Public ReadOnly Property Address As String
        Get
            Return String.Format("http://127.0.0.1:{0}/", CType(m_Listener.LocalEndpoint, IPEndPoint).Port)
        End Get
    End Property

    Private Async Function Serve() As Task
        Try
            Do
                Using client As TcpClient = Await m_Listener.AcceptTcpClientAsync()
                    Answer(client.GetStream())
                End Using
            Loop
        Catch ex As Exception When TypeOf ex Is ObjectDisposedException OrElse TypeOf ex Is SocketException
            ' Dispose stopped the listener.
        End Try
    End Function

    Private Sub Answer(stream As NetworkStream)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        ' Through a proxy the request line holds the whole address:
        ' GET http://updates.example/Versions.txt HTTP/1.1
        Dim request() As String = reader.ReadLine().Split(" "c)
        Do While reader.ReadLine() <> ""
        Loop
        Dim found As Boolean = request(0) = "GET" AndAlso request(1).EndsWith("/Versions.txt")
        Dim body() As Byte = Encoding.UTF8.GetBytes(If(found, Versions, String.Empty))
        Dim head As String = String.Format("HTTP/1.1 {0}" & vbCrLf &
                                           "Content-Type: text/plain; charset=utf-8" & vbCrLf &
                                           "Content-Length: {1}" & vbCrLf &
                                           "Connection: close" & vbCrLf & vbCrLf,
                                           If(found, "200 OK", "404 Not Found"), body.Length)
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(head)
        stream.Write(bytes, 0, bytes.Length)
        stream.Write(body, 0, body.Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Listener.Stop()
    End Sub
End Class
