' Stand-in for AudioGenie4, a Windows tag-reading DLL: the calls the program makes, handed on to
' TagLibSharp.
Public NotInheritable Class AudioGenie4
    Private Shared _Tag As TagLib.Tag

    Public Shared Sub AUDIOAnalyzeFile(FileName As String)
        _Tag = Nothing
        Using f = TagLib.File.Create(FileName)
            _Tag = f.Tag
        End Using
    End Sub

    Public Shared ReadOnly Property AUDIOTitle As String
        Get
            Return If(_Tag?.Title, "")
        End Get
    End Property

    Public Shared ReadOnly Property AUDIOArtist As String
        Get
            Return If(_Tag?.FirstPerformer, "")
        End Get
    End Property

    Public Shared ReadOnly Property AUDIOAlbum As String
        Get
            Return If(_Tag?.Album, "")
        End Get
    End Property
End Class
