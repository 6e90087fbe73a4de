Imports LRCmaker

Public Class LyricsEditingTests
    ''' <summary>
    ''' The private catalog whose Items must stay in step with the grid rows.
    ''' </summary>
    Private Shared Function Catalog(myForm As frmMain) As SubtitleCatalog
        Return CType(GetField(myForm, "_LyricsCatalog"), SubtitleCatalog)
    End Function

    ''' <summary>
    ''' Private word timings keyed by row index.
    ''' </summary>
    Private Shared Function Words(myForm As frmMain) As Dictionary(Of Integer, List(Of WordTimestamp))
        Return CType(GetField(myForm, "_WordTimestamps"), Dictionary(Of Integer, List(Of WordTimestamp)))
    End Function

    ''' <summary>
    ''' One word per line, w0 to w2, so merges and deletes can be followed by which word ends up
    ''' under which key.
    ''' </summary>
    Private Shared Sub SetOneWordPerLine(myForm As frmMain)
        For i As Integer = 0 To 2
            Words(myForm)(i) = New List(Of WordTimestamp) From {New WordTimestamp("w" & i, 0)}
        Next
    End Sub

    ''' <summary>
    ''' Renders the dictionary sorted by key as key=words, for example 0=w0+w1,1=w2.
    ''' </summary>
    Private Shared Function WordKeys(myForm As frmMain) As String
        Return String.Join(",", Words(myForm).OrderBy(Function(k) k.Key).Select(Function(k) k.Key & "=" & String.Join("+", k.Value.Select(Function(w) w.Word))))
    End Function

    <Fact>
    Public Sub ClickLoadsTheLineThenApplyAndSetTimeChangeIt()
        Using myForm = StartWithSample(False)
            SelectRow(myForm.iGridLyrics, 1)
            ' The grid click is raised through ClickOn; it loads the row's text, start, end and
            ' preview.
            ClickOn(myForm.iGridLyrics)
            Assert.Equal("second line", myForm.txtInput.Text)
            Assert.Equal("00:01.50", myForm.txtTimeStart.Text)
            Assert.Equal("00:03.00", myForm.txtTimeEnd.Text)
            Assert.Equal("second line", myForm.ultraLyricPreview.Value)

            myForm.txtInput.Text = "changed"
            myForm.cmdApply.PerformClick()
            Assert.Equal("changed", Cell(myForm.iGridLyrics, 1, "text"))
            Assert.Equal("changed", Catalog(myForm).Items(1)._Text)
            Assert.Contains("changed", myForm.txtHistory.Text)

            ' iMediaCurrentMs is the playback position that Set Line Time copies, so 2000 ms shows
            ' as 00:02.00 in the grid, the catalog and the start box.
            myForm.iMediaCurrentMs = 2000
            myForm.cmdSetLineTime.PerformClick()
            Assert.Equal("00:02.00", Cell(myForm.iGridLyrics, 1, "time"))
            Assert.Equal(2000L, Catalog(myForm).Items(1).StartTimeMs)
            Assert.Equal("00:02.00", myForm.txtTimeStart.Text)
            Assert.True(myForm.bDirtyFile)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutACurrentLineTheLineCommandsDoNothing()
        Using myForm = StartWithSample(False)
            ' Index -1 clears the selection and leaves no current row.
            SelectRow(myForm.iGridLyrics, -1)
            myForm.txtInput.Text = "changed"
            myForm.iMediaCurrentMs = 2000
            For Each myItem As ToolStripMenuItem In {myForm.mnuEditMergePrev, myForm.mnuEditMergeNext, myForm.mnuEditCopy, myForm.mnuEditDelete}
                myItem.PerformClick()
            Next
            myForm.cmdApply.PerformClick()
            myForm.cmdSetLineTime.PerformClick()
            ' With no current row every command, Apply and Set Line Time included, leaves text,
            ' times and the dirty flag alone.
            Assert.Equal({"first line", "second line", "third line"}, Enumerable.Range(0, 3).Select(Function(i) Cell(myForm.iGridLyrics, i, "text")).ToArray())
            Assert.Equal(1500, CInt(Cell(myForm.iGridLyrics, 1, "starttime")))
            Assert.False(myForm.bDirtyFile)
        End Using
    End Sub

    <Fact>
    Public Sub MergeWithPreviousAndNextJoinLinesCatalogAndWords()
        Using myForm = StartWithSample(False)
            SetOneWordPerLine(myForm)
            SelectRow(myForm.iGridLyrics, 0)
            ' Row 0 has nothing before it, so Merge Previous changes nothing.
            myForm.mnuEditMergePrev.PerformClick()
            Assert.Equal(3, myForm.iGridLyrics.Rows.Count)

            SelectRow(myForm.iGridLyrics, 1)
            ' Row 1 joins row 0 with a space and the merged line takes row 1's end, 00:03.00; the
            ' word lists join and later keys move down by one, while the remaining row's Index
            ' cell still reads 2.
            myForm.mnuEditMergePrev.PerformClick()
            Assert.Equal(2, myForm.iGridLyrics.Rows.Count)
            Assert.Equal("first line second line", Cell(myForm.iGridLyrics, 0, "text"))
            Assert.Equal("00:03.00", Cell(myForm.iGridLyrics, 0, "FormattedEndTime"))
            Assert.Equal(2, CInt(Cell(myForm.iGridLyrics, 1, "Index")))
            Assert.Equal("0=w0+w1,1=w2", WordKeys(myForm))
            Assert.Equal(2, Catalog(myForm).Items.Count)

            SelectRow(myForm.iGridLyrics, 0)
            ' Merging the two remaining lines keeps the first start, 500 ms, and the last line's
            ' end, 6000 ms, with all three words under key 0.
            myForm.mnuEditMergeNext.PerformClick()
            Assert.Equal(1, myForm.iGridLyrics.Rows.Count)
            Assert.Equal("first line second line third line", Catalog(myForm).Items(0)._Text)
            Assert.Equal(500L, Catalog(myForm).Items(0).StartTimeMs)
            Assert.Equal(6000L, Catalog(myForm).Items(0).EndTimeMs)
            Assert.Equal("0=w0+w1+w2", WordKeys(myForm))
        End Using
    End Sub

    <Fact>
    Public Sub RenameAddCopyAndDeleteKeepGridCatalogAndWordsInStep()
        Using myForm = StartWithSample(False)
            SelectRow(myForm.iGridLyrics, 0)
            Dim sOld As String = Nothing
            WhenDialogShows(Of frmRenameLine)(
                Sub(d)
                    sOld = d.OldValue
                    d.NewValue = "renamed"
                    d.btOK.PerformClick()
                End Sub)
            ' Rename shows the old text in the dialog and the new text reaches the catalog.
            myForm.mnuEditRenameLine.PerformClick()
            Assert.Equal("first line", sOld)
            Assert.Equal("renamed", Catalog(myForm).Items(0)._Text)

            ' Add gives a fourth row; Copy then makes a fifth catalog item, leaving renamed as the
            ' text of row 1.
            myForm.cmLyricsAdd.PerformClick()
            Assert.Equal(4, myForm.iGridLyrics.Rows.Count)
            Assert.Equal("00:03.50", Cell(myForm.iGridLyrics, 1, "FormattedEndTime"))
            myForm.cmLyricsCopy.PerformClick()
            Assert.Equal("renamed", Cell(myForm.iGridLyrics, 1, "text"))
            Assert.Equal(5, Catalog(myForm).Items.Count)

            myForm.mnuFileNew.PerformClick()
            ' New empties the form and the sample is opened again, so the delete check starts from
            ' three plain lines.
            CallPrivate(myForm, "DoOpenFile", MakeSongFiles(SampleLrc, False))
            SetOneWordPerLine(myForm)
            SelectRow(myForm.iGridLyrics, 1)
            ' Delete asks first; Yes removes row 1, makes third line current, keeps its Index cell
            ' at 2 and moves its words from key 2 to key 1.
            AnswerMessageBox("Yes")
            myForm.mnuEditDelete.PerformClick()
            Assert.Equal("third line", myForm.iGridLyrics.CurRow.Cells("text").Value)
            Assert.Equal(2, CInt(Cell(myForm.iGridLyrics, 1, "Index")))
            Assert.Equal("0=w0,1=w2", WordKeys(myForm))
        End Using
    End Sub

    <Fact>
    Public Sub AdjustTimesShiftsSelectionForwardOrAllLines()
        Using myForm = StartWithSample(False)
            ' Answers the Adjust Times dialog with a shift in milliseconds and a scope radio
            ' button.
            Dim Adjust = Sub(ms As Integer, pick As Func(Of frmAdjustTimes, RadioButton))
                             WhenDialogShows(Of frmAdjustTimes)(
                                 Sub(d)
                                     d.numAdjustMs.Value = ms
                                     pick(d).Checked = True
                                     d.btOK.PerformClick()
                                 End Sub)
                             myForm.mnuSyncAdjustTimes.PerformClick()
                         End Sub
            ' Start times of the three rows, joined by commas.
            Dim Starts = Function() String.Join(",", Enumerable.Range(0, 3).Select(Function(i) Cell(myForm.iGridLyrics, i, "starttime")))

            Dim bOfferedWithoutSelection As Boolean = True
            SelectRow(myForm.iGridLyrics, -1)
            ' With no row selected the selection-only choice is disabled; a zero shift of all
            ' lines changes nothing.
            Adjust(0, Function(d)
                          bOfferedWithoutSelection = d.rbSelectionOnly.Enabled
                          Return d.rbAllLines
                      End Function)
            Assert.False(bOfferedWithoutSelection)

            SelectRow(myForm.iGridLyrics, 1)
            myForm.iGridLyrics.Rows(2).Selected = True
            ' Rows 1 and 2 selected with +100: 1500 becomes 1600 and 3000 becomes 3100, while row
            ' 0 stays at 500.
            Adjust(100, Function(d) d.rbSelectionOnly)
            Assert.Equal("500,1600,3100", Starts())
            SelectRow(myForm.iGridLyrics, 2)
            ' From current row 2 forward, -200 moves only 3100 to 2900.
            Adjust(-200, Function(d) d.rbSelectionAndForward)
            Assert.Equal("500,1600,2900", Starts())
            ' -1000 on all lines: 1600 becomes 600 and 2900 becomes 1900, while 500 stops at 0
            ' instead of going negative.
            Adjust(-1000, Function(d) d.rbAllLines)
            Assert.Equal("0,600,1900", Starts())
            Assert.Equal(1900L, Catalog(myForm).Items(2).StartTimeMs)
        End Using
    End Sub
End Class
