' Loads an LRC lyrics file: the constructor only records whether the path exists, and ParseFile
' reads the file line by line. Header tags such as title or artist fill fields, and every other
' line goes to RawLyricsLines. Each raw line is then peeled one leading time tag at a time, and
' every tag becomes a LyricsEvents entry keyed by milliseconds and a SubtitleListitem. Those items
' are sorted, numbered from 1 and closed at the next item's start, with the last one lasting 3000
' ms.
Option Strict On
Imports System.IO
Imports System.Text.RegularExpressions

Public Class lrcFile
    Private _FileInfo As FileInfo
    ''' <summary>
    ''' Set once by the constructor; ParseFile reads nothing while it is False, even if the file
    ''' appears later.
    ''' </summary>
    Private _Found As Boolean

    Private _Title As String
    Private _Artist As String
    Private _Album As String
    Private _Author As String
    Private _Version As String
    Private _Editor As String
    Private _Offset As String
    Private _Length As String
    Private _Language As String
    ''' <summary>
    ''' Keyed by start in milliseconds and kept in ascending order; for a repeated time the first
    ''' text stays.
    ''' </summary>
    Public LyricsEvents As SortedDictionary(Of Double, String) = New SortedDictionary(Of Double, String)
    ''' <summary>
    ''' 2022-5-27 new format only
    ''' </summary>
    Public LyricsEventCatalog As SubtitleCatalog
    ''' <summary>
    ''' Lines that matched no header tag, blank ones included, in file order.
    ''' </summary>
    Public RawLyricsLines As List(Of String)

    Private _Index As Integer
    ''' <summary>
    ''' Unanchored, so it matches at the first bracket of digits, dots and colons anywhere in the
    ''' text, including an empty one; group 1 is the time and group 2 the text after one or more
    ''' closing brackets.
    ''' </summary>
    Private ReadOnly regexTime As New Regex("\[([0-9.:]*)\]+(.*)", RegexOptions.Compiled)

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(value As String)
            _Title = value
        End Set
    End Property
    Public Property Artist() As String
        Get
            Return _Artist
        End Get
        Set(value As String)
            _Artist = value
        End Set
    End Property
    Public Property Album() As String
        Get
            Return _Album
        End Get
        Set(value As String)
            _Album = value
        End Set
    End Property
    Public Property Author() As String
        Get
            Return _Author
        End Get
        Set(value As String)
            _Author = value
        End Set
    End Property
    Public Property Editor() As String
        Get
            Return _Editor
        End Get
        Set(value As String)
            _Editor = value
        End Set
    End Property
    Public Property Offset() As String
        Get
            Return _Offset
        End Get
        Set(value As String)
            _Offset = value
        End Set
    End Property
    ''' <summary>
    ''' Any value set is turned into a string with CStr, so the getter always hands back a string.
    ''' </summary>
    Public Property Length() As Object
        Get
            Return _Length
        End Get
        Set(value As Object)
            _Length = CStr(value)
        End Set
    End Property
    Public Property Version() As String
        Get
            Return _Version
        End Get
        Set(value As String)
            _Version = value
        End Set
    End Property

    Public ReadOnly Property Path As String
        Get
            Return _FileInfo.FullName
        End Get
    End Property

    Public ReadOnly Property FileCreated As String
        Get
            Return _FileInfo.CreationTime.ToString("F")
        End Get
    End Property

    Public ReadOnly Property FileModified As String
        Get
            Return _FileInfo.LastWriteTime.ToString("F")
        End Get
    End Property

    ''' <summary>
    ''' Only checks existence; no content is read until ParseFile.
    ''' </summary>
    Public Sub New(ByVal sPath As String)
        _FileInfo = New FileInfo(sPath)
        If _FileInfo.Exists Then
            _Found = True
        Else
            _Found = False
        End If
    End Sub

    ''' <summary>
    ''' Strips tags in a loop, so "[00:12.00][01:30.00]Hello" becomes "Hello" after two passes.
    ''' </summary>
    Private Function ReadCleanText(input As String) As String
        While regexTime.IsMatch(input)
            Dim match = regexTime.Match(input)
            input = match.Groups(2).Value.Trim
        End While
        Return input      'Without TimeCode
    End Function

    Private Sub ReadRaw(input As String)
        ' Any exception below, such as TimeSpan.Parse rejecting the 75 seconds of "01:75.00", is
        ' caught and the tag adds nothing.
        Try
            Dim matchSync = regexTime.Match(input)
            If input.StartsWith("[") AndAlso matchSync.Success Then
                Dim cleanLine As String = input
                'handle standard LRC formats
                Dim timeStringComponents = matchSync.Groups(1).Value.Split(New Char() {":"c, "."c}, StringSplitOptions.RemoveEmptyEntries)
                ' Only mm:ss and mm:ss.ff shapes pass; "01:02:03.45" splits into four parts and is
                ' skipped.
                If (timeStringComponents.Length = 3 OrElse timeStringComponents.Length = 2) Then
                    Dim mn As Integer
                    Dim sc As Integer
                    ' These parses only check that minutes and seconds are whole numbers; the
                    ' value itself comes from TimeSpan.Parse below.
                    If (Integer.TryParse(timeStringComponents(0), mn) AndAlso Integer.TryParse(timeStringComponents(1), sc)) Then
                        Dim ms As Integer
                        If (timeStringComponents.Length = 3) Then
                            Integer.TryParse(timeStringComponents(2), ms)
                            ms *= 10                 '2017.3.21(v2.1.5)
                        End If
                        Dim matchTime As String = matchSync.Groups(1).ToString
                        ' Splitting hours off the minutes makes TimeSpan read mm:ss.ff, also past an
                        ' hour, e.g. "61:10.80" becomes "1:1:10.80", 3670800 ms; a tag without a
                        ' fraction gets ".00".
                        Dim timeWithHours = (mn \ 60) & ":" & (mn Mod 60) & matchTime.Substring(matchTime.IndexOf(":"c))
                        If (timeStringComponents.Length = 2) Then
                            timeWithHours &= ".00"
                        End If
                        ' A two-digit fraction reads as hundredths: "01:23.45" becomes
                        ' "0:1:23.45", which is 83450 ms.
                        Dim msStart As Double = TimeSpan.Parse(timeWithHours).TotalMilliseconds
                        Dim iMS As Long = CLng(msStart)
                        cleanLine = ReadCleanText(cleanLine)

                        ' The catalog below still gets an item for a repeated time, so it can hold
                        ' more entries than LyricsEvents.
                        If Not (LyricsEvents.ContainsKey(msStart)) Then
                            LyricsEvents.Add(msStart, cleanLine)
                        End If

                        ' Setting StartTimeMs through the initializer also seeds the trigger time
                        ' from a non-zero start.
                        Dim aEvent = New SubtitleListitem With {.StartTimeMs = iMS}
                        aEvent._Text = cleanLine
                        LyricsEventCatalog.Items.Add(aEvent)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' If the file was not found, the catalog and raw line list keep their earlier values, which
    ''' are Nothing on a first call.
    ''' </summary>
    Sub ParseFile()
        _Index = 0
        If _Found = True Then
            LyricsEvents.Clear()

            Me.LyricsEventCatalog = New SubtitleCatalog

            Me.RawLyricsLines = New List(Of String)
            Try
                'Reads whole file
                Dim strLine As String
                ' StreamReader reads as UTF-8 unless a byte order mark names another encoding; a
                ' read error returns early with no timed events built.
                Using objReader As New System.IO.StreamReader(_FileInfo.FullName)
                    strLine = objReader.ReadLine()
                    Do While Not strLine Is Nothing
                        ' Fills RawLyricsLines, which the tag pass below needs, so this loop must
                        ' come first.
                        ProcessLine(strLine)
                        strLine = objReader.ReadLine()
                    Loop
                End Using
            Catch ex As Exception
                Return
            End Try

            For Each rawLine In Me.RawLyricsLines
                ' Tags are handled one per pass: "[00:12.00][01:30.00]Hello" gives items at 12000
                ' and 90000 ms, both with text "Hello", and the loop stops at plain "Hello".
                While regexTime.IsMatch(rawLine)
                    ReadRaw(rawLine)
                    ' get the rest of the line
                    Dim match = regexTime.Match(rawLine)
                    rawLine = match.Groups(2).Value.Trim
                End While
            Next
            _Index = 0
            ' Sorting does not change the count, so taking it before the sort is enough.
            Dim eventsCount = LyricsEventCatalog.Items.Count
            ' Items are put in time order first, so each tag of a multi-tag line, e.g. a repeated
            ' chorus, takes its own place; each gets a 1-based index and ends where the next item
            ' starts.
            LyricsEventCatalog.Items = LyricsEventCatalog.Items.OrderBy(Function(li) li.StartTimeMs).ToList()
            For i = 0 To eventsCount - 1
                _Index += 1
                LyricsEventCatalog.Items(i)._Index = Me._Index
                If i < eventsCount - 1 Then
                    ' With starts of 12000 and 90000, the first item ends at 90000; the setter
                    ' also refreshes its stored length, since its start is already set.
                    LyricsEventCatalog.Items(i).EndTimeMs = LyricsEventCatalog.Items(i + 1).StartTimeMs
                End If
            Next


            If eventsCount > 0 Then
                With LyricsEventCatalog.Items(eventsCount - 1)
                    ' The last line has no next start, so it gets a fixed 3000 ms.
                    .EndTimeMs = .StartTimeMs + 3000
                End With
            End If


        End If
    End Sub

    ''' <summary>
    ''' Keeps everything after the first colon, so "[ti:a:b]" gives "a:b"; only closing brackets at
    ''' the end are trimmed.
    ''' </summary>
    Private Function InterpretLine(ByVal line As String) As String
        Return line.Substring(line.IndexOf(":") + 1).TrimEnd("]"c)
    End Function

    ''' <summary>
    ''' Prefixes are case-sensitive and must open the line; "[by:" and "[re:" share Editor, so the
    ''' later one in the file wins.
    ''' </summary>
    Private Sub ProcessLine(ByVal line As String)
        If line.StartsWith("[ti:") Then
            _Title = InterpretLine(line)
        ElseIf line.StartsWith("[ar:") Then
            _Artist = InterpretLine(line)
        ElseIf line.StartsWith("[al:") Then
            _Album = InterpretLine(line)
        ElseIf line.StartsWith("[au:") Then
            _Author = InterpretLine(line)
        ElseIf line.StartsWith("[by:") Then
            _Editor = InterpretLine(line)
        ElseIf line.StartsWith("[re:") Then
            _Editor = InterpretLine(line) '2022-10-16
        ElseIf line.StartsWith("[ve:") Then
            _Version = InterpretLine(line)
        ElseIf line.StartsWith("[offset:") Then
            _Offset = InterpretLine(line)
        ElseIf line.StartsWith("[length:") Then
            _Length = InterpretLine(line)
        Else
            Me.RawLyricsLines.Add(line)
        End If
    End Sub

End Class
