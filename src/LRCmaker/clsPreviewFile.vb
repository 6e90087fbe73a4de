''' <summary>
''' Given the path of an audio file (.mp3, .m4a or .flac, matched case-insensitively) or of an .lrc
''' lyrics file, the constructor derives the partner file's path by swapping the extension and
''' records whether each file exists on disk. For an .lrc target the audio extensions are tried in
''' that order and the first existing one is kept; if none exists, AudioPath stays at the .flac
''' variant and its found flag is false. Any other extension leaves both paths empty. The found
''' flags are set only in the constructor, so later assigning LyricsPath or AudioPath does not
''' update them.
''' </summary>
Public Class clsPreviewFile
    Private _LyricsFullPath As String = ""
    Private _LyricsFound As Boolean = False
    Private _AudioFullPath As String = ""
    Private _AudioFound As Boolean = False
    Sub New(target As String)
        Dim lowerTarget As String = target.ToLower
        If lowerTarget.EndsWith(".mp3") OrElse lowerTarget.EndsWith(".m4a") OrElse lowerTarget.EndsWith(".flac") Then
            _AudioFullPath = target
            _LyricsFullPath = ChangeExt(target, "lrc")
            _AudioFound = CheckFile(_AudioFullPath)
            _LyricsFound = CheckFile(_LyricsFullPath)
        ElseIf lowerTarget.EndsWith(".lrc") Then
            _LyricsFullPath = target
            Dim ExtensionList = {".mp3", ".m4a", ".flac"}
            _AudioFound = False
            For Each Ext In ExtensionList
                _AudioFullPath = ChangeExt(target, Ext.TrimStart("."c))
                If CheckFile(_AudioFullPath) Then
                    _AudioFound = True
                    Exit For
                End If
            Next
            _LyricsFound = CheckFile(_LyricsFullPath)
        Else
            _LyricsFullPath = ""
            _LyricsFound = False
            _AudioFullPath = ""
            _AudioFound = False
        End If
    End Sub
    Private Function CheckFile(path As String) As Boolean
        If IO.File.Exists(path) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function ChangeExt(path As String, newExt As String) As String
        Return IO.Path.ChangeExtension(path, newExt)
    End Function
    Public Property LyricsPath As String
        Get
            Return _LyricsFullPath
        End Get
        Set(value As String)
            _LyricsFullPath = value
        End Set
    End Property
    Public Property AudioPath As String
        Get
            Return _AudioFullPath
        End Get
        Set(value As String)
            _AudioFullPath = value
        End Set
    End Property
End Class
