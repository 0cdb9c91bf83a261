' Stand-in for the update server (updates.example): HTTP on 127.0.0.1:<port>, reached through the http_proxy
' variable. For a GET it answers the file of its folder that lies at the path of the URL asked for, 404 otherwise.
' Start: UpdateServer.exe <folder> <port>
Module UpdateServer
    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(1)))
        listener.Start()
        Do
            Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                Dim reader As New StreamReader(stream, Encoding.ASCII)
                Dim request = reader.ReadLine()
                If request Is Nothing Then Continue Do
                Dim url As New Uri(New Uri("http://localhost/"), request.Split(" "c)(1))
                While reader.ReadLine() <> "" : End While

                Dim file = Path.Combine(args(0), Uri.UnescapeDataString(url.AbsolutePath).TrimStart("/"c))
                Dim found = IO.File.Exists(file)
                Dim body = If(found, IO.File.ReadAllBytes(file), Encoding.ASCII.GetBytes("Not found"))
                Dim head = Encoding.ASCII.GetBytes(If(found, "HTTP/1.1 200 OK", "HTTP/1.1 404 Not Found") & vbCrLf &
                    "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub
End Module
