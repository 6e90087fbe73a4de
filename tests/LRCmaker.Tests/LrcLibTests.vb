Imports System.Net
Imports LrcLib

Public Class LrcLibTests
    Implements IDisposable

    ''' <summary>
    ''' Local HTTP server for this test, started in the constructor and closed in Dispose.
    ''' </summary>
    Private ReadOnly myServer As HttpListener

    ''' <summary>
    ''' Each test gets the stand-in server on a free port, and the client is pointed at it.
    ''' </summary>
    Public Sub New()
        ' Binding to port 0 lets the system pick a free port; the probe is stopped so the server
        ' can bind that same port.
        Dim myProbe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        myProbe.Start()
        Dim iPort As Integer = CType(myProbe.LocalEndpoint, IPEndPoint).Port
        myProbe.Stop()
        myServer = LrcLibServer.LrcLibServer.Start(iPort)
        ' The client reads its base address from this variable; it is process-wide, so it must not
        ' be shared by tests running at once, and Dispose clears it.
        Environment.SetEnvironmentVariable("LRCLIB_API_BASE", "http://127.0.0.1:" & iPort)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("LRCLIB_API_BASE", Nothing)
        myServer.Close()
    End Sub

    <Fact>
    Public Sub ClientFindsSyncedLyricsMissesAndReportsARefusedSearch()
        ' Title matching ignores case and accepts part of a title: LANTERNS finds exactly one
        ' song, whose name holds Lanterns.
        Dim myHits = LrcLibClient.Search("LANTERNS", "velvet", "")
        Assert.Equal("Paper Lanterns Over Juniper Street", myHits.Single().Name)
        Assert.Equal("Synced", myHits(0).LyricsType)
        Assert.StartsWith("[00:12.30]", myHits(0).SyncedLyrics)
        Assert.Empty(LrcLibClient.Search("no such song", "", ""))
        ' A search with every field empty is refused, and the client turns that into an exception
        ' whose message starts with LrcLib API error:.
        Dim myError = Assert.ThrowsAny(Of Exception)(Function() LrcLibClient.Search("", "", ""))
        Assert.StartsWith("LrcLib API error:", myError.Message)
    End Sub

    <Fact>
    Public Sub DurationMinutesRunPastAnHour()
        ' 185.7 s is 3 min 5 s with the fraction dropped; 3725 s stays as 62 minutes instead of
        ' rolling over into hours.
        Assert.Equal("03:05", LrcLibClient.FormatDuration(185.7))
        Assert.Equal("62:05", LrcLibClient.FormatDuration(3725))
    End Sub

    <Fact>
    Public Sub OnlineMenuSearchLoadsThePickedLyrics()
        Using myForm = StartWithSample(True)
            ' The LrcLib entry is found as the Online item whose Tag is an ILrcSearchPlugin.
            Dim myItem = myForm.mnuOnline.DropDownItems.OfType(Of ToolStripMenuItem).First(Function(i) TypeOf i.Tag Is LRCmaker.ILrcSearchPlugin)
            Dim sStatus As New List(Of String)
            ' Each pick records the prefilled title and artist, then searches an empty title, a
            ' title with no match and the real one, noting each status, and accepts the first
            ' result.
            Dim Pick = Sub(title As String)
                           WhenDialogShows(Function(f) f.Name = "frmLrcLibSearch",
                               Sub(f)
                                   Dim mySearch As Button = FindButton(f, "Search")
                                   sStatus.Add(f.Controls("txtTitle").Text & "|" & f.Controls("txtArtist").Text)
                                   f.Controls("txtArtist").Text = ""
                                   f.Controls("txtAlbum").Text = ""
                                   For Each sTry In {"", "zzz", title}
                                       f.Controls("txtTitle").Text = sTry
                                       mySearch.PerformClick()
                                       sStatus.Add(f.Controls("lblStatus").Text)
                                   Next
                                   CType(f.Controls("lvResults"), ListView).Items(0).Selected = True
                                   FindButton(f, "OK").PerformClick()
                               End Sub)
                           myItem.PerformClick()
                       End Sub

            Pick("Juniper")
            ' The search dialog is filled from the open file's title and artist.
            Assert.Equal("Tone Test|Test Artist", sStatus(0))
            Assert.StartsWith("LrcLib API error:", sStatus(1))
            Assert.Equal("No lyrics found.", sStatus(2))
            Assert.Equal(4, myForm.iGridLyrics.Rows.Count)
            Assert.True(myForm.bDirtyFile)
            Assert.Equal("Paper lanterns drifting past the corner store", Cell(myForm.iGridLyrics, 0, "text"))
            Assert.Equal("Paper Lanterns Over Juniper Street", myForm.lblMetaInfo.Text)

            Pick("Long Quiet")
            Assert.Equal(4, myForm.iGridLyrics.Rows.Count)
            ' 3670800 ms is 61:10.80, a synced line past the hour.
            Assert.Equal(3670800, CInt(Cell(myForm.iGridLyrics, 3, "starttime")))

            Pick("Lighthouse")
            ' A song with plain lyrics only fills the raw text and leaves the four timed rows from
            ' the previous pick in place.
            Assert.StartsWith("I wrote to the lighthouse every night", myForm.txtRaw.Text)
            Assert.Equal(4, myForm.iGridLyrics.Rows.Count)
            Assert.Contains("Loaded plain lyrics", myForm.txtHistory.Text)
        End Using
    End Sub
End Class
