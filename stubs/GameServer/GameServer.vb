' Stand-in for the game's server (http://site1.example, site2, site3) and the dictionary site
' (http://dictionary.example). Cynevex reaches it through http_proxy, so requests come as
' "GET http://site1.example/alive.php HTTP/1.1" and are answered by host and path.
' Settings: settings.txt beside the program; arguments Key=Value (or a bare port number) override it.
Module GameServer
    Dim Settings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Dim Definitions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ' The program's folder: settings, definitions, room page and installer lie there.
    ReadOnly Dir As String = AppDomain.CurrentDomain.BaseDirectory

    Sub Main(args As String())
        For Each Line In File.ReadAllLines(Path.Combine(Dir, "settings.txt")).Concat(args)
            If Line Like "#*" OrElse Not Line.Contains("=") Then Continue For
            Settings(Line.Substring(0, Line.IndexOf("=")).Trim) = Line.Substring(Line.IndexOf("=") + 1).Trim
        Next
        For Each Arg In args
            If IsNumeric(Arg) Then Settings("Port") = Arg
        Next
        ' definitions: lng|word|definition
        For Each Line In File.ReadAllLines(Path.Combine(Dir, Settings("Definitions")), Encoding.UTF8)
            Dim Parts = Line.Split({"|"c}, 3)
            If Parts.Length = 3 Then Definitions(Parts(0) & "|" & Parts(1)) = Parts(2)
        Next
        Dim Listener As New TcpListener(IPAddress.Loopback, CInt(Settings("Port")))
        Listener.Start()
        Console.WriteLine("GameServer listening on 127.0.0.1:{0}", CType(Listener.LocalEndpoint, IPEndPoint).Port)
        Do
            Dim Client = Listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(Client))
        Loop
    End Sub

    Private Sub Serve(Client As TcpClient)
        Try
            Using Stream = Client.GetStream(), Reader As New StreamReader(Stream, Encoding.ASCII)
                Dim RequestLine = Reader.ReadLine()
                If RequestLine Is Nothing Then Return
                Dim Host = ""
                Do
                    Dim Header = Reader.ReadLine()
                    If String.IsNullOrEmpty(Header) Then Exit Do
                    If Header.StartsWith("Host:", StringComparison.OrdinalIgnoreCase) Then Host = Header.Substring(5).Trim
                Loop
                Dim Target = RequestLine.Split(" "c)(1)
                Dim Url = If(Target.StartsWith("http://"), New Uri(Target), New Uri("http://" & Host & Target))
                Dim Reply = Answer(Url)
                Console.WriteLine("{0} -> {1}", RequestLine, Reply.Status)
                Dim Head = String.Format("HTTP/1.1 {0}\r\nContent-Type: {1}\r\nContent-Length: {2}\r\nCache-Control: no-cache\r\nConnection: close\r\n{3}\r\n",
                    Reply.Status, Reply.Type, Reply.Body.Length, If(Reply.Location Is Nothing, "", "Location: " & Reply.Location & "\r\n")).Replace("\r\n", vbCrLf)
                Dim HeadBytes = Encoding.ASCII.GetBytes(Head)
                Stream.Write(HeadBytes, 0, HeadBytes.Length)
                Stream.Write(Reply.Body, 0, Reply.Body.Length)
            End Using
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        Finally
            Client.Close()
        End Try
    End Sub

    Class Reply
        Public Status As String = "200 OK"
        Public Type As String = "text/plain; charset=utf-8"
        Public Body As Byte()
        Public Location As String
        Sub New(Text As String, Optional Status As String = "200 OK")
            Body = Encoding.UTF8.GetBytes(Text)
            Me.Status = Status
        End Sub
    End Class

    Function Answer(Url As Uri) As Reply
        Dim Host = Url.Host
        Dim UrlPath = Url.AbsolutePath
        ' Dictionary site: Querydef_<lng>.php?mot=<word> gives the definition, then a line break and a comment.
        If Host = Settings("DictionaryHost") Then
            Dim Query = Web.HttpUtility.ParseQueryString(Url.Query)
            Dim Def As String = Nothing
            If UrlPath Like "/Querydef_*.php" AndAlso Definitions.TryGetValue(UrlPath.Substring(10, UrlPath.Length - 14) & "|" & Query("mot"), Def) Then
                Return New Reply(Def & vbCrLf & "<!-- " & Host & " -->")
            End If
            Return New Reply("Not found", "404 Not Found")
        End If
        ' The update installer is served from every game host, live or not.
        If UrlPath = Settings("Installer") Then
            Return New Reply("") With {.Type = "application/octet-stream", .Body = File.ReadAllBytes(Path.Combine(Dir, "Installer.exe"))}
        End If
        ' A game server that is not live answers nothing useful, as one that is down.
        If Not Settings("LiveHosts").Split(","c).Contains(Host) Then Return New Reply("Service unavailable", "503 Service Unavailable")
        Dim Segments = UrlPath.Trim("/"c).Split("/"c)
        Select Case UrlPath
            Case "/alive.php" : Return New Reply("1")
            Case "/jeu/UIVersion.txt" : Return New Reply(Settings("Version"))
            Case "/roomstats/connected.txt" : Return New Reply(Settings("Players"))
            Case "/"
                Return New Reply("<html><body>" & Host & "</body></html>") With {.Type = "text/html; charset=utf-8"}
        End Select
        If Segments.Length = 2 AndAlso Segments(1) = "index.php" Then
            ' A room it has gives the room page; another room sends the browser to the site's root.
            If Settings("Rooms").Split(","c).Contains(Segments(0)) Then
                Return New Reply(File.ReadAllText(Path.Combine(Dir, "room.html")).Replace("$room$", Segments(0))) With {.Type = "text/html; charset=utf-8"}
            End If
            Return New Reply("", "302 Found") With {.Location = "http://" & Host & "/"}
        End If
        Return New Reply("Not found", "404 Not Found")
    End Function
End Module
