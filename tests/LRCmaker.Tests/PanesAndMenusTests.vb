Imports LRCmaker

Public Class PanesAndMenusTests
    <Fact>
    Public Sub RawTextBecomesLinesThatArePushedToTheLyricsInTurn()
        Using myForm = StartMainForm()
            ' The blank middle line is dropped and " beta " is trimmed, leaving three lines, and
            ' the view switches to the lines tab.
            myForm.txtRaw.Text = "alpha" & vbLf & "   " & vbLf & " beta " & vbLf & "gamma"
            myForm.btConvertRaw.PerformClick()
            Assert.Equal(3, myForm.iGridLines.Rows.Count)
            Assert.Same(myForm.ultraTabs3.Tabs(1), myForm.ultraTabs3.SelectedTab)

            ' Each push moves the current line into the lyrics at the playback position and
            ' advances to the next, so beta gets 00:04.00 and gamma becomes current.
            myForm.btPushLyrics.PerformClick()
            myForm.iMediaCurrentMs = 4000
            myForm.btPushLyrics.PerformClick()
            Assert.Equal("alpha", Cell(myForm.iGridLyrics, 0, "text"))
            Assert.Equal("beta", Cell(myForm.iGridLyrics, 1, "text"))
            Assert.Equal("00:04.00", Cell(myForm.iGridLyrics, 1, "time"))
            Assert.Equal("gamma", myForm.iGridLines.CurRow.Cells("text").Value)

            ' Clear Line removes only the current line; Clear Lines then empties the grid and
            ' Clear empties the raw text.
            myForm.btClearLine.PerformClick()
            Assert.Equal(2, myForm.iGridLines.Rows.Count)
            myForm.btClearLines.PerformClick()
            Assert.Equal(0, myForm.iGridLines.Rows.Count)
            myForm.mnuRawClear.PerformClick()
            Assert.Equal("", myForm.txtRaw.Text)
        End Using
    End Sub

    <Fact>
    Public Sub BlankRawTextConvertsToNothing()
        Using myForm = StartMainForm()
            ' Whitespace-only text yields no lines, so the push adds nothing and the tab does not
            ' change.
            myForm.txtRaw.Text = " " & vbLf & vbLf
            myForm.btConvertRaw.PerformClick()
            myForm.btPushLyrics.PerformClick()
            Assert.Equal(0, myForm.iGridLines.Rows.Count)
            Assert.Equal(0, myForm.iGridLyrics.Rows.Count)
            Assert.Same(myForm.ultraTabs3.Tabs(0), myForm.ultraTabs3.SelectedTab)
        End Using
    End Sub

    <Fact>
    Public Sub WindowLanguageHelpAndOnlineItemsDoTheirWork()
        Using myForm = StartMainForm()
            Assert.True(myForm.mnuWindowUnsync.Checked)
            ' Unchecking the unsynced window hides its pane and clears bWindowSync; History
            ' toggles the other splitter's pane on each click.
            myForm.mnuWindowUnsync.PerformClick()
            myForm.mnuWindowHistory.PerformClick()
            Assert.True(myForm.SplitContainer1.Panel1Collapsed)
            Assert.True(myForm.SplitContainer2.Panel1Collapsed)
            Assert.False(myForm.mnuWindowHistory.Checked Or myForm.bWindowSync)
            myForm.mnuWindowHistory.PerformClick()
            Assert.False(myForm.SplitContainer2.Panel1Collapsed)

            ' Hebrew sets the form right to left with only its own item checked; English sets it
            ' back.
            myForm.mnuLanguageHeb.PerformClick()
            Assert.Equal(RightToLeft.Yes, myForm.RightToLeft)
            Assert.True(myForm.mnuLanguageHeb.Checked And Not myForm.mnuLanguageEng.Checked)
            myForm.mnuLanguageEng.PerformClick()
            Assert.Equal("English", myForm.sDisplayLanguage)
            Assert.Equal(RightToLeft.No, myForm.RightToLeft)

            Dim sShown As New List(Of String)
            For Each myItem In {myForm.mnuHelpAbout, myForm.mnuOnlineGenerate, myForm.mnuOnlineSubtitle}
                ' Any form matches, since each item shows a different dialog; its title and the
                ' text of its direct controls are recorded, then it is closed with OK or Close.
                WhenDialogShows(Function(f) True,
                                Sub(f)
                                    sShown.Add(f.Text & "|" & String.Join(",", f.Controls.OfType(Of Control).Select(Function(c) c.Text)))
                                    FindButton(f, If(myItem Is myForm.mnuHelpAbout, "OK", "Close")).PerformClick()
                                End Sub)
                myItem.PerformClick()
            Next
            Assert.Equal("About|OK", sShown(0))
            Assert.Equal("Generate Lyrics with AI|Close", sShown(1))
            Assert.Equal("Subtitle Edit|Close", sShown(2))
        End Using
    End Sub
End Class
