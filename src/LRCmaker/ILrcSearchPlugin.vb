''' <summary>
''' A lyrics search module: frmMain.LoadSearchPlugins creates each public class that implements
''' this from the DLLs in the "search" folder and lists it under the Online menu.
''' </summary>
Public Interface ILrcSearchPlugin
    ReadOnly Property MenuText As String
    Sub SetContext(mediaPath As String, title As String, artist As String, album As String)
    Function ShowSearchDialog(owner As IWin32Window) As DialogResult
    ReadOnly Property SelectedTrackTitle As String
    ReadOnly Property SelectedTrackArtist As String
    ReadOnly Property SelectedTrackAlbum As String
    ReadOnly Property SelectedSyncedLyrics As String
    ReadOnly Property SelectedPlainLyrics As String
End Interface
