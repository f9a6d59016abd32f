' Stand-in for the birth-year and update servers, which can't be had here. It listens on 127.0.0.1
' only and answers GET requests sent to it as an HTTP proxy with the file <folder>/<host>/<path>,
' or 404. Start: WebServer.exe <folder> [port], port 8080 by default.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class ProxyServer
    Private ReadOnly m_Folder As String
    Private ReadOnly m_Listener As TcpListener

    ''' <summary>
    ''' Port 0 takes a free port, which Port then gives.
    ''' </summary>
    Public Sub New(Folder As String, Port As Integer)
        m_Folder = Folder
        m_Listener = New TcpListener(IPAddress.Loopback, Port)
    End Sub

    Public ReadOnly Property Port As Integer
        Get
            Return DirectCast(m_Listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    ''' <summary>
    ''' Starts listening and answers the requests one at a time on a background thread.
    ''' </summary>
    Public Sub Start()
        m_Listener.Start()
        Dim Worker As New Thread(AddressOf Serve) With {.IsBackground = True}
        Worker.Start()
    End Sub

    Private Sub Serve()
        While True
            Try
                Answer(m_Listener.AcceptTcpClient())
            Catch ex As IOException
                ' A client that went away mid-request leaves the next ones unharmed.
            End Try
        End While
    End Sub

    Private Sub Answer(Client As TcpClient)
        Using Client
            Dim Stream As NetworkStream = Client.GetStream()
            Dim Reader As New StreamReader(Stream, Encoding.ASCII)
            ' "GET http://host/path HTTP/1.1", then headers up to an empty line.
            Dim Request As String() = If(Reader.ReadLine(), String.Empty).Split(" "c)
            While Not String.IsNullOrEmpty(Reader.ReadLine())
            End While
            Dim Body As Byte() = Nothing
            Dim Url As Uri = Nothing
            If Request.Length = 3 AndAlso Request(0) = "GET" AndAlso Uri.TryCreate(Request(1), UriKind.Absolute, Url) Then
                Dim FileName As String = Path.Combine(m_Folder, Url.Host, Uri.UnescapeDataString(Url.AbsolutePath).TrimStart("/"c))
                If File.Exists(FileName) Then Body = File.ReadAllBytes(FileName)
            End If
            Dim Status As String = If(Body Is Nothing, "404 Not Found", "200 OK")
            If Body Is Nothing Then Body = Encoding.ASCII.GetBytes("Not found")
            Dim Head As Byte() = Encoding.ASCII.GetBytes($"HTTP/1.1 {Status}{vbCrLf}Content-Length: {Body.Length}{vbCrLf}Connection: close{vbCrLf}{vbCrLf}")
            Stream.Write(Head, 0, Head.Length)
            Stream.Write(Body, 0, Body.Length)
        End Using
    End Sub
End Class

Module Program
    Sub Main(args As String())
        If args.Length < 1 Then
            Console.WriteLine("Usage: WebServer <folder> [port]")
            Return
        End If
        Dim Server As New ProxyServer(args(0), If(args.Length > 1, CInt(args(1)), 8080))
        Server.Start()
        Console.WriteLine($"Serving {args(0)} as a proxy on 127.0.0.1:{Server.Port}. Press Enter to stop.")
        Console.ReadLine()
    End Sub
End Module
