''' <summary>
''' Searches LrcLib for the title, artist and album given, and lets the user pick a result.
''' </summary>
Public Class frmLrcLibSearch
    ''' <summary>
    ''' The row's Tag holds the result object that btSearch_Click stored for it. With no row
    ''' selected this gives Nothing, and the plugin then keeps Nothing as its pick.
    ''' </summary>
    Public ReadOnly Property SelectedResult As LrcLibSearchResult
        Get
            If lvResults.SelectedItems.Count = 0 Then Return Nothing
            Return CType(lvResults.SelectedItems(0).Tag, LrcLibSearchResult)
        End Get
    End Property

    Private Sub btSearch_Click(sender As Object, e As EventArgs) Handles btSearch.Click
        lvResults.Items.Clear()
        Dim myResults As List(Of LrcLibSearchResult)
        ' The search runs on the UI thread, so the form waits for the reply. On any exception the
        ' list stays empty and the status label shows only the message.
        Try
            myResults = LrcLibClient.Search(txtTitle.Text, txtArtist.Text, txtAlbum.Text)
        Catch ex As Exception
            lblStatus.Text = ex.Message
            Exit Sub
        End Try
        For Each myResult In myResults
            Dim myItem As New ListViewItem({myResult.Name, myResult.ArtistName, myResult.AlbumName, myResult.DurationFormatted, myResult.LyricsType})
            myItem.Tag = myResult
            lvResults.Items.Add(myItem)
        Next
        lblStatus.Text = If(myResults.Count = 0, "No lyrics found.", myResults.Count & " result(s).")
    End Sub

    Private Sub lvResults_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvResults.SelectedIndexChanged
        ' OK can be clicked only while a row is selected.
        btOK.Enabled = lvResults.SelectedItems.Count > 0
    End Sub
End Class
