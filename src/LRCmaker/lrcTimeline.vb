' Holds LRC header fields and lyric lines keyed by start time in seconds. ProcessLine sends each
' line either to a header field, chosen by its tag prefix, or through its first time tag into
' LyricsEvents. ClearMeta empties the header fields and the events.
Option Strict On

Imports System
Imports System.Text.RegularExpressions


Public Class lrcTimeline
    Private _Title As String
    Private _Artist As String
    Private _Album As String
    Private _Author As String
    Private _Version As String
    Private _lrcBy As String
    Private _Offset As String
    Private _Length As String

    ''' <summary>
    ''' Keys are seconds with fractions, such as 83.45, and are kept in ascending order.
    ''' </summary>
    Public LyricsEvents As SortedDictionary(Of Double, String) = New SortedDictionary(Of Double, String)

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
    Public Property LrcBy() As String
        Get
            Return _lrcBy
        End Get
        Set(value As String)
            _lrcBy = value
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
    ''' <summary>
    ''' "[ar:Name]" gives "Name"; any colons after the first stay in the value.
    ''' </summary>
    Private Function InterpretLine(ByVal line As String) As String
        Return line.Substring(line.IndexOf(":") + 1).TrimEnd("]"c)
    End Function

    ''' <summary>
    ''' Fields become empty strings rather than Nothing.
    ''' </summary>
    Public Sub ClearMeta()
        _Title = ""
        _Artist = ""
        _Album = ""
        _Author = ""
        _Version = ""
        _lrcBy = ""
        _Offset = ""
        _Length = ""
        LyricsEvents.Clear()
    End Sub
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
            _lrcBy = InterpretLine(line)
        ElseIf line.StartsWith("[re:") Then
            ' Both tags write LrcBy, so whichever comes later in the file is kept.
            _lrcBy = InterpretLine(line) 'make [re] as [by]
        ElseIf line.StartsWith("[ve:") Then
            _Version = InterpretLine(line)
        ElseIf line.StartsWith("[offset:") Then
            _Offset = InterpretLine(line)
        ElseIf line.StartsWith("[length:") Then
            _Length = InterpretLine(line)
        Else
            ' Only the first match is used, so "[00:12.00][01:30.00]Hello" is stored once at 12
            ' seconds with the untrimmed text "[01:30.00]Hello".
            Dim regexTime As New Regex("\[([0-9.:]*)\]+(.*)", RegexOptions.Compiled)
            Dim match As Match = regexTime.Match(line)

            ' "01:23.45" becomes "00:01:23.45", 83.45 seconds. A malformed or empty tag is skipped,
            ' and for a repeated time the first text wins, so the rest of the file still loads.
            Dim tsEventTime As TimeSpan
            If match.Success AndAlso TimeSpan.TryParse("00:" & match.Groups(1).Value, tsEventTime) Then
                ' convert from minutess and seconds to seconds only

                Dim dEventTime As Double = tsEventTime.TotalSeconds
                ' read text from match
                Dim sEventValue As String = match.Groups(2).ToString
                'add time, text to Dictionary
                If Not LyricsEvents.ContainsKey(dEventTime) Then LyricsEvents.Add(dEventTime, sEventValue)

            End If
        End If
    End Sub

End Class
