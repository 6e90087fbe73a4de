' Stands in for the LrcLib web service's search endpoint (GET /api/search), written for
' this program's LrcLibClient. Serves the tracks in tracks.json on 127.0.0.1.
Public Module LrcLibServer
    Private ReadOnly Serializer As New JavaScriptSerializer() With {.MaxJsonLength = Integer.MaxValue}

    Sub Main(args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 8089)
        Start(port)
        Console.WriteLine($"LrcLib stand-in listening on http://127.0.0.1:{port}/")
        Thread.Sleep(Timeout.Infinite)
    End Sub

    Public Function Start(port As Integer) As HttpListener
        Dim dataPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "tracks.json")
        Dim tracks = Serializer.Deserialize(Of List(Of Dictionary(Of String, Object)))(
            File.ReadAllText(dataPath, Encoding.UTF8))

        Dim listener As New HttpListener()
        listener.Prefixes.Add($"http://127.0.0.1:{port}/")
        listener.Start()

        Dim worker As New Thread(
            Sub()
                While listener.IsListening
                    Dim context As HttpListenerContext
                    Try
                        context = listener.GetContext()
                    Catch
                        Exit While ' Stop() or Close() was called.
                    End Try
                    Try
                        Handle(context, tracks)
                    Catch
                        ' The client went away; keep serving others.
                    End Try
                End While
            End Sub)
        worker.IsBackground = True
        worker.Start()
        Return listener
    End Function

    Private Sub Handle(context As HttpListenerContext, tracks As List(Of Dictionary(Of String, Object)))
        Dim request = context.Request
        ' Only GET /api/search is served, and every other path gets 404, unlike the real LrcLib
        ' service, which has other endpoints.
        If request.HttpMethod <> "GET" OrElse request.Url.AbsolutePath <> "/api/search" Then
            Reply(context, 404, New Dictionary(Of String, Object) From {{"message", "Not found"}})
            Return
        End If

        Dim query = ParseQuery(request.RawUrl)
        Dim wanted As New Dictionary(Of String, String) From {
            {"name", Lookup(query, "track_name")},
            {"artistName", Lookup(query, "artist_name")},
            {"albumName", Lookup(query, "album_name")}}
        If wanted.Values.All(Function(v) v = "") Then
            Reply(context, 400, New Dictionary(Of String, Object) From {
                {"statusCode", 400}, {"error", "Bad Request"},
                {"message", "At least one of track_name, artist_name or album_name is required"}})
            Return
        End If

        ' Each given field matches as a case-insensitive substring, and every given field has to
        ' match. The real search's q parameter is not read here, so a request with only q gets the
        ' 400 above.
        Dim matches = tracks.Where(
            Function(t) wanted.All(
                Function(w) w.Value = "" OrElse
                    If(t(w.Key), "").ToString().IndexOf(w.Value, StringComparison.OrdinalIgnoreCase) >= 0)).ToList()
        Reply(context, 200, matches)
    End Sub

    ' Decodes the raw query ourselves so percent-encoded UTF-8 is read the same on .NET and Mono.
    Private Function ParseQuery(rawUrl As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim q = rawUrl.IndexOf("?"c)
        If q < 0 Then Return result
        For Each pair In rawUrl.Substring(q + 1).Split("&"c)
            Dim parts = pair.Split({"="c}, 2)
            Dim key = Uri.UnescapeDataString(parts(0).Replace("+", " "))
            Dim value = If(parts.Length > 1, Uri.UnescapeDataString(parts(1).Replace("+", " ")), "")
            result(key) = value
        Next
        Return result
    End Function

    Private Function Lookup(query As Dictionary(Of String, String), key As String) As String
        Dim value As String = Nothing
        Return If(query.TryGetValue(key, value), value, "")
    End Function

    Private Sub Reply(context As HttpListenerContext, status As Integer, body As Object)
        Dim bytes = Encoding.UTF8.GetBytes(Serializer.Serialize(body))
        Using response = context.Response
            response.StatusCode = status
            response.ContentType = "application/json; charset=utf-8"
            response.ContentLength64 = bytes.Length
            response.OutputStream.Write(bytes, 0, bytes.Length)
        End Using
    End Sub
End Module
