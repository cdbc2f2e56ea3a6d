' Stand-in for the web servers the code calls (the market-data hosts, the vendor's version file).
' It listens on 127.0.0.1 only and is used as an HTTP proxy (http_proxy=http://127.0.0.1:PORT, or
' WebRequest.DefaultWebProxy in a test), so the request line carries the whole address. Each
' route answers the requests it knows from data computed from the request; what no route answers
' is a static file ROOT/<host>/<path>, else 404.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class Request
    Public Property Method As String
    Public Property Url As Uri
    Public Property Body As String = ""

    ''' <summary>The decoded value of a query (or, for a POST, a form) field; Nothing when absent.</summary>
    Public Function Field(name As String) As String
        For Each part In (Url.Query.TrimStart("?"c) & "&" & Body).Split("&"c)
            Dim i = part.IndexOf("="c)
            If i > 0 AndAlso Uri.UnescapeDataString(part.Substring(0, i).Replace("+", " ")) = name Then
                Return Uri.UnescapeDataString(part.Substring(i + 1).Replace("+", " "))
            End If
        Next
        Return Nothing
    End Function
End Class

Public Class Response
    Public Property Status As Integer = 200
    Public Property ContentType As String = "text/plain"
    Public Property Body As Byte() = {}

    Public Shared Function Text(content As String, Optional contentType As String = "text/plain") As Response
        Return New Response With {.ContentType = contentType, .Body = Encoding.UTF8.GetBytes(content)}
    End Function
End Class

Public Class Server

    ''' <summary>A route answers the requests it knows and gives Nothing for the others.</summary>
    Public Delegate Function Route(request As Request) As Response

    Private ReadOnly Routes As Route() = {
        AddressOf HistoricalRoutes.Answer,
        AddressOf OptionsRoutes.Answer,
        AddressOf RealTimeRoutes.Answer
    }

    Private ReadOnly listener As TcpListener
    Public ReadOnly Property Root As String
    Public ReadOnly Property Port As Integer

    ''' <param name="port">0 takes a free port; Port tells which.</param>
    Public Sub New(root As String, Optional port As Integer = 0)
        Me.Root = root
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Me.Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim client = listener.AcceptTcpClient()
                ThreadPool.QueueUserWorkItem(Sub() Serve(client))
            Loop
        Catch ex As SocketException
            ' Stopped.
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim words = reader.ReadLine()?.Split(" "c)
            If words Is Nothing OrElse words.Length < 2 Then Return
            Dim length = 0
            Do
                Dim header = reader.ReadLine()
                If String.IsNullOrEmpty(header) Then Exit Do
                If header.StartsWith("Content-Length:", StringComparison.OrdinalIgnoreCase) Then length = CInt(header.Substring(15).Trim())
            Loop
            Dim body(length - 1) As Char
            Dim read = 0
            While read < length
                Dim n = reader.Read(body, read, length - read)
                If n <= 0 Then Exit While
                read += n
            End While
            Dim answer As Response
            Try
                answer = Handle(New Request With {.Method = words(0), .Url = New Uri(words(1)), .Body = New String(body, 0, read)})
            Catch ex As Exception
                answer = Response.Text(ex.Message)
                answer.Status = 500
            End Try
            Dim head = Encoding.ASCII.GetBytes(String.Format("HTTP/1.0 {0} {1}" & vbCrLf & "Content-Type: {2}" & vbCrLf &
                "Content-Length: {3}" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf,
                answer.Status, If(answer.Status = 200, "OK", "Error"), answer.ContentType, answer.Body.Length))
            stream.Write(head, 0, head.Length)
            stream.Write(answer.Body, 0, answer.Body.Length)
        End Using
    End Sub

    Public Function Handle(request As Request) As Response
        For Each r In Routes
            Dim answer = r(request)
            If answer IsNot Nothing Then Return answer
        Next
        Dim file = Path.Combine(Root, request.Url.Host & Uri.UnescapeDataString(request.Url.AbsolutePath))
        If request.Method = "GET" AndAlso IO.File.Exists(file) Then Return New Response With {.Body = IO.File.ReadAllBytes(file)}
        Return New Response With {.Status = 404, .Body = Encoding.ASCII.GetBytes("Not found")}
    End Function

End Class

Module Program
    ''' <summary>WebServer ROOT [PORT]: serves until the process is ended.</summary>
    Sub Main(args As String())
        Dim s As New Server(args(0), If(args.Length > 1, CInt(args(1)), 8080))
        Console.WriteLine("Stand-in web server on http://127.0.0.1:" & s.Port & "/ serving " & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module
