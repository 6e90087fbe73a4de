Imports LRCmaker

''' <summary>
''' Each test opens its own form and temporary song folder; iOptionEditor and iOptionLength are not
''' form members, so every test that saves sets them first.
''' </summary>
Public Class FileTests
    ''' <summary>
    ''' Joins the lines with Environment.NewLine and adds one more at the end, so Lines("a", "b") is
    ''' a, newline, b, newline, matching a saved file in which every line ends in a break.
    ''' </summary>
    Private Shared Function Lines(ParamArray text() As String) As String
        Return String.Join(Environment.NewLine, text) & Environment.NewLine
    End Function

    <Fact>
    Public Sub OpenPairsLyricsAndAudioAndFillsRowsAndMeta()
        Using myForm = StartMainForm()
            Dim sLrc As String = MakeSongFiles(SampleLrc, True)
            ' The .mp3 path is opened, yet sSelectedFile ends as the .lrc beside it and
            ' lblMediaFile names the MP3, so opening either file of a pair loads both.
            CallPrivate(myForm, "DoOpenFile", Path.ChangeExtension(sLrc, "mp3"))
            Assert.Equal(3, myForm.iGridLyrics.Rows.Count)
            Assert.Equal("second line", Cell(myForm.iGridLyrics, 1, "text"))
            ' A line ends where the next begins: the second line starts at 00:01.50 and the third
            ' at 00:03.00, so its end reads 00:03.00.
            Assert.Equal("00:03.00", Cell(myForm.iGridLyrics, 1, "FormattedEndTime"))
            Assert.Equal("Tone Test", myForm.lblMetaInfo.Text)
            Assert.Equal("song.mp3", myForm.lblMediaFile.Text)
            ' A range rather than an exact figure, since the duration in milliseconds comes from
            ' reading the MP3 itself.
            Assert.InRange(myForm.iMediaDuration, 5500, 6500)
            Assert.Equal(sLrc, myForm.sSelectedFile)
            Assert.Equal("LrcMaker - song.lrc", myForm.Text)

            ' A line with two tags, such as a repeated chorus, takes both of its places in time.
            CallPrivate(myForm, "DoOpenFile", MakeSongFiles(Lines("[00:01.00][00:05.00]chorus", "[00:03.00]verse"), False))
            ' Sorted by time the rows are chorus at 01.00, verse at 03.00 and chorus at 05.00, so
            ' the verse lands in row 1 and ends where the second chorus begins.
            Assert.Equal("verse", Cell(myForm.iGridLyrics, 1, "text"))
            Assert.Equal("00:03.00", Cell(myForm.iGridLyrics, 0, "FormattedEndTime"))
            Assert.Equal("00:05.00", Cell(myForm.iGridLyrics, 1, "FormattedEndTime"))
        End Using
    End Sub

    <Fact>
    Public Sub SaveAsWritesLrcAndWithWordTimingsElrc()
        Using myForm = StartWithSample(False)
            ' Option 0 for both writes the program's own name as editor in place of Someone from
            ' the file, and keeps the 00:09 length read from the file.
            iOptionEditor = 0
            iOptionLength = 0
            Dim sOut As String = Path.Combine(Path.GetDirectoryName(myForm.sSelectedFile), "out.lrc")
            CallPrivate(myForm, "DoSaveFile", sOut)
            Dim sHeader As String = Lines("[ti:Tone Test]", "[ar:Test Artist]", "[al:Test Album]", "[re:LrcMaker]", "[length:00:09]")
            Assert.Equal(sHeader & Lines("[00:00.50]first line", "[00:01.50]second line", "[00:03.00]third line"), File.ReadAllText(sOut))
            Assert.Equal("LrcMaker - out.lrc", myForm.Text)

            myForm.IsEnhancedMode = True
            ' Word timings live in a private dictionary keyed by row index; filling only key 1
            ' gives word tags to the second line alone.
            Dim myWords = CType(GetField(myForm, "_WordTimestamps"), Dictionary(Of Integer, List(Of WordTimestamp)))
            myWords(1) = New List(Of WordTimestamp) From {New WordTimestamp("second", 1500), New WordTimestamp("line", 2100)}
            CallPrivate(myForm, "DoSaveFile", sOut)
            ' 1500 ms becomes <00:01.50> and 2100 ms becomes <00:02.10>, each placed before its
            ' word; lines with no entry stay in plain LRC form.
            Assert.Equal(sHeader & Lines("[00:00.50]first line", "[00:01.50]<00:01.50>second <00:02.10>line", "[00:03.00]third line"), File.ReadAllText(sOut))
        End Using
    End Sub

    <Fact>
    Public Sub SaveKeepsEditorAndCorrectsLengthPerOptions()
        Using myForm = StartWithSample(True)
            Dim sOut As String = Path.Combine(Path.GetDirectoryName(myForm.sSelectedFile), "out.lrc")
            ' Editor option 1 keeps [re:Someone] and length option 1 keeps the file's 00:09, while
            ' option 2 on the next save replaces it with the roughly six-second MP3 duration.
            iOptionEditor = 1
            iOptionLength = 1
            CallPrivate(myForm, "DoSaveFile", sOut)
            Assert.Contains("[re:Someone]" & Environment.NewLine & "[length:00:09]", File.ReadAllText(sOut))
            iOptionLength = 2
            CallPrivate(myForm, "DoSaveFile", sOut)
            Assert.Contains("[length:00:06]", File.ReadAllText(sOut))
        End Using
    End Sub

    <Fact>
    Public Sub OptionsDialogSavesAndStartReadsThemBack()
        Using myForm = StartMainForm()
            Try
                ' The answer is queued before the click because the options dialog is modal and
                ' PerformClick returns only after it closes.
                WhenDialogShows(Of frmFileOptions)(
                    Sub(d)
                        d.rbEditorKeep.Checked = True
                        d.rbLengthCorrect.Checked = True
                        d.btOK.PerformClick()
                    End Sub)
                myForm.mnuFileOptions.PerformClick()
                ' Zeroing first proves that LoadFileOptions reads the stored values back rather
                ' than leaving the ones the dialog set.
                iOptionEditor = 0
                iOptionLength = 0
                LoadFileOptions()
                Assert.Equal(1, iOptionEditor)
                Assert.Equal(2, iOptionLength)
            Finally
                ' Stored options are reset to 0 and saved again so later runs start from the same
                ' settings.
                iOptionEditor = 0
                iOptionLength = 0
                SaveFileOptions()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub RevertDropsAnEditAndNewEmptiesTheEditor()
        Using myForm = StartWithSample(True)
            SelectRow(myForm.iGridLyrics, 0)
            myForm.txtInput.Text = "edited"
            myForm.cmdApply.PerformClick()
            Assert.True(myForm.bDirtyFile)
            ' The edit left the file dirty, so Revert asks first; Yes reloads the file from disk
            ' and clears the flag.
            AnswerMessageBox("Yes")
            myForm.mnuFileRevert.PerformClick()
            Assert.Equal("first line", Cell(myForm.iGridLyrics, 0, "text"))
            Assert.False(myForm.bDirtyFile)

            myForm.mnuFileNew.PerformClick()
            Assert.Equal(0, myForm.iGridLyrics.Rows.Count)
            Assert.Equal("", myForm.lblMetaInfo.Text)
            Assert.False(myForm.bMediaReady)
            Assert.Equal("No Media", myForm.lblMediaFile.Text)
            Assert.Equal("LrcMaker", myForm.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExitAsksBeforeDroppingUnsavedChanges()
        Using myForm = StartMainForm()
            myForm.bDirtyFile = True
            ' No leaves the form open; Pump gives any pending close a chance to run before
            ' IsDisposed is checked.
            AnswerMessageBox("No")
            myForm.mnuFileExit.PerformClick()
            Pump(50)
            Assert.False(myForm.IsDisposed)
            myForm.bDirtyFile = False
            ' With nothing unsaved, Exit closes without a prompt, so no answer is queued here.
            myForm.mnuFileExit.PerformClick()
            Assert.True(myForm.IsDisposed)
        End Using
    End Sub

    <Fact>
    Public Sub TimeTextIsReadAsWrittenAndBadTextGivesZero()
        ' 83456 ms is 1:23.456; hundredths are cut, not rounded, so .456 shows as .45 and reading
        ' it back gives 83450.
        Assert.Equal("01:23.45", FormatLrcTime(83456))
        Assert.Equal(83450, ParseLrcTimeInput(FormatLrcTime(83456)))
        ' Surrounding spaces are trimmed and a missing fraction reads as zero; one minute digit is
        ' accepted and three fraction digits are taken as milliseconds.
        Assert.Equal(83000, ParseLrcTimeInput(" 01:23 "))
        Assert.Equal(83456, ParseLrcTimeInput("1:23.456"))
        ' Nothing, an empty string, a stray letter, a time with no minutes and a second dot all
        ' give 0 rather than an exception.
        For Each sBad In {"", Nothing, "1:2x", "83.45", "00:00.5.5"}
            Assert.Equal(0, ParseLrcTimeInput(sBad))
        Next
    End Sub

    <Fact>
    Public Sub PropertiesEditMetaAndSwitchOnElrc()
        Using myForm = StartWithSample(False)
            Dim sSeen As String = Nothing
            WhenDialogShows(Of frmMetaProperties)(
                Sub(d)
                    ' The dialog opens holding the title and editor read from the file.
                    sSeen = d.MetaTitle & "|" & d.MetaEditor
                    d.MetaTitle = "New Title"
                    d.EnhancedMode = True
                    d.btOK.PerformClick()
                End Sub)
            ClickLink(myForm.lnkProperties)
            Assert.Equal("Tone Test|Someone", sSeen)
            Assert.Equal("New Title", myForm.lblMetaInfo.Text)
            Assert.Equal("New Title", myForm.myTimeline.Title)
            Assert.True(myForm.IsEnhancedMode)
            ' Turning on eLRC renames the first lyrics tab and marks the file dirty.
            Assert.Equal("Lyrics - eLRC", myForm.ultraTabs4.Tabs(0).Text)
            Assert.True(myForm.bDirtyFile)
        End Using
    End Sub
End Class
