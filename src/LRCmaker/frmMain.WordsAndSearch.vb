' Handles edits made in the word-timing grid and pushes them into the lyrics grid, the lyrics
' catalog, the waveform and the start/end text boxes. It also builds word-by-word highlight
' strings for the enhanced lyric preview. Search plugins are loaded from a "search" folder into
' the Online menu, and their results are applied as metadata, synced lyrics or plain lyrics. Word
' timings live in _WordTimestamps, keyed by 0-based line index. Any word edit sets
' _EnhancedPreviewLineIndex to -1, so the next DoApplyEnhancedPreview call rebuilds its cached
' states. Loading a catalog through DoShowCatalog clears all word timings and leaves enhanced
' mode.
Imports System.IO
Imports System.Text

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are declared WithEvents so that the Handles clauses on the raw-text context menu
    ''' handlers below bind to these items.
    ''' </summary>
    Private WithEvents mnuRawPaste As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents mnuRawPastePlain As System.Windows.Forms.ToolStripMenuItem

    ' Handle in-place word timestamp edits from iGridWords
    Private Sub iGridWords_AfterCommitEdit(sender As Object, e As TenTec.Windows.iGridLib.iGAfterCommitEditEventArgs) Handles iGridWords.AfterCommitEdit
        ' The row and the column key decide what was edited. Only the Word, WordStart and WordEnd
        ' columns are acted on; edits to any other column are ignored.
        Dim r As TenTec.Windows.iGridLib.iGRow = iGridWords.Rows(e.RowIndex)
        Dim colKey As String = iGridWords.Cols(e.ColIndex).Key

        If colKey = "WordStart" OrElse colKey = "WordEnd" OrElse colKey = "Word" Then
            Dim indexParts() As String = r.Cells("WordIndex").Value.ToString().Split("-"c)
            Dim lineIdx As Integer, wordIdx As Integer
            If indexParts.Length = 2 AndAlso Integer.TryParse(indexParts(0), lineIdx) AndAlso Integer.TryParse(indexParts(1), wordIdx) Then
                Dim lineIdx0 As Integer = lineIdx - 1
                Dim wordIdx0 As Integer = wordIdx - 1

                ' wordIdx0 = -1 means the LRC line itself (bold parent row)
                ' wordIdx0 >= 0 means an individual word row
                ' _WordTimestamps is keyed by 0-based index

                If wordIdx0 = -1 Then
                    ' Edited the LRC timestamp — find the lyrics row and sync
                    If colKey = "WordStart" Then
                        ' The typed text is parsed to milliseconds and written to the matching
                        ' lyrics row, the catalog and, if that row is current, the start text box.
                        ' A Word edit on a line row matches neither branch and changes nothing.
                        Dim newTimeMS As Integer = modCommon.ParseLrcTimeInput(Convert.ToString(r.Cells(e.ColIndex).Value))
                        Dim lyricRow As TenTec.Windows.iGridLib.iGRow = Nothing
                        ' This is a linear search for the lyrics row whose 1-based Index equals
                        ' this line. If none matches, only the word-grid cell is reformatted
                        ' below.
                        For Each li As TenTec.Windows.iGridLib.iGRow In iGridLyrics.Rows
                            If CInt(li.Cells("Index").Value) - 1 = lineIdx0 Then
                                lyricRow = li
                                Exit For
                            End If
                        Next
                        If lyricRow IsNot Nothing Then
                            lyricRow.Cells("starttime").Value = newTimeMS
                            lyricRow.Cells("time").Value = modCommon.FormatLrcTime(newTimeMS)
                            ' The catalog item is addressed by the same 0-based line index. The
                            ' count check skips the update when the catalog is shorter than the
                            ' grid.
                            If lineIdx0 < _LyricsCatalog.Items.Count Then _LyricsCatalog.Items(lineIdx0).StartTimeMs = newTimeMS
                            If iGridLyrics.CurRow IsNot Nothing AndAlso iGridLyrics.CurRow.Index = lyricRow.Index Then
                                txtTimeStart.Text = modCommon.FormatLrcTime(newTimeMS)
                            End If
                        End If
                        ' The cell is rewritten in canonical LRC form, so whatever the user typed
                        ' is normalised. A time of 0 or less shows as blank.
                        r.Cells(e.ColIndex).Value = If(newTimeMS > 0, modCommon.FormatLrcTime(newTimeMS), "")
                        ' The waveform is refreshed only after the grid and catalog hold the new
                        ' value. The file is then marked dirty, and Exit Sub keeps control out of
                        ' the word-row branch.
                        SyncWaveformLyrics()
                        bDirtyFile = True
                        Me.Text = MyCaption()
                        Exit Sub
                    ElseIf colKey = "WordEnd" Then
                        Dim newEndTime As Integer = modCommon.ParseLrcTimeInput(Convert.ToString(r.Cells(e.ColIndex).Value))
                        Dim lyricRow As TenTec.Windows.iGridLib.iGRow = Nothing
                        For Each li As TenTec.Windows.iGridLib.iGRow In iGridLyrics.Rows
                            If CInt(li.Cells("Index").Value) - 1 = lineIdx0 Then
                                lyricRow = li
                                Exit For
                            End If
                        Next
                        If lyricRow IsNot Nothing Then
                            lyricRow.Cells("endtime").Value = newEndTime
                            lyricRow.Cells("FormattedEndTime").Value = modCommon.FormatLrcTime(newEndTime)
                            ' Duration is recomputed from the row's starttime cell. For example,
                            ' start 12000 and end 15500 give 3500 ms, shown as "3.500".
                            lyricRow.Cells("duration").Value = newEndTime - CInt(lyricRow.Cells("starttime").Value)
                            lyricRow.Cells("FormattedDuration").Value = ((newEndTime - CInt(lyricRow.Cells("starttime").Value)) / 1000).ToString("0.000")
                            If lineIdx0 < _LyricsCatalog.Items.Count Then _LyricsCatalog.Items(lineIdx0).EndTimeMs = newEndTime
                            If iGridLyrics.CurRow IsNot Nothing AndAlso iGridLyrics.CurRow.Index = lyricRow.Index Then
                                ' Unlike the other edits, the end text box is left blank when the
                                ' new end time is 0 or less.
                                txtTimeEnd.Text = If(newEndTime > 0, modCommon.FormatLrcTime(newEndTime), "")
                            End If
                        End If
                        r.Cells(e.ColIndex).Value = If(newEndTime > 0, modCommon.FormatLrcTime(newEndTime), "")
                        SyncWaveformLyrics()
                        bDirtyFile = True
                        Me.Text = MyCaption()
                        Exit Sub
                    End If

                ElseIf wordIdx0 >= 0 AndAlso _WordTimestamps.ContainsKey(lineIdx0) Then
                    ' Edited an individual word row
                    Dim words As List(Of WordTimestamp) = _WordTimestamps(lineIdx0)
                    ' A word index past the end of the line's list is ignored, and the file is not
                    ' marked dirty.
                    If wordIdx0 < words.Count Then
                        Dim w As WordTimestamp = words(wordIdx0)
                        If colKey = "Word" Then
                            ' A text change records no history entry, unlike the time edits below.
                            w.Word = Convert.ToString(r.Cells(e.ColIndex).Value)
                        ElseIf colKey = "WordStart" Then
                            ' Changing a word's start time does not move the line's start time,
                            ' even for the first word.
                            Dim newTimeMS As Integer = modCommon.ParseLrcTimeInput(Convert.ToString(r.Cells(e.ColIndex).Value))
                            w.StartTimeMs = newTimeMS
                            r.Cells(e.ColIndex).Value = If(newTimeMS > 0, modCommon.FormatLrcTime(newTimeMS), "")
                            AddHistory("Changed start time for word: " & w.Word)
                        ElseIf colKey = "WordEnd" Then
                            Dim newEndTime As Integer = modCommon.ParseLrcTimeInput(Convert.ToString(r.Cells(e.ColIndex).Value))
                            w.EndTimeMs = newEndTime
                            r.Cells(e.ColIndex).Value = If(newEndTime > 0, modCommon.FormatLrcTime(newEndTime), "")
                            AddHistory("Changed end time for word: " & w.Word)
                            ' If this is the last word, update the lyrics-level end time too
                            If wordIdx0 = words.Count - 1 Then
                                ' Only the last word's end time carries over to the line's end
                                ' time, duration, catalog item and end text box.
                                Dim lyricRow As TenTec.Windows.iGridLib.iGRow = Nothing
                                For Each li As TenTec.Windows.iGridLib.iGRow In iGridLyrics.Rows
                                    If CInt(li.Cells("Index").Value) - 1 = lineIdx0 Then
                                        lyricRow = li
                                        Exit For
                                    End If
                                Next
                                If lyricRow IsNot Nothing Then
                                    lyricRow.Cells("endtime").Value = newEndTime
                                    lyricRow.Cells("FormattedEndTime").Value = modCommon.FormatLrcTime(newEndTime)
                                    lyricRow.Cells("duration").Value = newEndTime - CInt(lyricRow.Cells("starttime").Value)
                                    lyricRow.Cells("FormattedDuration").Value = ((newEndTime - CInt(lyricRow.Cells("starttime").Value)) / 1000).ToString("0.000")
                                    If lineIdx0 < _LyricsCatalog.Items.Count Then _LyricsCatalog.Items(lineIdx0).EndTimeMs = newEndTime
                                    ' In this branch the waveform is refreshed only when the
                                    ' lyrics row is found, and only after the row and catalog are
                                    ' updated.
                                    SyncWaveformLyrics()
                                    If iGridLyrics.CurRow IsNot Nothing AndAlso iGridLyrics.CurRow.Index = lyricRow.Index Then
                                        txtTimeEnd.Text = modCommon.FormatLrcTime(newEndTime)
                                    End If
                                End If
                            End If
                        End If
                        ' The preview's highlight states are built again from the edited words.
                        _EnhancedPreviewLineIndex = -1
                        ' Every accepted word-row edit marks the file dirty, including text-only
                        ' edits.
                        bDirtyFile = True
                        Me.Text = MyCaption()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Renders the enhanced preview for the selected lyrics row, not for the line at the playback
    ''' position. It is called with the playback time in ms and does nothing outside enhanced mode,
    ''' with no selection, or when the line has no word timings.
    ''' </summary>
    Private Sub DoApplyEnhancedPreview(currentMs As Integer)
        ' Build enhanced preview text with word-by-word highlighting
        If Not _IsEnhancedMode Then Exit Sub
        If iGridLyrics.SelectedRows.Count = 0 Then Exit Sub

        ' Only the first selected row is used.
        Dim row As TenTec.Windows.iGridLib.iGRow = iGridLyrics.SelectedRows(0)
        Dim lyricsIndex As Integer = CInt(row.Cells("Index").Value)
        Dim lineIndex As Integer = lyricsIndex - 1

        If Not _WordTimestamps.ContainsKey(lineIndex) Then Exit Sub

        ' Build pre-computed states if this is a new line (not in hot path)
        If lineIndex <> _EnhancedPreviewLineIndex Then
            ' States are rebuilt only when the line changes, which keeps per-tick calls cheap.
            ' Clearing _LastEnhancedPreview makes sure the new line is drawn even if its text
            ' matches the previous one.
            BuildEnhancedPreviewStates(lineIndex)
            _EnhancedPreviewLineIndex = lineIndex
            _LastEnhancedPreview = ""
        End If

        ' Find the appropriate state based on timing
        ' Add 50ms grace period for word transitions so words highlight slightly earlier
        Dim targetMs As Integer = currentMs + 50
        ' An empty string also serves as the "no state matched" marker checked below.
        Dim sNewPreview As String = ""

        ' Iterate backwards to find the last state where targetMs >= stateTimeMs
        For i = _EnhancedPreviewStates.Count - 1 To 0 Step -1
            ' States are stored in word order, so scanning backwards finds the latest state whose
            ' key is not above the target. With keys 0, 1000 and 2500 and currentMs 2460, the
            ' target is 2510, which picks the 2500 state.
            If targetMs >= _EnhancedPreviewStates(i).Key Then
                sNewPreview = _EnhancedPreviewStates(i).Value
                Exit For
            End If
        Next

        ' Fallback: if no state matches, use first state
        If sNewPreview.Length = 0 AndAlso _EnhancedPreviewStates.Count > 0 Then
            ' The fallback applies when the target falls below every key, which can only happen
            ' before the 0 state, i.e. currentMs below -50.
            sNewPreview = _EnhancedPreviewStates(0).Value
        End If

        ' The control is assigned only when the text changes, which avoids redrawing on every
        ' tick, and layout is suspended around the change.
        If sNewPreview <> _LastEnhancedPreview Then
            pnlLyricPreview.SuspendLayout()
            ultraLyricPreview.Value = sNewPreview
            pnlLyricPreview.ResumeLayout()
            _LastEnhancedPreview = sNewPreview
        End If
    End Sub

    ''' <summary>
    ''' Builds a list of (start ms, markup) pairs. The first pair is plain text at key 0; each word
    ''' with a start above 0 then adds a pair in which words 0 through that word are wrapped in a
    ''' colored span. For "Hello" at 1200 and "world" at 1800 this gives (0, "Hello world"), (1200,
    ''' Hello colored) and (1800, both colored). A word with start 0 gets no state of its own and is
    ''' colored only when a later word's state applies.
    ''' </summary>
    Private Sub BuildEnhancedPreviewStates(lineIndex As Integer)
        ' Pre-compute highlighting states for a line (called once, not every tick)
        ' Each state represents a transition point in highlighting
        _EnhancedPreviewStates.Clear()

        If _WordTimestamps.ContainsKey(lineIndex) Then
            ' Word highlight color depends on the preview color mode
            Dim wordColor As String = sPreviewColorLightWord
            ' Mode 2 selects the dark color and mode 3 the custom color; any other mode keeps the
            ' light default.
            Select Case iPreviewColorMode
                Case 2 ' Dark
                    wordColor = sPreviewColorDarkWord
                Case 3 ' Custom
                    wordColor = sPreviewColorCustomWord
            End Select

            Dim words As List(Of WordTimestamp) = _WordTimestamps(lineIndex)

            ' First state: plain text, no highlighting
            Dim noHighlight As String = ""
            For i = 0 To words.Count - 1
                noHighlight &= words(i).Word
                ' A space is added between words but not after the last word, and not when the
                ' word already ends with a space. The highlighted states below use the same rule
                ' so that both layouts line up.
                If i < words.Count - 1 AndAlso Not words(i).Word.EndsWith(" ") Then
                    noHighlight &= " "
                End If
            Next
            _EnhancedPreviewStates.Add(New KeyValuePair(Of Integer, String)(0, noHighlight))

            ' Subsequent states: progressive highlighting as each word becomes active
            For i = 0 To words.Count - 1
                Dim w = words(i)
                If w.StartTimeMs > 0 Then
                    ' Build full string with highlighting up to and including this word position i
                    Dim highlighted As String = ""
                    For j = 0 To words.Count - 1
                        If j <= i Then
                            ' Words from start up to and including current word: apply color
                            highlighted &= $"<span style=""color:{wordColor};"">{words(j).Word}</span>"
                        Else
                            ' Remaining words after current position: no highlight
                            highlighted &= words(j).Word
                        End If
                        ' Add space between words
                        If j < words.Count - 1 AndAlso Not words(j).Word.EndsWith(" ") Then
                            highlighted &= " "
                        End If
                    Next

                    ' Keys are added in word order, not sorted by time. DoApplyEnhancedPreview's
                    ' backward scan returns the last-added state whose key is at or below the
                    ' target.
                    _EnhancedPreviewStates.Add(New KeyValuePair(Of Integer, String)(CInt(w.StartTimeMs), highlighted))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' When called from a non-UI thread, the call re-enters itself through Invoke on the text box's
    ''' thread. Otherwise it appends a "[HH:mm:ss] message" line and scrolls to the end.
    ''' </summary>
    Private Sub AddHistory(msg As String)
        If txtHistory.InvokeRequired Then
            txtHistory.Invoke(CType(AddressOf AddHistory, Action(Of String)), msg)
        Else
            Dim timestamp = DateTime.Now.ToString("HH:mm:ss")
            txtHistory.AppendText($"[{timestamp}] {msg}" & vbCrLf)
            txtHistory.ScrollToCaret()
        End If
    End Sub

    ''' <summary>
    ''' The label shows only the title. The tooltip lists each non-empty field on its own line, and
    ''' TrimEnd drops the trailing newline, so it is empty when all three fields are empty.
    ''' </summary>
    Private Sub UpdateMetaLabel(title As String, artist As String, album As String)
        ' Compact label: just show Title (or empty)
        lblMetaInfo.Text = If(String.IsNullOrEmpty(title), "", title)

        ' Build tooltip with full info
        Dim tipBuilder As New StringBuilder()
        If Not String.IsNullOrEmpty(title) Then tipBuilder.AppendLine("Title: " & title)
        If Not String.IsNullOrEmpty(artist) Then tipBuilder.AppendLine("Artist: " & artist)
        If Not String.IsNullOrEmpty(album) Then tipBuilder.AppendLine("Album: " & album)
        MetaToolTip.SetToolTip(lblMetaInfo, tipBuilder.ToString.TrimEnd())
    End Sub

    ''' <summary>
    ''' The plugin instance comes from the menu item's Tag, which LoadSearchPlugins sets. Metadata
    ''' is read from the selected media file's tags, and any empty field falls back to the
    ''' timeline's value.
    ''' </summary>
    Private Sub OnSearchPluginClick(sender As Object, e As EventArgs)
        Dim plugin As ILrcSearchPlugin = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, ILrcSearchPlugin)
        Dim sTitle As String = ""
        Dim sArtist As String = ""
        Dim sAlbum As String = ""
        If Not String.IsNullOrEmpty(sSelectedMediaTarget) AndAlso File.Exists(sSelectedMediaTarget) Then
            Try
                ' Analysis errors are swallowed, so the timeline fallbacks below still apply.
                AudioGenie4.AUDIOAnalyzeFile(sSelectedMediaTarget)
                sTitle = AudioGenie4.AUDIOTitle
                sArtist = AudioGenie4.AUDIOArtist
                sAlbum = AudioGenie4.AUDIOAlbum
            Catch ex As Exception
            End Try
        End If
        If String.IsNullOrEmpty(sTitle) Then sTitle = myTimeline.Title
        If String.IsNullOrEmpty(sArtist) Then sArtist = myTimeline.Artist
        If String.IsNullOrEmpty(sAlbum) Then sAlbum = myTimeline.Album
        plugin.SetContext(sSelectedMediaTarget, sTitle, sArtist, sAlbum)
        ' On OK, each non-empty selected field overwrites the timeline metadata. Synced lyrics
        ' take priority over plain lyrics, and plain lyrics only replace the raw text box.
        If plugin.ShowSearchDialog(Me) = DialogResult.OK Then
            If Not String.IsNullOrEmpty(plugin.SelectedTrackTitle) Then myTimeline.Title = plugin.SelectedTrackTitle
            If Not String.IsNullOrEmpty(plugin.SelectedTrackArtist) Then myTimeline.Artist = plugin.SelectedTrackArtist
            If Not String.IsNullOrEmpty(plugin.SelectedTrackAlbum) Then myTimeline.Album = plugin.SelectedTrackAlbum
            UpdateMetaLabel(myTimeline.Title, myTimeline.Artist, myTimeline.Album)
            If Not String.IsNullOrEmpty(plugin.SelectedSyncedLyrics) Then
                LoadSyncedLyricsFromString(plugin.SelectedSyncedLyrics)
                AddHistory("Loaded synced lyrics from " & plugin.MenuText & ": " & plugin.SelectedTrackTitle)
            ElseIf Not String.IsNullOrEmpty(plugin.SelectedPlainLyrics) Then
                txtRaw.Text = plugin.SelectedPlainLyrics
                AddHistory("Loaded plain lyrics from " & plugin.MenuText & ": " & plugin.SelectedTrackTitle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Exits quietly when the "search" folder is absent.
    ''' </summary>
    Private Sub LoadSearchPlugins()
        Dim searchDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "search")
        If Not Directory.Exists(searchDir) Then Exit Sub

        ' Find the separator index
        Dim insertIdx As Integer = 0
        ' Plugins go before the first separator in the Online menu, or at the top when there is
        ' none. With a separator at position 3 and two plugins, the items land at 3 and 4, and the
        ' separator moves to 5.
        For i As Integer = 0 To mnuOnline.DropDownItems.Count - 1
            If TypeOf mnuOnline.DropDownItems(i) Is ToolStripSeparator Then
                insertIdx = i
                Exit For
            End If
        Next

        ' Load each plugin DLL and insert menu items
        For Each dllPath As String In Directory.GetFiles(searchDir, "*.dll")
            Try
                Dim asm = System.Reflection.Assembly.LoadFrom(dllPath)
                For Each t As Type In asm.GetExportedTypes()
                    ' Only concrete exported types that implement the plugin interface are
                    ' instantiated. CreateInstance needs a parameterless constructor; a throw here
                    ' is caught below and also skips the remaining types in that DLL.
                    If GetType(ILrcSearchPlugin).IsAssignableFrom(t) AndAlso Not t.IsInterface AndAlso Not t.IsAbstract Then
                        Dim plugin As ILrcSearchPlugin = CType(Activator.CreateInstance(t), ILrcSearchPlugin)
                        Dim item As New ToolStripMenuItem(plugin.MenuText)
                        item.Tag = plugin
                        AddHandler item.Click, AddressOf OnSearchPluginClick
                        mnuOnline.DropDownItems.Insert(insertIdx, item)
                        ' Advancing the index keeps plugins in the order they were found.
                        insertIdx += 1
                        AddHistory("Loaded module " & plugin.MenuText)
                    End If
                Next
            Catch ex As Exception
                AddHistory("Failed to load search plugin: " & Path.GetFileName(dllPath) & " — " & ex.Message)
            End Try
        Next
    End Sub

    Private Sub LoadSyncedLyricsFromString(lrcText As String)
        ' lrcFile parses from a path, so the text is written to a uniquely named temp file first.
        ' The Finally block deletes that file whether or not parsing succeeds, and any delete
        ' error is ignored.
        Dim tempPath As String = Path.Combine(Path.GetTempPath(), "lrcmaker_lrclib_" & Guid.NewGuid.ToString("N") & ".lrc")
        Try
            File.WriteAllText(tempPath, lrcText, Encoding.UTF8)
            Dim lf As New lrcFile(tempPath)
            lf.ParseFile()

            ' Replaces the current lyrics and drops back to standard LRC mode, discarding any word
            ' timings.
            DoShowCatalog(lf.LyricsEventCatalog)

            bDirtyFile = True
            Me.Text = MyCaption()
            ' Sync is reset only when the parse produced at least one row.
            If iGridLyrics.Rows.Count > 0 Then ResetLyricsSync()
            SyncWaveformLyrics()
        Catch ex As Exception
            MessageBox.Show("Failed to load synced lyrics: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                If File.Exists(tempPath) Then File.Delete(tempPath)
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Shows a parsed catalog as the lyrics, in standard LRC mode.
    ''' </summary>
    Private Sub DoShowCatalog(myCatalog As SubtitleCatalog)
        ' Replaces the catalog and clears every word timing, then hides the word grid and shows
        ' the input panel. Both the timeMS and starttime cells hold the start time.
        _LyricsCatalog = myCatalog
        _WordTimestamps.Clear()
        _IsEnhancedMode = False
        iGridWords.Visible = False
        pnlInput.Visible = True
        ultraTabs4.Tabs(0).Text = "Lyrics - LRC"

        iGridLyrics.Rows.Clear()
        For Each li As SubtitleListitem In _LyricsCatalog.Items
            Dim r As TenTec.Windows.iGridLib.iGRow = iGridLyrics.Rows.Add()
            r.Cells("Index").Value = li._Index
            r.Cells("timeMS").Value = li.StartTimeMs
            r.Cells("time").Value = modCommon.FormatLrcTime(CInt(li.StartTimeMs))
            r.Cells("FormattedEndTime").Value = modCommon.FormatLrcTime(CInt(li.EndTimeMs))
            ' Duration is shown in seconds with three decimals, so 3500 ms becomes "3.500".
            r.Cells("FormattedDuration").Value = (li._TotalMilliseconds / 1000.0).ToString("0.000")
            r.Cells("text").Value = li._Text
            r.Cells("starttime").Value = li.StartTimeMs
            r.Cells("endtime").Value = li.EndTimeMs
            r.Cells("duration").Value = li._TotalMilliseconds
        Next
        ' The time column is sized after the fill so it fits the widest value.
        iGridLyrics.Cols("time").AutoWidth()
    End Sub

    Private Sub mnuOnlineGenerate_Click(sender As Object, e As EventArgs) Handles mnuOnlineGenerate.Click
        ' The dialog is modal and is disposed when it closes.
        Using f As New frmOnlineGenerate()
            f.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuOnlineSubtitle_Click(sender As Object, e As EventArgs) Handles mnuOnlineSubtitle.Click
        Using f As New frmOnlineSubtitle()
            f.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' Both paste items are enabled only when the clipboard holds text.
    ''' </summary>
    Private Sub ctxRaw_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles ctxRaw.Opening
        Dim hasClip = Clipboard.ContainsText()
        mnuRawPaste.Enabled = hasClip
        mnuRawPastePlain.Enabled = hasClip
    End Sub

    Private Sub mnuRawPaste_Click(sender As Object, e As EventArgs) Handles mnuRawPaste.Click
        ' Paste lets the text box pick the clipboard format.
        If Clipboard.ContainsText() Then txtRaw.Paste()
    End Sub

    Private Sub mnuRawPastePlain_Click(sender As Object, e As EventArgs) Handles mnuRawPastePlain.Click
        ' Inserts only the clipboard's plain text, replacing the current selection.
        If Clipboard.ContainsText() Then txtRaw.SelectedText = Clipboard.GetText()
    End Sub

    Private Sub mnuRawClear_Click(sender As Object, e As EventArgs) Handles mnuRawClear.Click
        txtRaw.Clear()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose runs in Finally, so it still runs if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
