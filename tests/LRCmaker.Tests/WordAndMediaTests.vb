Imports LRCmaker
Imports TenTec.Windows.iGridLib

Public Class WordAndMediaTests
    ''' <summary>
    ''' Puts the text into the word grid cell, then calls the grid's non-public after-commit handler
    ''' through reflection, so the form reacts as if the user had finished editing that cell. The
    ''' column index comes from matching the key, and First throws if no column has that key.
    ''' </summary>
    Private Shared Sub CommitWordEdit(myForm As frmMain, row As Integer, key As String, text As String)
        Dim myWords = CType(GetField(myForm, "iGridWords"), iGrid)
        myWords.Rows(row).Cells(key).Value = text
        Dim iCol As Integer = Enumerable.Range(0, myWords.Cols.Count).First(Function(i) myWords.Cols(i).Key = key)
        GetType(iGrid).GetMethod("OnAfterCommitEdit", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
            Invoke(myWords, {New iGAfterCommitEditEventArgs(row, iCol)})
    End Sub

    ''' <summary>
    ''' Reads the form's private per-line word timing dictionary; the indexer throws if the line has
    ''' no entry.
    ''' </summary>
    Private Shared Function LineWords(myForm As frmMain, line As Integer) As List(Of WordTimestamp)
        Return CType(GetField(myForm, "_WordTimestamps"), Dictionary(Of Integer, List(Of WordTimestamp)))(line)
    End Function

    <Fact>
    Public Sub WordGridEditsSetWordAndLineTimes()
        Using myForm = StartWithSample(False)
            myForm.IsEnhancedMode = True
            SelectRow(myForm.iGridLyrics, 0)
            ClickOn(myForm.iGridLyrics)
            ' Row 1 of the word grid maps to word 0 of the line, so 0:00.6 becomes 600 ms. Later
            ' steps show that row 0 edits the line's own start and that a word end edit moves the
            ' line's end time.
            CommitWordEdit(myForm, 1, "WordStart", "0:00.6")
            Assert.Equal(600L, LineWords(myForm, 0)(0).StartTimeMs)
            ' The short input 0:00.6 is written back in the full mm:ss.ff form.
            Assert.Equal("00:00.60", CType(GetField(myForm, "iGridWords"), iGrid).Rows(1).Cells("WordStart").Value)
            CommitWordEdit(myForm, 2, "WordEnd", "00:01.40")
            Assert.Equal(1400, CInt(Cell(myForm.iGridLyrics, 0, "endtime")))
            CommitWordEdit(myForm, 0, "WordStart", "00:00.40")
            Assert.Equal(400, CInt(Cell(myForm.iGridLyrics, 0, "starttime")))
            Assert.Equal("00:00.40", myForm.txtTimeStart.Text)
            Assert.True(myForm.bDirtyFile)
            Dim sOut As String = Path.Combine(Path.GetDirectoryName(myForm.sSelectedFile), "out.lrc")
            CallPrivate(myForm, "DoSaveFile", sOut)
            ' The saved line must carry the line start tag followed directly by the first word's
            ' own tag.
            Assert.Contains(Environment.NewLine & "[00:00.40]<00:00.60>", File.ReadAllText(sOut))
        End Using
    End Sub

    <Fact>
    Public Sub PreviewLightsSungWordsInTheColourOfTheMode()
        Using myForm = StartWithSample(False)
            myForm.IsEnhancedMode = True
            SelectRow(myForm.iGridLyrics, 0)
            ClickOn(myForm.iGridLyrics)
            LineWords(myForm, 0)(0).StartTimeMs = 600
            LineWords(myForm, 0)(1).StartTimeMs = 1000
            ' At 700 ms only the first word, which starts at 600, has been sung; the second word
            ' starts at 1000, so only "first" is wrapped in a colour span.
            CallPrivate(myForm, "DoApplyEnhancedPreview", 700)
            Assert.Equal("<span style=""color:Red;"">first</span> line", myForm.ultraLyricPreview.Value)
            myForm.cmdPreviewColor.PerformClick()
            ' Pressing the colour button switches the preview to a black background. The next
            ' check expects yellow word spans instead of red.
            Assert.Equal(Drawing.Color.Black, myForm.pnlLyricPreview.BackColor)
            CallPrivate(myForm, "DoApplyEnhancedPreview", 1100)
            ' At 1100 ms both words have started, so each word gets its own span.
            Assert.Equal("<span style=""color:Yellow;"">first</span> <span style=""color:Yellow;"">line</span>", myForm.ultraLyricPreview.Value)
        End Using
    End Sub

    <Fact>
    Public Sub PlayPauseSpeedSeekAndStopMoveThePositionShown()
        Using myForm = StartWithSample(True)
            ' At 200% speed, the position should move about twice as fast as the wall clock. The
            ' 1.5 to 2.5 range allows for timer jitter.
            myForm.cbMediaSpeed.SelectedItem = "200%"
            myForm.btMediaPlay.PerformClick()
            Dim myClock = Diagnostics.Stopwatch.StartNew()
            Assert.True(WaitUntil(Function() myForm.iMediaCurrentMs > 800, 3000))
            Assert.InRange(myForm.iMediaCurrentMs / myClock.ElapsedMilliseconds, 1.5, 2.5)
            myForm.btMediaPause.PerformClick()
            Dim iPaused As Long = myForm.iMediaCurrentMs
            Pump(300)
            ' A paused player may drift by at most 100 ms while messages are pumped for 300 ms.
            Assert.InRange(myForm.iMediaCurrentMs, iPaused, iPaused + 100)

            myForm.trackProgress.Value = 4
            ' OnScroll is protected, so it is invoked by reflection to raise Scroll as a user drag
            ' would. A value of 4 is expected to show as 00:04.00.
            GetType(TrackBar).GetMethod("OnScroll", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(myForm.trackProgress, {EventArgs.Empty})
            Pump(200)
            Assert.Equal("00:04.00", myForm.txtPosition2.Text)
            myForm.btMediaStop.PerformClick()
            Assert.Equal("00:00.00", myForm.txtPosition2.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PreviewPausesAtTheLineEndAndNextPreviewsTheNextLine()
        Using myForm = StartWithSample(True)
            SelectRow(myForm.iGridLyrics, 0)
            myForm.cmdPreview.PerformClick()
            Assert.True(WaitUntil(Function() myForm.myPlayer.Paused, 3000))
            Assert.InRange(myForm.iMediaCurrentMs, 1500, 1700)

            myForm.btMediaNext.PerformClick()
            Assert.Equal(1, myForm.iGridLyrics.CurRow.Index)
            Assert.Equal("second line", myForm.ultraLyricPreview.Value)
            Assert.False(myForm.myPlayer.Paused)
            ' Next selects and shows the following line and resumes play from where the pause left
            ' off, without seeking elsewhere.
            Assert.InRange(myForm.iMediaCurrentMs, 1500, 1700)
        End Using
    End Sub

    <Fact>
    Public Sub PlayingPositionSelectsItsLine()
        Using myForm = StartWithSample(False)
            ' Only the position is set here. The form must select the line that covers 2000 ms,
            ' which is row 1, on its own.
            myForm.iMediaCurrentMs = 2000
            Assert.True(WaitUntil(Function() myForm.iGridLyrics.CurRow IsNot Nothing, 2000))
            Assert.Equal(1, myForm.iGridLyrics.CurRow.Index)
        End Using
    End Sub

    <Fact>
    Public Sub WaveformShowsPeaksAndLineSpansAndAClickSeeks()
        Using myForm = StartWithSample(True)
            Dim myRenderer = CType(GetField(myForm, "_waveformRenderer"), WaveformRenderer)
            ' Peaks are filled in asynchronously, so the wait allows up to 20 seconds.
            Assert.True(WaitUntil(Function() myRenderer.Peaks.Length > 0, 20000))
            Dim iHalf As Integer = myRenderer.Peaks.Length \ 2
            ' The sample audio is loud in its first half and near silent in its second half.
            ' Skipping 50 peaks at each edge keeps the transitions out of both checks.
            Assert.True(myRenderer.Peaks.Skip(50).Take(iHalf - 100).Min() > 0.5F)
            Assert.True(myRenderer.Peaks.Skip(iHalf + 50).Max() < 0.05F)
            Assert.Equal(3, myRenderer.Lyrics.Count)
            Assert.Equal(3000.0, myRenderer.Lyrics(1).EndTimeMs)

            Dim myPicture = myForm.picGraph
            GetType(Control).GetMethod("OnMouseClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                Invoke(myPicture, {New MouseEventArgs(MouseButtons.Left, 1, myPicture.ClientSize.Width \ 2, 5, 0)})
            ' A click at the horizontal middle of the graph should seek to half the duration,
            ' within 100 ms.
            Assert.InRange(myForm.iMediaCurrentMs, myForm.iMediaDuration \ 2 - 100, myForm.iMediaDuration \ 2 + 100)
        End Using
    End Sub

    <Fact>
    Public Sub AnAudioFormatWithoutDecoderLeavesTheWaveformBlankAndSaysSo()
        Using myForm = StartMainForm()
            ' Generating a waveform for a format with no decoder should log a message to the
            ' history box and leave the peaks empty.
            CType(GetField(myForm, "_waveformGenerator"), WaveformGenerator).Generate("song.flac", 100)
            Assert.True(WaitUntil(Function() myForm.txtHistory.Text.Contains("Waveform not drawn"), 3000))
            Assert.Empty(CType(GetField(myForm, "_waveformRenderer"), WaveformRenderer).Peaks)
        End Using
    End Sub
End Class
