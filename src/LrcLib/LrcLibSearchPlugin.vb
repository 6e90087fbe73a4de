Imports LRCmaker

''' <summary>
''' The LrcLib search as a module of the program's Online menu.
''' </summary>
Public Class LrcLibSearchPlugin
    Implements ILrcSearchPlugin

    ''' <summary>
    ''' _MediaPath is stored by SetContext, and it is never read in this class.
    ''' </summary>
    Private _MediaPath As String
    ''' <summary>
    ''' SetContext fills these fields, and ShowSearchDialog copies title, artist and album into the
    ''' dialog's boxes, so SetContext has to run first for the search to open prefilled.
    ''' </summary>
    Private _Title As String
    Private _Artist As String
    Private _Album As String
    ''' <summary>
    ''' This is set only when the dialog closes with OK, and it becomes Nothing if OK came without a
    ''' selected row. A cancelled dialog leaves the earlier pick in place, so the Selected
    ''' properties keep returning it.
    ''' </summary>
    Private _Selected As LrcLibSearchResult

    Public ReadOnly Property MenuText As String Implements ILrcSearchPlugin.MenuText
        Get
            Return "Search Lyrics on LrcLib..."
        End Get
    End Property

    Public Sub SetContext(mediaPath As String, title As String, artist As String, album As String) Implements ILrcSearchPlugin.SetContext
        _MediaPath = mediaPath
        _Title = title
        _Artist = artist
        _Album = album
    End Sub

    Public Function ShowSearchDialog(owner As IWin32Window) As DialogResult Implements ILrcSearchPlugin.ShowSearchDialog
        Using myDialog As New frmLrcLibSearch
            myDialog.txtTitle.Text = _Title
            myDialog.txtArtist.Text = _Artist
            myDialog.txtAlbum.Text = _Album
            Dim myResult As DialogResult = myDialog.ShowDialog(owner)
            ' SelectedResult reads the pick from the dialog's list view, so it has to be read
            ' here, before End Using disposes the dialog.
            If myResult = DialogResult.OK Then _Selected = myDialog.SelectedResult
            Return myResult
        End Using
    End Function

    ''' <summary>
    ''' Each Selected property gives Nothing until an OK close has stored a result, through the ?.
    ''' on _Selected.
    ''' </summary>
    Public ReadOnly Property SelectedTrackTitle As String Implements ILrcSearchPlugin.SelectedTrackTitle
        Get
            Return _Selected?.Name
        End Get
    End Property

    Public ReadOnly Property SelectedTrackArtist As String Implements ILrcSearchPlugin.SelectedTrackArtist
        Get
            Return _Selected?.ArtistName
        End Get
    End Property

    Public ReadOnly Property SelectedTrackAlbum As String Implements ILrcSearchPlugin.SelectedTrackAlbum
        Get
            Return _Selected?.AlbumName
        End Get
    End Property

    Public ReadOnly Property SelectedSyncedLyrics As String Implements ILrcSearchPlugin.SelectedSyncedLyrics
        Get
            Return _Selected?.SyncedLyrics
        End Get
    End Property

    Public ReadOnly Property SelectedPlainLyrics As String Implements ILrcSearchPlugin.SelectedPlainLyrics
        Get
            Return _Selected?.PlainLyrics
        End Get
    End Property
End Class
