Imports System.IO
Imports PVS.MediaPlayer
Imports TenTec.Windows.iGridLib

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The highlight colour of the eLRC preview's sung words, one per preview colour mode: 1 light,
    ''' 2 dark, 3 custom.
    ''' </summary>
    Private sPreviewColorLightWord As String = "Red"
    Private sPreviewColorDarkWord As String = "Yellow"
    Private sPreviewColorCustomWord As String = "Orange"
    ''' <summary>
    ''' The preview colour mode, cycled by cmdPreviewColor_Click: 1 goes to 2, 2 goes to 3 when a
    ''' colour is picked (or back to 1 on Cancel), and 3 goes back to 1.
    ''' </summary>
    Private iPreviewColorMode As Integer = 1

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The catalog, the word timings, the timeline and the player are created before anything
        ' below can read them. The renderer is wrapped around picGraph before any media or lyrics
        ' reach it.
        _LyricsCatalog = New SubtitleCatalog
        _WordTimestamps = New Dictionary(Of Integer, List(Of WordTimestamp))
        _EnhancedPreviewStates = New List(Of KeyValuePair(Of Integer, String))
        _EnhancedPreviewLineIndex = -1
        myTimeline = New lrcTimeline
        myTimeline.ClearMeta()
        MetaToolTip = New ToolTip(components)
        _HotLine = -1
        myPlayer = New Player
        _waveformRenderer = New WaveformRenderer(picGraph)
        _waveformGenerator = New WaveformGenerator

        ' The lyrics and lines grids are edited through the line editor, not in their cells.
        IGrid1DefaultCellStyle.ReadOnly = iGBool.True
        ' Each spec has the form "key:header:width". For example, "time:Start:80" adds column key
        ' time with header Start, 80 px wide. The zero-width columns hold the raw millisecond
        ' values that other methods read by key.
        For Each sCol As String In {"Index:#:40", "TimeMS::0", "time:Start:80", "FormattedEndTime:End:80", "FormattedDuration:Duration:70", "text:Lyrics:420", "starttime::0", "endtime::0", "duration::0"}
            Dim sParts() As String = sCol.Split(":"c)
            iGridLyrics.Cols.Add(sParts(0), sParts(1)).Width = CInt(sParts(2))
        Next
        iGridLines.Cols.Add("text", "Line").Width = 400

        ' The word grid is created in code here, before PrepareWordGrid is called with it.
        iGridWords = New iGrid
        PrepareWordGrid()

        ctxRaw = New ContextMenuStrip(components)
        mnuRawPaste = New ToolStripMenuItem("Paste")
        mnuRawPastePlain = New ToolStripMenuItem("Paste as Plain Text")
        mnuRawClear = New ToolStripMenuItem("Clear")
        ctxRaw.Items.AddRange(New ToolStripItem() {mnuRawPaste, mnuRawPastePlain, New ToolStripSeparator, mnuRawClear})
        txtRaw.ContextMenuStrip = ctxRaw

        cbMediaSpeed.Items.AddRange(New Object() {"50%", "75%", "100%", "125%", "150%", "200%"})
        cbMediaSpeed.SelectedItem = "100%"
        ' The auto-sync flag starts from the check box's designer state.
        bAutoSync = chkAutoSync.Checked
        tmrLyrics.Start()

        ' Both side panels start visible; DoShowWindows applies both flags to the splitters and
        ' the menu checks.
        bWindowSync = True
        bWindowHistory = True
        DoShowWindows()
        sDisplayLanguage = "English"
        LoadFileOptions()
        Me.Text = MyCaption()
        LoadSearchPlugins()
    End Sub

    Private Function MyCaption() As String
        ' For example, an edited song.lrc gives "LrcMaker - song.lrc *". The name is omitted when
        ' no file is set, and the star appears while bDirtyFile is set.
        Dim sCaption As String = "LrcMaker"
        If Not String.IsNullOrEmpty(sSelectedFile) Then sCaption &= " - " & Path.GetFileName(sSelectedFile)
        If bDirtyFile Then sCaption &= " *"
        Return sCaption
    End Function

    '----------------------------------------------------------------------
    '   FILE MENU
    '----------------------------------------------------------------------
    Private Sub mnuFileNew_Click(sender As Object, e As EventArgs) Handles mnuFileNew.Click
        ' The media is closed and the paths are cleared before the editor is reset, so the caption
        ' built by DoClearEditor shows no file name.
        DoMediaClose()
        sSelectedFile = ""
        sSelectedTarget = ""
        DoClearEditor()
        AddHistory("New lyrics file")
    End Sub

    ''' <summary>
    ''' An empty editor: no lines, word timings or metadata, and nothing to save.
    ''' </summary>
    Private Sub DoClearEditor()
        ' The editor is reset through an empty catalog. SyncWaveformLyrics runs last so that the
        ' waveform's spans match the now-empty grid.
        DoShowCatalog(New SubtitleCatalog)
        myTimeline.ClearMeta()
        UpdateMetaLabel("", "", "")
        DoBlankPreview()
        bDirtyFile = False
        Me.Text = MyCaption()
        SyncWaveformLyrics()
    End Sub

    Private Sub mnuFileOpen_Click(sender As Object, e As EventArgs) Handles mnuFileOpen.Click
        Using dlgOpen As New OpenFileDialog
            dlgOpen.Filter = "Lyrics or audio (*.lrc;*.mp3;*.m4a;*.flac)|*.lrc;*.mp3;*.m4a;*.flac"
            If dlgOpen.ShowDialog(Me) = DialogResult.OK Then DoOpenFile(dlgOpen.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Opens a lyric or audio file together with its partner of the same name. An audio file
    ''' without lyrics starts an empty editor that saves beside it.
    ''' </summary>
    Private Sub DoOpenFile(sTarget As String)
        Dim myPair As New clsPreviewFile(sTarget)
        ' sSelectedTarget keeps the path the user picked. sSelectedFile always becomes the lyrics
        ' partner, even when an audio file was chosen.
        sSelectedTarget = sTarget
        sSelectedFile = myPair.LyricsPath
        ' The lyrics are loaded before the media is touched. DoMediaClose then clears the waveform
        ' and the duration, and DoOpenMedia sets them again for the partner audio.
        If File.Exists(sSelectedFile) Then
            DoLoadEditor()
        Else
            DoClearEditor()
        End If
        DoMediaClose()
        ' With no audio partner, the editor works without media and the waveform stays empty.
        If File.Exists(myPair.AudioPath) Then DoOpenMedia(myPair.AudioPath)
    End Sub

    ''' <summary>
    ''' Loads sSelectedFile into the editor: lines, metadata and a fresh sync. Serves Open and
    ''' Revert.
    ''' </summary>
    Private Sub DoLoadEditor()
        ' A missing file only adds a history note; the current editor contents stay as they are.
        If Not File.Exists(sSelectedFile) Then
            AddHistory("Could not read " & sSelectedFile)
            Exit Sub
        End If
        Dim myLrc As New lrcFile(sSelectedFile)
        myLrc.ParseFile()
        DoShowCatalog(myLrc.LyricsEventCatalog)
        With myTimeline
            ' ClearMeta runs before the file's tags are copied, so a tag absent from this file
            ' can't carry over from the previous one. The file's Editor tag goes into LrcBy.
            .ClearMeta()
            .Title = myLrc.Title
            .Artist = myLrc.Artist
            .Album = myLrc.Album
            .Author = myLrc.Author
            .LrcBy = myLrc.Editor
            .Version = myLrc.Version
            .Offset = myLrc.Offset
            .Length = myLrc.Length
        End With
        UpdateMetaLabel(myTimeline.Title, myTimeline.Artist, myTimeline.Album)
        ResetLyricsSync()
        DoBlankPreview()
        ' The freshly loaded file counts as unchanged, even though the sync and preview were
        ' reset.
        bDirtyFile = False
        Me.Text = MyCaption()
        SyncWaveformLyrics()
        AddHistory("Loaded " & Path.GetFileName(sSelectedFile) & " (" & _LyricsCatalog.Items.Count & " lines)")
    End Sub

    Private Sub mnuFileSave_Click(sender As Object, e As EventArgs) Handles mnuFileSave.Click
        ' With no file yet, Save goes through Save As by PerformClick, which runs the same handler
        ' as the menu item.
        If String.IsNullOrEmpty(sSelectedFile) Then
            mnuFileSaveAs.PerformClick()
        Else
            DoSaveFile(sSelectedFile)
        End If
    End Sub

    Private Sub mnuFileSaveAs_Click(sender As Object, e As EventArgs) Handles mnuFileSaveAs.Click
        Using dlgSave As New SaveFileDialog
            dlgSave.Filter = "LRC lyrics (*.lrc)|*.lrc"
            ' Only the file name is proposed; the dialog picks the folder.
            If Not String.IsNullOrEmpty(sSelectedFile) Then dlgSave.FileName = Path.GetFileName(sSelectedFile)
            If dlgSave.ShowDialog(Me) = DialogResult.OK Then DoSaveFile(dlgSave.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Writes LRC, or eLRC with the word timings in enhanced mode. The editor and length tags
    ''' follow the file options; the offset is kept as it is.
    ''' </summary>
    Private Sub DoSaveFile(sTarget As String)
        ' File option 0 stamps "LrcMaker" as the editor; any other value keeps the loaded or
        ' entered LrcBy.
        Dim sEditor As String = If(iOptionEditor = 0, "LrcMaker", myTimeline.LrcBy)
        Dim sLength As String = CStr(myTimeline.Length)
        If bMediaReady Then
            ' The media length is formatted and cut at the first dot, so the fraction is dropped.
            Dim sMediaLength As String = FormatLrcTime(iMediaDuration).Split("."c)(0)
            ' This applies only with media loaded. Option 1 fills in the length only when it is
            ' empty. Option 2 replaces it whenever it differs from the media. Any other option
            ' keeps the existing length.
            If (iOptionLength = 1 AndAlso String.IsNullOrEmpty(sLength)) OrElse (iOptionLength = 2 AndAlso sLength <> sMediaLength) Then
                sLength = sMediaLength
            End If
        End If
        ' Word timings are passed only in enhanced mode; Nothing makes the writer produce plain
        ' LRC.
        EnhancedLrcWriter.SaveFile(sTarget, _LyricsCatalog, If(_IsEnhancedMode, _WordTimestamps, Nothing),
                                   myTimeline.Title, myTimeline.Artist, myTimeline.Album, sEditor,
                                   myTimeline.Offset, myTimeline.Author, sLength, myTimeline.Version)
        ' The stamped editor and length go back into the timeline, so Properties and later saves
        ' see what was written. sSelectedFile switches to the target, so after Save As a plain
        ' Save writes to the new file.
        myTimeline.LrcBy = sEditor
        myTimeline.Length = sLength
        sSelectedFile = sTarget
        bDirtyFile = False
        Me.Text = MyCaption()
        AddHistory("Saved " & sTarget)
    End Sub

    Private Sub mnuFileOptions_Click(sender As Object, e As EventArgs) Handles mnuFileOptions.Click
        Using myOptions As New frmFileOptions
            myOptions.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuFileExit_Click(sender As Object, e As EventArgs) Handles mnuFileExit.Click
        ' The prompt appears only with unsaved changes; any answer other than Yes cancels the
        ' exit.
        If bDirtyFile AndAlso MsgBox("Discard the unsaved changes?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Exit") <> MsgBoxResult.Yes Then Exit Sub
        Me.Close()
    End Sub

    Private Sub lnkProperties_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkProperties.LinkClicked
        Using myDialog As New frmMetaProperties
            myDialog.MetaTitle = myTimeline.Title
            myDialog.MetaArtist = myTimeline.Artist
            myDialog.MetaAlbum = myTimeline.Album
            myDialog.MetaAuthor = myTimeline.Author
            myDialog.MetaVersion = myTimeline.Version
            myDialog.MetaEditor = myTimeline.LrcBy
            myDialog.MetaOffset = myTimeline.Offset
            myDialog.MetaLength = CStr(myTimeline.Length)
            ' The file dates are filled only for a file that exists on disk, so a new, unsaved
            ' editor shows none.
            If File.Exists(sSelectedFile) Then
                Dim myLrc As New lrcFile(sSelectedFile)
                myDialog.MetaFileCreate = myLrc.FileCreated
                myDialog.MetaFileLast = myLrc.FileModified
            End If
            myDialog.EnhancedMode = _IsEnhancedMode
            ' On OK every field is written back and the file is marked changed, even if nothing
            ' was edited.
            If myDialog.ShowDialog(Me) = DialogResult.OK Then
                myTimeline.Title = myDialog.MetaTitle
                myTimeline.Artist = myDialog.MetaArtist
                myTimeline.Album = myDialog.MetaAlbum
                myTimeline.Author = myDialog.MetaAuthor
                myTimeline.Version = myDialog.MetaVersion
                myTimeline.LrcBy = myDialog.MetaEditor
                myTimeline.Offset = myDialog.MetaOffset
                myTimeline.Length = myDialog.MetaLength
                UpdateMetaLabel(myTimeline.Title, myTimeline.Artist, myTimeline.Album)
                bDirtyFile = True
                Me.Text = MyCaption()
                IsEnhancedMode = myDialog.EnhancedMode
            End If
        End Using
    End Sub

    '----------------------------------------------------------------------
    '   LINE EDITOR
    '----------------------------------------------------------------------
    Private Sub iGridLyrics_Click(sender As Object, e As EventArgs) Handles iGridLyrics.Click
        DoLoadLineEditor()
    End Sub

    Private Sub DoLoadLineEditor()
        Dim r As iGRow = iGridLyrics.CurRow
        ' Nothing happens without a current row, for example in an empty grid.
        If r Is Nothing Then Exit Sub
        Dim iStart As Integer = CInt(r.Cells("starttime").Value)
        Dim iEnd As Integer = CInt(r.Cells("endtime").Value)
        txtInput.Text = r.Cells("text").Text
        txtTimeStart.Text = FormatLrcTime(iStart)
        txtTimeEnd.Text = FormatLrcTime(iEnd)
        ultraLyricPreview.Value = r.Cells("text").Text
        ' The Index column is one-based and the word timings use a zero-based line key, hence the
        ' minus one.
        If _IsEnhancedMode Then PopulateWordGrid(CInt(r.Cells("Index").Value) - 1, iStart, iEnd)
    End Sub

    Private Sub cmdApply_Click(sender As Object, e As EventArgs) Handles cmdApply.Click
        Dim r As iGRow = iGridLyrics.CurRow
        If r Is Nothing Then Exit Sub
        ' The grid cell and the catalog item are updated together. The catalog is touched only
        ' while the row index is in range, and this relies on row order matching catalog order,
        ' which the merge keeps by renumbering both.
        r.Cells("text").Value = txtInput.Text
        If r.Index < _LyricsCatalog.Items.Count Then _LyricsCatalog.Items(r.Index)._Text = txtInput.Text
        ultraLyricPreview.Value = txtInput.Text
        AddHistory("Changed line " & (r.Index + 1) & ": " & txtInput.Text)
        bDirtyFile = True
        Me.Text = MyCaption()
        SyncWaveformLyrics()
    End Sub

    Private Sub cmdSetLineTime_Click(sender As Object, e As EventArgs) Handles cmdSetLineTime.Click
        Dim r As iGRow = iGridLyrics.CurRow
        If r Is Nothing Then Exit Sub
        ' Only the start moves to the media position. The end is kept and the duration is worked
        ' out again from it; for example, end 12000 at position 9500 gives 2500 and "2.500". A
        ' position past the end gives a negative duration.
        Dim iEnd As Long = CLng(r.Cells("endtime").Value)
        r.Cells("starttime").Value = iMediaCurrentMs
        r.Cells("TimeMS").Value = iMediaCurrentMs
        r.Cells("time").Value = FormatLrcTime(iMediaCurrentMs)
        r.Cells("duration").Value = iEnd - iMediaCurrentMs
        r.Cells("FormattedDuration").Value = ((iEnd - iMediaCurrentMs) / 1000).ToString("0.000")
        If r.Index < _LyricsCatalog.Items.Count Then _LyricsCatalog.Items(r.Index).StartTimeMs = iMediaCurrentMs
        txtTimeStart.Text = FormatLrcTime(iMediaCurrentMs)
        AddHistory("Set line " & (r.Index + 1) & " to start at " & FormatLrcTime(iMediaCurrentMs))
        bDirtyFile = True
        Me.Text = MyCaption()
        SyncWaveformLyrics()
    End Sub

    ''' <summary>
    ''' Steps the preview through light, dark and custom colours.
    ''' </summary>
    Private Sub cmdPreviewColor_Click(sender As Object, e As EventArgs) Handles cmdPreviewColor.Click
        Dim myBack As Color = Color.White
        Dim myFore As Color = Color.Black
        ' From light, go to dark. From dark, ask for a background: OK gives custom mode, and
        ' Cancel falls back to light with the default white and black. From custom, return to
        ' light.
        Select Case iPreviewColorMode
            Case 1
                iPreviewColorMode = 2
                myBack = Color.Black
                myFore = Color.White
            Case 2
                iPreviewColorMode = 1
                Using dlgColor As New ColorDialog
                    dlgColor.Color = Color.Navy
                    If dlgColor.ShowDialog(Me) = DialogResult.OK Then
                        iPreviewColorMode = 3
                        myBack = dlgColor.Color
                        ' Brightness above 0.5 gets black text and darker colours get white. For
                        ' example, pale yellow gets black and navy gets white.
                        myFore = If(myBack.GetBrightness() > 0.5, Color.Black, Color.White)
                        ' A second dialog picks the word highlight, starting from the stored HTML
                        ' colour. Cancelling it keeps the old word colour but stays in custom
                        ' mode.
                        dlgColor.Color = ColorTranslator.FromHtml(sPreviewColorCustomWord)
                        If dlgColor.ShowDialog(Me) = DialogResult.OK Then sPreviewColorCustomWord = ColorTranslator.ToHtml(dlgColor.Color)
                    End If
                End Using
            Case Else
                iPreviewColorMode = 1
        End Select
        pnlLyricPreview.BackColor = myBack
        ultraLyricPreview.BackColor = myBack
        CType(ultraLyricPreview.Appearance, Infragistics.Win.Appearance).ForeColor = myFore
        lblPreviewInfo.ForeColor = myFore
        ' The eLRC highlight states are rebuilt with the new word colour.
        _EnhancedPreviewLineIndex = -1
        _LastEnhancedPreview = ""
        DoApplyEnhancedPreview(CInt(iMediaCurrentMs))
    End Sub

    ''' <summary>
    ''' Joins a line with the one after it: the text joined with a space, the first start, the
    ''' second end, and their word timings one after the other.
    ''' </summary>
    Private Sub DoLyricsMergeRows(iFirst As Integer)
        Dim rFirst As iGRow = iGridLyrics.Rows(iFirst)
        ' The caller must pass a row that has a following row; Rows(iFirst + 1) is read without a
        ' check.
        Dim rSecond As iGRow = iGridLyrics.Rows(iFirst + 1)
        ' Trim removes the joining space when either line is empty.
        Dim sText As String = (rFirst.Cells("text").Text & " " & rSecond.Cells("text").Text).Trim()
        Dim iStart As Long = CLng(rFirst.Cells("starttime").Value)
        Dim iEnd As Long = CLng(rSecond.Cells("endtime").Value)

        rFirst.Cells("text").Value = sText
        rFirst.Cells("endtime").Value = iEnd
        rFirst.Cells("FormattedEndTime").Value = FormatLrcTime(iEnd)
        rFirst.Cells("duration").Value = iEnd - iStart
        rFirst.Cells("FormattedDuration").Value = ((iEnd - iStart) / 1000).ToString("0.000")
        iGridLyrics.Rows.RemoveAt(iFirst + 1)

        ' The catalog is changed only when it holds the second item, so a grid row beyond the
        ' catalog is merged in the grid alone.
        If iFirst + 1 < _LyricsCatalog.Items.Count Then
            _LyricsCatalog.Items(iFirst)._Text = sText
            _LyricsCatalog.Items(iFirst).EndTimeMs = iEnd
            _LyricsCatalog.Items.RemoveAt(iFirst + 1)
        End If

        ' Word timings are re-keyed by zero-based line. Keys up to iFirst stay, the second line's
        ' words are added to line iFirst's list, and every later key drops by one. For example,
        ' with iFirst = 2, key 3 joins 2, key 4 becomes 3, and key 5 becomes 4.
        Dim newWordTimestamps As New Dictionary(Of Integer, List(Of WordTimestamp))
        For Each kvp In _WordTimestamps
            If kvp.Key <= iFirst Then
                newWordTimestamps(kvp.Key) = kvp.Value
            ElseIf kvp.Key = iFirst + 1 Then
                If Not newWordTimestamps.ContainsKey(iFirst) Then newWordTimestamps(iFirst) = New List(Of WordTimestamp)
                newWordTimestamps(iFirst).AddRange(kvp.Value)
            Else
                newWordTimestamps(kvp.Key - 1) = kvp.Value
            End If
        Next
        _WordTimestamps = newWordTimestamps

        ' After the removal, both the grid's Index column and the catalog are renumbered from 1,
        ' so they keep matching the row positions.
        For j As Integer = 0 To iGridLyrics.Rows.Count - 1
            iGridLyrics.Rows(j).Cells("Index").Value = j + 1
        Next
        For j As Integer = 0 To _LyricsCatalog.Items.Count - 1
            _LyricsCatalog.Items(j)._Index = j + 1
        Next

        ' The merged row becomes the only selection and is reloaded into the editor. Clearing
        ' _EnhancedPreviewLineIndex stops the preview from reusing the old line.
        DoClearLyricsRowSelections()
        iGridLyrics.CurRow = rFirst
        rFirst.Selected = True
        DoLoadLineEditor()
        _EnhancedPreviewLineIndex = -1
        AddHistory("Merged lines " & (iFirst + 1) & " and " & (iFirst + 2) & ": " & sText)
        bDirtyFile = True
        Me.Text = MyCaption()
        SyncWaveformLyrics()
    End Sub

    '----------------------------------------------------------------------
    '   MEDIA
    '----------------------------------------------------------------------
    Private Sub DoOpenMedia(sAudioPath As String)
        Try
            ' If opening fails, the method returns before any media state is set, so bMediaReady
            ' keeps its previous value.
            myPlayer.Play(sAudioPath)
        Catch ex As Exception
            AddHistory("Could not open media " & Path.GetFileName(sAudioPath) & ": " & ex.Message)
            Exit Sub
        End Try
        ' Media opens paused. The pause button shows the play image, meaning the next click
        ' resumes.
        myPlayer.Paused = True
        btMediaPause.Appearance.Image = btPlayHot.Appearance.Image
        sSelectedMediaTarget = sAudioPath
        bMediaReady = True
        ' The track bar works in whole seconds. For example, 205400 ms gives a maximum of 205. Max
        ' keeps the maximum at least 1 for a track under a second.
        iMediaDuration = CLng(myPlayer.Length.TotalMilliseconds)
        trackProgress.Maximum = CInt(Math.Max(1, iMediaDuration \ 1000))
        lblMediaFile.Text = Path.GetFileName(sAudioPath)
        _waveformRenderer.DurationMs = iMediaDuration
        ' 2000 peaks are read on a background thread. The result or the error arrives through the
        ' PeaksReady and GenerationFailed handlers below; a non-MP3 file ends as a history note.
        _waveformGenerator.Generate(sAudioPath, 2000)
        MediaTimer.Start()
        AddHistory("Opened media " & Path.GetFileName(sAudioPath) & " (" & FormatLrcTime(iMediaDuration) & ")")
    End Sub

    Private Sub DoMediaClose()
        ' The timer stops first so that no tick reads the player while it is being stopped.
        ' DoMediaStop also shows position 0.
        MediaTimer.Stop()
        DoMediaStop()
        bMediaReady = False
        sSelectedMediaTarget = ""
        iMediaDuration = 0
        lblMediaFile.Text = "No Media"
        ' Setting the peaks to Nothing stores an empty array. Duration 0 switches off the spans
        ' and the position line in the renderer.
        _waveformRenderer.Peaks = Nothing
        _waveformRenderer.DurationMs = 0
    End Sub

    Private Sub DoMediaPlay()
        If Not bMediaReady Then Exit Sub
        ' After a stop, the player is not playing, so Play reopens the file from the start.
        If Not myPlayer.Playing Then myPlayer.Play(sSelectedMediaTarget)
        DoMediaResume()
        MediaTimer.Start()
    End Sub

    ''' <summary>
    ''' Pauses, or resumes when paused; the pause button shows what a click will do next.
    ''' </summary>
    Private Sub DoMediaPause()
        ' Paused is checked before Playing, so a paused track resumes rather than pausing again.
        If myPlayer.Paused Then
            DoMediaResume()
        ElseIf myPlayer.Playing Then
            btMediaPause.Appearance.Image = btPlayHot.Appearance.Image
            myPlayer.Paused = True
        End If
    End Sub

    Private Sub DoMediaStop()
        ' Stopping also drops any pending pause-at-line-end, and the button goes back to the pause
        ' image.
        UnsetPauseTrigger()
        myPlayer.Stop()
        btMediaPause.Appearance.Image = btPauseHot.Appearance.Image
        DoShowPosition(0)
    End Sub

    ''' <summary>
    ''' Seeks; stopped media is opened paused at that point.
    ''' </summary>
    Private Sub DoMediaJumpTo(ms As Long)
        If Not bMediaReady Then Exit Sub
        ' A stopped player is reopened paused, so seeking never starts playback by itself.
        If Not myPlayer.Playing Then
            myPlayer.Play(sSelectedMediaTarget)
            myPlayer.Paused = True
            btMediaPause.Appearance.Image = btPlayHot.Appearance.Image
        End If
        myPlayer.Position = TimeSpan.FromMilliseconds(ms)
        DoShowPosition(ms)
    End Sub

    Private Sub DoShowPosition(ms As Long)
        ' This is the single place where iMediaCurrentMs is set from the player. Set Line Time,
        ' Merge and the previews all read the position from here.
        iMediaCurrentMs = ms
        txtPosition.Text = CStr(ms)
        txtPosition2.Text = FormatLrcTime(ms)
        ' The value is in whole seconds and clamped to the maximum set in DoOpenMedia.
        trackProgress.Value = CInt(Math.Min(trackProgress.Maximum, ms \ 1000))
        _waveformRenderer.PositionMs = ms
    End Sub

    Private Sub UnsetPauseTrigger()
        bPauseTrigger = False
    End Sub

    Private Sub MediaTimer_Tick(sender As Object, e As EventArgs) Handles MediaTimer.Tick
        DoShowPosition(CLng(myPlayer.Position.TotalMilliseconds))
        ' When a line preview has set the trigger, playback pauses once the position reaches the
        ' line's end and the trigger is cleared. For example, with a mark of 12000, a tick at
        ' 12040 pauses.
        If bPauseTrigger AndAlso iMediaCurrentMs >= iPauseMark AndAlso Not myPlayer.Paused Then
            UnsetPauseTrigger()
            DoMediaPause()
        End If
        ' In enhanced mode, the word highlight follows the position on every tick.
        If _IsEnhancedMode Then DoApplyEnhancedPreview(CInt(iMediaCurrentMs))
    End Sub

    Private Sub DoNavigatePreviousLyric()
        DoNavigateLyric(-1)
    End Sub

    Private Sub DoNavigateNextLyric()
        DoNavigateLyric(1)
    End Sub

    Private Sub DoNavigateLyric(iStep As Integer)
        If iGridLyrics.Rows.Count = 0 Then Exit Sub
        ' Without a current row, navigation starts at the first row. Otherwise it steps, clamped
        ' to the grid; for example, +1 from the last of 10 rows stays at index 9.
        Dim i As Integer = If(iGridLyrics.CurRow Is Nothing, 0, iGridLyrics.CurRow.Index + iStep)
        ApplyRowStyle(Math.Max(0, Math.Min(iGridLyrics.Rows.Count - 1, i)), True)
        DoLoadLineEditor()
        DoApplyPreview()
    End Sub

    ''' <summary>
    ''' Shows the current line and plays it from its start; with the pause trigger set, playback
    ''' pauses at the line's end.
    ''' </summary>
    Private Sub DoApplyPreview()
        Dim r As iGRow = iGridLyrics.CurRow
        If r Is Nothing Then Exit Sub
        ultraLyricPreview.Value = r.Cells("text").Text
        If _IsEnhancedMode Then
            _EnhancedPreviewLineIndex = -1
            ' Clearing the line index first makes the enhanced preview start again at this line's
            ' start.
            DoApplyEnhancedPreview(CInt(r.Cells("starttime").Value))
        End If
        ' The pause mark is set before the jump, so the timer pauses at this line's end.
        If bPauseTrigger Then iPauseMark = CLng(r.Cells("endtime").Value)
        DoMediaJumpTo(CLng(r.Cells("starttime").Value))
        ' bForceResume is a one-shot flag: it resumes playback after the jump when it is set, and
        ' it is always cleared.
        If bForceResume AndAlso bMediaReady AndAlso myPlayer.Paused Then DoMediaResume()
        bForceResume = False
    End Sub

    Private Sub FocusInput()
        txtInput.Focus()
    End Sub

    Private Sub DoBlankPreview()
        ultraLyricPreview.Value = ""
        txtInput.Text = ""
        txtTimeStart.Text = FormatLrcTime(0)
        txtTimeEnd.Text = FormatLrcTime(0)
    End Sub

    Private Sub SyncWaveformLyrics()
        Dim myEntries As New List(Of WaveformLyricEntry)
        ' The entries are rebuilt from the grid rows, not from the catalog, with one-based indexes
        ' from the row positions. Handing over a new list triggers a repaint, so this call follows
        ' every change to line text or times.
        For Each r As iGRow In iGridLyrics.Rows
            myEntries.Add(New WaveformLyricEntry With {.Index = r.Index + 1, .Text = r.Cells("text").Text,
                          .StartTimeMs = CDbl(r.Cells("starttime").Value), .EndTimeMs = CDbl(r.Cells("endtime").Value)})
        Next
        _waveformRenderer.Lyrics = myEntries
    End Sub

    Private Sub _waveformGenerator_PeaksReady(peaks As Single()) Handles _waveformGenerator.PeaksReady
        ' These events are posted to the context Generate captured; DoOpenMedia calls Generate on
        ' the form's thread, so the renderer is touched there.
        _waveformRenderer.Peaks = peaks
    End Sub

    Private Sub _waveformGenerator_GenerationFailed(message As String) Handles _waveformGenerator.GenerationFailed
        AddHistory("Waveform not drawn: " & message)
    End Sub

    Private Sub _waveformRenderer_PositionClicked(positionMs As Double) Handles _waveformRenderer.PositionClicked
        ' A click on the waveform clears the line-end pause, so playback from the clicked point
        ' isn't stopped at the previous line's end.
        UnsetPauseTrigger()
        DoMediaJumpTo(CLng(positionMs))
    End Sub

    '----------------------------------------------------------------------
    '   UNSYNCHED WORKSPACE AND FORMATTED LINES
    '----------------------------------------------------------------------
    Private Sub btConvertRaw_Click(sender As Object, e As EventArgs) Handles btConvertRaw.Click
        ' Blank lines are dropped and each kept line is trimmed. With nothing left, the method
        ' exits and the existing formatted lines are kept.
        Dim sLines As String() = txtRaw.Lines.Where(Function(s) s.Trim() <> "").ToArray()
        If sLines.Length = 0 Then Exit Sub
        iGridLines.Rows.Clear()
        For Each sLine As String In sLines
            iGridLines.Rows.Add().Cells("text").Value = sLine.Trim()
        Next
        iGridLines.CurRow = iGridLines.Rows(0)
        iGridLines.CurRow.Selected = True
        ' Switches to the second tab.
        ultraTabs3.SelectedTab = ultraTabs3.Tabs(1)
        AddHistory("Converted " & sLines.Length & " unsynchronized lines")
    End Sub

    ''' <summary>
    ''' Adds the current formatted line to the lyrics at the media position, after the current
    ''' lyric line, and moves both grids on so that the next push follows it.
    ''' </summary>
    Private Sub btPushLyrics_Click(sender As Object, e As EventArgs) Handles btPushLyrics.Click
        Dim rLine As iGRow = iGridLines.CurRow
        If rLine Is Nothing Then Exit Sub
        ' The insertion row is chosen before the add: right after the current lyric, or the end
        ' when none is current. That row is then made current, so the next push lands after it.
        Dim iNewRow As Integer = If(iGridLyrics.CurRow Is Nothing, iGridLyrics.Rows.Count, iGridLyrics.CurRow.Index + 1)
        DoLyricsAdd(rLine.Cells("text").Text)
        DoClearLyricsRowSelections()
        iGridLyrics.CurRow = iGridLyrics.Rows(iNewRow)
        iGridLyrics.CurRow.Selected = True

        rLine.Selected = False
        ' After the last formatted line, no line is current, so a further push does nothing.
        If rLine.Index + 1 < iGridLines.Rows.Count Then
            iGridLines.CurRow = iGridLines.Rows(rLine.Index + 1)
            iGridLines.CurRow.Selected = True
            iGridLines.CurRow.EnsureVisible()
        Else
            iGridLines.CurRow = Nothing
        End If
    End Sub

    Private Sub btClearLine_Click(sender As Object, e As EventArgs) Handles btClearLine.Click
        If iGridLines.CurRow Is Nothing Then Exit Sub
        Dim i As Integer = iGridLines.CurRow.Index
        ' After removal, the current row moves to the row that took its place, or to the new last
        ' row.
        iGridLines.Rows.RemoveAt(i)
        If iGridLines.Rows.Count > 0 Then
            iGridLines.CurRow = iGridLines.Rows(Math.Min(i, iGridLines.Rows.Count - 1))
            iGridLines.CurRow.Selected = True
        End If
    End Sub

    Private Sub btClearLines_Click(sender As Object, e As EventArgs) Handles btClearLines.Click
        iGridLines.Rows.Clear()
    End Sub

    Private Sub btClearHistory_Click(sender As Object, e As EventArgs) Handles btClearHistory.Click
        txtHistory.Clear()
    End Sub

    '----------------------------------------------------------------------
    '   WINDOW, LANGUAGE AND HELP MENUS
    '----------------------------------------------------------------------
    Private Sub mnuWindowUnsync_Click(sender As Object, e As EventArgs) Handles mnuWindowUnsync.Click
        ' Each window item toggles its flag and reapplies both panels.
        bWindowSync = Not bWindowSync
        DoShowWindows()
    End Sub

    Private Sub mnuWindowHistory_Click(sender As Object, e As EventArgs) Handles mnuWindowHistory.Click
        bWindowHistory = Not bWindowHistory
        DoShowWindows()
    End Sub

    Private Sub DoShowWindows()
        SplitContainer1.Panel1Collapsed = Not bWindowSync
        mnuWindowUnsync.Checked = bWindowSync
        SplitContainer2.Panel1Collapsed = Not bWindowHistory
        mnuWindowHistory.Checked = bWindowHistory
    End Sub

    Private Sub mnuLanguageEng_Click(sender As Object, e As EventArgs) Handles mnuLanguageEng.Click
        DoSetLanguage("English")
    End Sub

    Private Sub mnuLanguageHeb_Click(sender As Object, e As EventArgs) Handles mnuLanguageHeb.Click
        DoSetLanguage("Hebrew")
    End Sub

    Private Sub DoSetLanguage(sLanguage As String)
        sDisplayLanguage = sLanguage
        ' Any language other than English switches the form to right-to-left layout.
        Dim bRightToLeft As Boolean = sLanguage <> "English"
        Me.RightToLeft = If(bRightToLeft, RightToLeft.Yes, RightToLeft.No)
        Me.RightToLeftLayout = bRightToLeft
        mnuLanguageEng.Checked = Not bRightToLeft
        mnuLanguageHeb.Checked = bRightToLeft
    End Sub

    Private Sub mnuHelpAbout_Click(sender As Object, e As EventArgs) Handles mnuHelpAbout.Click
        MsgBox(My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString() & vbCrLf &
               My.Application.Info.Description, MsgBoxStyle.Information, "About")
    End Sub

End Class
