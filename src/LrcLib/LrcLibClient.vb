' Queries the LrcLib lyrics service for tracks matching a title, artist and album, and turns the
' JSON reply into a list of result objects. Search builds the query URL from ApiBase, sends one
' GET request and maps each array element to an LrcLibSearchResult. Network failures come back as
' a wrapped exception. The result class derives a lyrics-type label and an MM:SS duration from its
' fields, and the duration text comes from the client's shared formatter.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Web.Script.Serialization
Imports System.Net
Imports System.IO

''' <summary>
''' LrcLib API Client - Search for lyrics and get suggestions
''' https://lrclib.net
''' </summary>
Public Class LrcLibClient
    Private Const API_BASE As String = "https://lrclib.net"
    ''' <summary>
    ''' Sent as the User-Agent header on every search request.
    ''' </summary>
    Private Const USER_AGENT As String = "LrcMaker/1.0 (https://lrcmaker.example/LrcMaker)"

    ''' <summary>
    ''' The service's address; the environment variable LRCLIB_API_BASE, when set, replaces it,
    ''' for instance with a stand-in server on this machine.
    ''' </summary>
    Private Shared Function ApiBase() As String
        Dim sBase As String = Environment.GetEnvironmentVariable("LRCLIB_API_BASE")
        ' The trailing slash is trimmed because Search appends "/api/search" itself, so a
        ' configured base ending in "/" would otherwise produce a double slash.
        Return If(String.IsNullOrEmpty(sBase), API_BASE, sBase.TrimEnd("/"c))
    End Function

    ''' <summary>
    ''' Search for lyrics on LrcLib
    ''' </summary>
    ''' <param name="title">Track title</param>
    ''' <param name="artistName">Artist name</param>
    ''' <param name="albumName">Album name</param>
    ''' <returns>List of search results</returns>
    Public Shared Function Search(title As String, artistName As String, albumName As String) As List(Of LrcLibSearchResult)
        Dim results As New List(Of LrcLibSearchResult)

        Try
            ' Build URL with query parameters
            Dim urlBuilder As New StringBuilder()
            urlBuilder.Append($"{ApiBase()}/api/search?")
            ' A Nothing argument becomes an empty parameter, and escaping keeps spaces, ampersands
            ' and other reserved characters in titles from breaking the query string.
            urlBuilder.Append($"track_name={Uri.EscapeDataString(If(title, String.Empty))}")
            urlBuilder.Append($"&artist_name={Uri.EscapeDataString(If(artistName, String.Empty))}")
            urlBuilder.Append($"&album_name={Uri.EscapeDataString(If(albumName, String.Empty))}")

            Dim request As HttpWebRequest = CType(WebRequest.Create(urlBuilder.ToString()), HttpWebRequest)
            request.Method = "GET"
            request.UserAgent = USER_AGENT
            ' The timeout is in milliseconds, so this is 15 seconds.
            request.Timeout = 15000
            request.Accept = "application/json"

            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Dim responseText As String = reader.ReadToEnd()
                    Dim serializer As New JavaScriptSerializer()
                    ' The serializer's default length limit is raised so that large replies with
                    ' full lyrics text don't fail to deserialize.
                    serializer.MaxJsonLength = Integer.MaxValue
                    ' The body must be a top-level JSON array. A parse failure is not a
                    ' WebException, so it propagates unwrapped.
                    Dim jsonArray As List(Of Dictionary(Of String, Object)) = serializer.Deserialize(Of List(Of Dictionary(Of String, Object)))(responseText)

                    ' A literal "null" body deserializes to Nothing, which leaves the returned
                    ' list empty.
                    If jsonArray IsNot Nothing Then
                        For Each item In jsonArray
                            Dim SearchResult As New LrcLibSearchResult()
                            ' Each missing key falls back to a default, so partial records still
                            ' produce a result.
                            SearchResult.Id = If(item.ContainsKey("id"), item("id"), 0)
                            SearchResult.Name = If(item.ContainsKey("name"), item("name"), String.Empty)
                            SearchResult.ArtistName = If(item.ContainsKey("artistName"), item("artistName"), String.Empty)
                            SearchResult.AlbumName = If(item.ContainsKey("albumName"), item("albumName"), String.Empty)
                            ' CDbl turns the serializer's integer or decimal number into a Double,
                            ' and a missing or null duration becomes 0.
                            SearchResult.Duration = If(item.ContainsKey("duration") AndAlso item("duration") IsNot Nothing, CDbl(item("duration")), 0)
                            SearchResult.Instrumental = If(item.ContainsKey("instrumental"), item("instrumental"), False)
                            ' Null lyrics become empty strings, so LyricsType can treat "absent"
                            ' and "empty" the same way.
                            SearchResult.PlainLyrics = If(item.ContainsKey("plainLyrics") AndAlso item("plainLyrics") IsNot Nothing, item("plainLyrics"), String.Empty)
                            SearchResult.SyncedLyrics = If(item.ContainsKey("syncedLyrics") AndAlso item("syncedLyrics") IsNot Nothing, item("syncedLyrics"), String.Empty)
                            results.Add(SearchResult)
                        Next
                    End If
                End Using
            End Using
        Catch ex As WebException
            ' GetResponse also throws WebException for non-success HTTP statuses, so those arrive
            ' here as well; the original exception is kept as the inner exception.
            Throw New Exception($"LrcLib API error: {ex.Message}", ex)
        End Try

        Return results
    End Function

    ''' <summary>
    ''' Format duration in seconds to MM:SS format
    ''' </summary>
    Public Shared Function FormatDuration(seconds As Double) As String
        Dim ts As TimeSpan = TimeSpan.FromSeconds(seconds)
        ' Flooring TotalMinutes lets minutes run past 59: 3725.4 seconds gives 62 minutes and 5
        ' seconds, shown as "62:05".
        Return $"{CInt(Math.Floor(ts.TotalMinutes)):D2}:{ts.Seconds:D2}"
    End Function
End Class

''' <summary>
''' Represents a search result from LrcLib API
''' </summary>
Public Class LrcLibSearchResult
    Public Property Id As Integer
    Public Property Name As String
    Public Property ArtistName As String
    Public Property AlbumName As String
    Public Property Duration As Double ' in seconds
    Public Property Instrumental As Boolean
    Public Property PlainLyrics As String
    Public Property SyncedLyrics As String

    ''' <summary>
    ''' Gets the lyrics type: "Synced", "Plain", "Instrumental" or "None"
    ''' </summary>
    Public ReadOnly Property LyricsType As String
        Get
            ' Synced lyrics take precedence over plain ones, and the instrumental flag only counts
            ' when neither kind of text is present.
            If Not String.IsNullOrEmpty(SyncedLyrics) Then
                Return "Synced"
            ElseIf Not String.IsNullOrEmpty(PlainLyrics) Then
                Return "Plain"
            ElseIf Instrumental Then
                Return "Instrumental"
            Else
                Return "None"
            End If
        End Get
    End Property

    ''' <summary>
    ''' Formatted duration string (MM:SS)
    ''' </summary>
    Public ReadOnly Property DurationFormatted As String
        Get
            ' Uses the same shared formatter as the client, so durations display identically
            ' everywhere.
            Return LrcLibClient.FormatDuration(Duration)
        End Get
    End Property
End Class
