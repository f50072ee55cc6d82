' Stand-in for the channel-list web server (www.channellist.example), which can't be had here.
' It answers HTTP on 127.0.0.1, on the port given as its argument, as the program's proxy:
'   /channels.php                 the channel list, channels.csv
'   /content/logos/NAME.BMP       a logo from logos/, 404 where there is none
'   /channelcount.php?countid=ID  counts a view of channel ID and replies with its new count
' Anything else gets 404.
Module ChannelServer

    Private ReadOnly views As New Dictionary(Of String, Integer)

    Sub Main(ByVal args() As String)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim request() As String = Split(reader.ReadLine(), " ")
                While reader.ReadLine() <> ""
                End While
                Dim body() As Byte = Answer(New Uri(New Uri("http://www.channellist.example/"), request(1)))
                Dim head As String = If(body Is Nothing, "404 Not Found", "200 OK")
                If body Is Nothing Then body = New Byte() {}
                Dim header() As Byte = Text.Encoding.ASCII.GetBytes("HTTP/1.0 " & head & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(header, 0, header.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub

    ' The reply to a request for uri, or Nothing where there is none.
    Private Function Answer(ByVal uri As Uri) As Byte()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim logo As String = Path.Combine(folder, "logos", Path.GetFileName(uri.AbsolutePath))
        If uri.AbsolutePath = "/channels.php" Then
            Return File.ReadAllBytes(Path.Combine(folder, "channels.csv"))
        ElseIf uri.AbsolutePath.StartsWith("/content/logos/") And File.Exists(logo) Then
            Return File.ReadAllBytes(logo)
        ElseIf uri.AbsolutePath = "/channelcount.php" And uri.Query.StartsWith("?countid=") Then
            Dim id As String = uri.Query.Substring(9)
            views(id) = If(views.ContainsKey(id), views(id), 0) + 1
            Return Text.Encoding.ASCII.GetBytes(CStr(views(id)))
        End If
        Return Nothing
    End Function
End Module
