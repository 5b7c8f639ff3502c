' Stand-in for the licence server (licensing.example), which cannot be had here: an HTTP server on
' the loopback address that answers every request with 403 Forbidden and prints each request line.
' The plug-in's URLs stay; the http_proxy setting (or WebRequest.DefaultWebProxy) points them here.
Namespace StandIn
    Public Class LicenceServer
        Private ReadOnly listener As TcpListener

        ' Every request line received, oldest first.
        Public ReadOnly Property Requests As New List(Of String)

        ' Port 0 takes a free port.
        Public Sub New(port As Integer)
            listener = New TcpListener(IPAddress.Loopback, port)
            listener.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        ' Serves on a background thread, for a test.
        Public Sub Start()
            Dim thread As New Thread(AddressOf Serve) With {.IsBackground = True}
            thread.Start()
        End Sub

        Public Sub Serve()
            Do
                Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                    Dim reader As New StreamReader(stream, Encoding.ASCII)
                    Dim requestLine = reader.ReadLine()
                    Dim header = requestLine
                    Do While Not String.IsNullOrEmpty(header)
                        header = reader.ReadLine()
                    Loop
                    If requestLine Is Nothing Then Continue Do
                    SyncLock Requests
                        Requests.Add(requestLine)
                    End SyncLock
                    Console.WriteLine(requestLine & " -> 403 Forbidden")
                    Dim answer = Encoding.ASCII.GetBytes("HTTP/1.1 403 Forbidden" & vbCrLf & "Content-Length: 0" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                    stream.Write(answer, 0, answer.Length)
                End Using
            Loop
        End Sub
    End Class
End Namespace
