' Keeps a lyrics grid in step with audio playback and supports editing the lines. A timer tick
' compares the player position with the time window of the current line. When the position leaves
' that window, RefreshLyrics rescans _LyricsCatalog for a line that covers the position and
' highlights the matching grid row. Editing actions (rename, add, copy, delete, merge, mass time
' shift) change grid rows and catalog items at the same position. They renumber the grid's 1-based
' "Index" column and each catalog _Index, set bDirtyFile, refresh the caption and call
' SyncWaveformLyrics. In enhanced mode a second grid lists the words of one line from
' _WordTimestamps, which is keyed by the 0-based line index and must be re-keyed whenever lines
' are removed.
Imports System.ComponentModel
Imports System.IO
Imports PVS.MediaPlayer
Imports TenTec.Windows.iGridLib

Partial Public Class frmMain
	Inherits System.Windows.Forms.Form

#Region "Lyrics Synchronization with Audio Playback"
	'----------------------------------------------------------------------
	'   Core Lyric and Playback Synchronization
	'----------------------------------------------------------------------
	Private WithEvents iGridWords As TenTec.Windows.iGridLib.iGrid

	''' <summary>
	''' Unhighlights the previous hot row, then returns the catalog position of the first item whose
	''' open interval (StartTimeMs, EndTimeMs) contains the playback position, or -1. On a match it
	''' caches TriggerTimeMs and EndTimeMs as the window the timer watches. Example: items 1000–3000
	''' and 2500–4000 at position 2800 give 0, because the loop stops at the first match. At exactly
	''' 1000 nothing matches, because both comparisons are strict.
	''' </summary>
	Private Function FindHotLyrics() As Integer
		Dim bFound As Boolean = False
		Dim iFind As Integer = -1
		If _HotLine > -1 Then
			ApplyRowStyle(_HotLine, False)

		End If
		iFind = -1

		' At position zero nothing is highlighted, and the cached window keeps whatever values it
		' had.
		If iMediaCurrentMs = 0 Then
			Return iFind
		End If

		For Each myItem In _LyricsCatalog.Items
			If iMediaCurrentMs < myItem.EndTimeMs AndAlso iMediaCurrentMs > myItem.StartTimeMs Then
				'catch overlaps  
				bFound = True
				' The catalog position is returned and later used as a grid row index, so the two
				' lists must stay in the same order.
				iFind = _LyricsCatalog.Items.IndexOf(myItem)
				_CurrentTextStart = myItem.TriggerTimeMs
				_CurrentTextEnd = myItem.EndTimeMs
				_CurrentLyricsIndex = iFind
				If bFound Then Exit For
			End If
		Next

		'BORDERS
		If bFound Then
			ApplyRowStyle(iFind, True)
		End If
		Return iFind
	End Function
	''' <summary>
	''' Negative or past-the-end indices are ignored, so a -1 hot line or an index left over from a
	''' deletion does nothing. Making a row hot deselects the previous current row, moves CurRow,
	''' scrolls the row into view and selects it. Turning it off only clears its selection and
	''' leaves CurRow where it is.
	''' </summary>
	Private Sub ApplyRowStyle(index As Integer, hot As Boolean)
		If index >= 0 Then
			If index < iGridLyrics.Rows.Count Then
				Select Case hot
					Case True
						If Not IsNothing(iGridLyrics.CurRow) Then
							iGridLyrics.CurRow.Selected = False
						End If
						iGridLyrics.CurRow = iGridLyrics.Rows(index)
						iGridLyrics.Rows(index).EnsureVisible
						iGridLyrics.Rows(index).Selected = True
					Case False
						iGridLyrics.Rows(index).Selected = False
				End Select
			End If
		End If
	End Sub
	'----------------------------------------------------------------------
	Private Sub tmrLyrics_Tick(sender As System.Object, e As System.EventArgs) Handles tmrLyrics.Tick
		'Fix Marking the first lyrics in red
		If bAutoSync Then
			' The window cached by FindHotLyrics is checked in both directions, so running past a
			' line or seeking backwards both force a rescan. After ResetLyricsSync both bounds are
			' -1, so any positive position is past the end and a rescan runs on every tick until
			' some line matches.
			If iMediaCurrentMs > _CurrentTextEnd Then
				_bTextChange = True
			End If

			'CHECK FOR OVERLAPPING TIME start
			If iMediaCurrentMs < _CurrentTextStart Then
				_bTextChange = True
			End If

			If _bTextChange Then
				RefreshLyrics()
				_bTextChange = False
			End If
		End If
	End Sub

	''' <summary>
	''' Only acts while auto-sync is on. The stored hot line becomes -1 whenever no line covers the
	''' current position.
	''' </summary>
	Private Sub RefreshLyrics()
		If bAutoSync Then
			'TURN OFF Current hot line
			If _HotLine > -1 Then
				ApplyRowStyle(_HotLine, False)
			End If
			_HotLine = FindHotLyrics()
		End If
	End Sub
	Private Sub chkAutoSync_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAutoSync.CheckedChanged

	End Sub

	Private Sub chkAutoPreview_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAutoPreview.CheckedChanged

	End Sub
	''' <summary>
	''' The flag is updated only on Click. Setting Checked from code raises CheckedChanged, whose
	''' handler is empty, so bAutoSync does not change in that case.
	''' </summary>
	Private Sub chkAutoSync_Click(sender As System.Object, e As System.EventArgs) Handles chkAutoSync.Click
		bAutoSync = chkAutoSync.Checked
	End Sub

	Private Sub chkAutoPreview_Click(sender As System.Object, e As System.EventArgs) Handles chkAutoPreview.Click

	End Sub

	'----------------------------------------------------------------------
	'   AUDIO PLAYER GUI EVENTS
	'----------------------------------------------------------------------
	'--- GUI events
	Private Sub btMediaPlay_Click(sender As System.Object, e As System.EventArgs) Handles btMediaPlay.Click
		DoMediaPlay()
	End Sub

	Private Sub btMediaPause_Click(sender As System.Object, e As System.EventArgs) Handles btMediaPause.Click
		DoMediaPause()
	End Sub

	Private Sub btMediaStop_Click(sender As System.Object, e As System.EventArgs) Handles btMediaStop.Click
		DoMediaStop()
	End Sub

	Private Sub btMediaRestart_Click(sender As System.Object, e As System.EventArgs) Handles btMediaRestart.Click
		DoMediaRestart()
	End Sub

	Private Sub btMediaBack_Click(sender As System.Object, e As System.EventArgs) Handles btMediaBack.Click
		DoMediaBack()
	End Sub

	Private Sub btMediaNext_Click(sender As System.Object, e As System.EventArgs) Handles btMediaNext.Click
		DoMediaNext()
	End Sub


	''' <summary>
	''' Setting both bounds to -1 and raising _bTextChange makes the next timer tick rescan from
	''' scratch. Selections and CurRow are cleared only when the grid has rows.
	''' </summary>
	Private Sub ResetLyricsSync()
		'reset hot line
		_HotLine = -1
		_CurrentTextStart = -1
		_CurrentTextEnd = -1
		_bTextChange = True
		If iGridLyrics.Rows.Count > 0 Then
			DoClearLyricsRowSelections()
			iGridLyrics.CurRow = Nothing
		End If
	End Sub

	''' <summary>
	''' Rewinds to zero, then clears the lyric highlight state only when there are lyrics rows to
	''' reset.
	''' </summary>
	Private Sub DoMediaRestart()
		UnsetPauseTrigger()
		DoMediaJumpTo(0)
		If myPlayer.Paused Then
			DoMediaPause()
		End If

		If iGridLyrics.Rows.Count > 0 Then
			ResetLyricsSync()
		End If
	End Sub

	''' <summary>
	''' Walks every row only when at least one row is selected.
	''' </summary>
	Private Sub DoClearLyricsRowSelections()
		If iGridLyrics.SelectedRows.Count > 0 Then
			For Each myRow In iGridLyrics.Rows
				If myRow.Selected Then
					myRow.Selected = False
				End If
			Next
		End If
	End Sub

	''' <summary>
	''' The pause mark is reset to a fixed value, and the pause trigger follows the auto-preview
	''' checkbox. If the player is paused, it is resumed after moving to the previous lyric, so the
	''' jump is heard at once.
	''' </summary>
	Private Sub DoMediaBack()
		iPauseMark = 9999999
		If chkAutoPreview.Checked Then
			bPauseTrigger = True
		Else : bPauseTrigger = False
		End If

		bForceResume = True
		DoNavigatePreviousLyric()
		If myPlayer.Paused Then
			DoMediaResume()
		End If
	End Sub

	''' <summary>
	''' Same steps as DoMediaBack, but moves to the next lyric.
	''' </summary>
	Private Sub DoMediaNext()
		iPauseMark = 9999999
		If chkAutoPreview.Checked Then
			bPauseTrigger = True
		Else : bPauseTrigger = False
		End If
		bForceResume = True
		DoNavigateNextLyric()
		If myPlayer.Paused Then
			DoMediaResume()
		End If
	End Sub
	''' <summary>
	''' Switches the pause button to the hot pause image before unpausing, so the button shows that
	''' playback is running.
	''' </summary>
	Private Sub DoMediaResume()
		btMediaPause.Appearance.Image = btPauseHot.Appearance.Image
		myPlayer.Paused = False
	End Sub

	Private Sub trackProgress_Scroll(sender As System.Object, e As System.EventArgs) Handles trackProgress.Scroll
		' The track bar works in whole seconds and the player jump works in milliseconds. For
		' example, 42 becomes 42000. Converting to Long before multiplying keeps the product in
		' Long arithmetic.
		DoMediaJumpTo(CLng(trackProgress.Value) * 1000)
	End Sub

	Private Sub trackProgress_Click(sender As System.Object, e As System.EventArgs) Handles trackProgress.Click
		UnsetPauseTrigger()
	End Sub

	''' <summary>
	''' bManualTransition is raised only while DoApplyPreview runs and is cleared straight
	''' afterwards. Focus then goes back to the input box.
	''' </summary>
	Private Sub cmdPreview_Click(sender As System.Object, e As System.EventArgs) Handles cmdPreview.Click
		bPauseTrigger = True
		bManualTransition = True
		bForceResume = True
		DoApplyPreview()
		bManualTransition = False
		FocusInput()
	End Sub

	Private Sub cbMediaSpeed_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbMediaSpeed.SelectedIndexChanged
		' The selected item is matched as text. Any entry not listed here, including none
		' selected, falls back to normal speed. For example, "150%" gives 1.5, which is passed to
		' the player as a Single.
		Select Case cbMediaSpeed.SelectedItem
			Case "200%"
				dMediaPlaybackSpeed = 2
			Case "150%"
				dMediaPlaybackSpeed = 1.5

			Case "125%"
				dMediaPlaybackSpeed = 1.25

			Case "50%"
				dMediaPlaybackSpeed = 0.5
			Case "75%"
				dMediaPlaybackSpeed = 0.75

			Case Else
				dMediaPlaybackSpeed = 1
		End Select

		' While playing, the rate is changed between a pause and an unpause. A paused player only
		' has its rate set, so it stays paused.
		If myPlayer.Paused Then
			myPlayer.Speed.Rate = CSng(dMediaPlaybackSpeed)
		Else
			myPlayer.Paused = True
			myPlayer.Speed.Rate = CSng(dMediaPlaybackSpeed)
			myPlayer.Paused = False
		End If
	End Sub

	'----------------------------------------------------------------------
	'   LYRICS FILE SERVICES
	'----------------------------------------------------------------------
	Private Sub mnuEditRenameLine_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditRenameLine.Click, cmLyricsRename.Click
		' Needs a current row. Playback is paused first, so the position does not move while the
		' dialog is open.
		If iGridLyrics.CurRow IsNot Nothing Then
			'stop playing if media already playing
			If Not myPlayer Is Nothing Then
				If myPlayer.Playing Then
					If Not myPlayer.Paused Then DoMediaPause()
				End If
			End If

			Dim sOldValue As String = ""
			If iGridLyrics.CurRow.Cells("text").Value IsNot Nothing Then
				sOldValue = iGridLyrics.CurRow.Cells("text").Value.ToString
			End If
			Using myEditor As New frmRenameLine
				myEditor.OldValue = sOldValue
				myEditor.NewValue = sOldValue
				Dim myResult As DialogResult = myEditor.ShowDialog(Me)
				If myResult = Windows.Forms.DialogResult.OK Then
					Dim myNewText As String = myEditor.NewValue
					iGridLyrics.CurRow.Cells("text").Value = myNewText

					'2021-10-23 now update LyricsCatalog
					Dim idx As Integer = -1
					' The grid "Index" is 1-based, so Index 3 maps to catalog item 2. A missing or
					' non-numeric Index leaves idx at -1, and the catalog is left alone.
					If iGridLyrics.CurRow.Cells("Index").Value IsNot Nothing Then Integer.TryParse(iGridLyrics.CurRow.Cells("Index").Value.ToString, idx)
					If idx >= 1 AndAlso idx - 1 < _LyricsCatalog.Items.Count Then
						_LyricsCatalog.Items(idx - 1)._Text = myNewText
					End If
					'END 2021-10-23

					If _HotLine = iGridLyrics.CurRow.Index Then
						Dim sPreviewText As String = myNewText
						sPreviewText = sPreviewText.Replace("<br>", "<br />")
						sPreviewText = sPreviewText.Replace("<br/>", "<br />")
						sPreviewText = sPreviewText.Replace("<BR>", "<BR />")
						sPreviewText = sPreviewText.Replace("<BR/>", "<BR />")

						sPreviewText = sPreviewText.Replace("<hr>", "<hr/>")
						sPreviewText = sPreviewText.Replace("<HR>", "<HR/>")
						ultraLyricPreview.Value = sPreviewText
						txtInput.Text = myNewText
					End If


					' The caption is rebuilt after the dirty flag is set, so it can show the
					' unsaved state.
					bDirtyFile = True
					Me.Text = MyCaption()
				End If
			End Using
		End If
	End Sub

	Private Sub mnuEditCopy_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditCopy.Click
		DoLyricsCopy()
	End Sub

	Private Sub mnuEditDelete_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditDelete.Click
		DoLyricsDelete()
	End Sub

	Private Sub mnuEditMergePrev_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditMergePrev.Click
		DoLyricsMergePrevious()
	End Sub

	Private Sub mnuEditMergeNext_Click(sender As System.Object, e As System.EventArgs) Handles mnuEditMergeNext.Click
		DoLyricsMergeNext()
	End Sub

	Private Sub cmLyricsCopy_Click(sender As System.Object, e As System.EventArgs) Handles cmLyricsCopy.Click
		DoLyricsCopy()
	End Sub

	Private Sub cmLyricsMergeNext_Click(sender As System.Object, e As System.EventArgs)
		DoLyricsMergeNext()
	End Sub

	Private Sub cmLyricsMergePrevious_Click(sender As System.Object, e As System.EventArgs)
		DoLyricsMergePrevious()
	End Sub


	Private Sub cmLyricsAdd_Click(sender As System.Object, e As System.EventArgs) Handles cmLyricsAdd.Click
		DoLyricsAdd()
	End Sub
	''' <summary>
	''' The new line goes after the current row, or at the end. When playback has started it spans
	''' 2000 ms from the position: at 12345 it runs 12345–14345 with duration "2.000". Otherwise it
	''' spans 500–3500. The grid row and the catalog item are added at the same position, and both
	''' lists are renumbered from 1.
	''' </summary>
	Private Sub DoLyricsAdd(Optional sText As String = "")
		'New lyric line is created AFTER the selected row, if there are no selected rows, it will be created BELOW the last line.
		Dim iRowIndex As Integer = iGridLyrics.Rows.Count
		If Not IsNothing(iGridLyrics.CurRow) Then
			iRowIndex = iGridLyrics.CurRow.Index + 1
		End If
		Dim iStart As Integer = 0
		Dim iEnd As Integer = 0
		Dim iDuration As Integer = 0

		If iMediaCurrentMs > 0 Then
			iStart = iMediaCurrentMs

			iDuration = 2000
			iEnd = iStart + iDuration
		Else
			iStart = 500
			iDuration = 3000
			iEnd = iStart + iDuration
		End If

		Dim myRow As iGRow
		' An insert position equal to the row count means appending.
		If iRowIndex >= iGridLyrics.Rows.Count Then
			myRow = iGridLyrics.Rows.Add
		Else
			myRow = iGridLyrics.Rows.Insert(iRowIndex)
		End If

		' Index is given a placeholder of 0 here; the renumbering loop below writes the real
		' values.
		myRow.Cells("Index").Value = 0
		myRow.Cells("TimeMS").Value = iStart
		myRow.Cells("time").Value = FormatLrcTime(iStart)
		myRow.Cells("FormattedEndTime").Value = FormatLrcTime(iEnd)
		myRow.Cells("FormattedDuration").Value = (iDuration / 1000).ToString("0.000")
		myRow.Cells("text").Value = sText
		myRow.Cells("starttime").Value = iStart
		myRow.Cells("endtime").Value = iEnd
		myRow.Cells("duration").Value = iDuration
		myRow.Cells("Index").Value = 0
		AddHistory("Added new lyric line at " & FormatLrcTime(iStart))

		For j = 0 To iGridLyrics.Rows.Count - 1
			iGridLyrics.Rows(j).Cells("Index").Value = j + 1
		Next

		'insert new Lyrics Catalog Item
		Dim myNewListItem As New SubtitleListitem
		myNewListItem._Index = iRowIndex + 1
		myNewListItem.StartTimeMs = iStart
		myNewListItem.EndTimeMs = iEnd
		myNewListItem._Text = sText
		' List insertion is allowed up to the item count. A catalog with fewer items than the
		' target position gets the new item appended instead.
		If iRowIndex <= _LyricsCatalog.Items.Count Then
			_LyricsCatalog.Items.Insert(iRowIndex, myNewListItem)
		Else
			_LyricsCatalog.Items.Add(myNewListItem)
		End If

		'renumber all
		For j = 0 To _LyricsCatalog.Items.Count - 1
			_LyricsCatalog.Items(j)._Index = j + 1
		Next

		' The new row is scrolled into view and selected. The waveform is resynced last, after the
		' grid and catalog both hold the line.
		myRow.EnsureVisible()
		myRow.Selected = True
		bDirtyFile = True
		Me.Text = MyCaption()

		'sync waveform lyrics row array
		SyncWaveformLyrics()

	End Sub
	''' <summary>
	''' Duplicates the current row directly below it with the same times and text. Empty start and
	''' end cells convert to 0, and an empty duration becomes 0.
	''' </summary>
	Private Sub DoLyricsCopy()
		If iGridLyrics.Rows.Count >= 1 Then
			If Not IsNothing(iGridLyrics.CurRow) Then
				Dim r As iGRow = iGridLyrics.CurRow
				' Determine the original row index
				Dim insertIndex As Integer = r.Index + 1
				' Get data from the original row's cells
				Dim timeMS As Integer = CInt(r.Cells("starttime").Value)
				' CInt on an empty cell gives 0, so a copy of an untimed row starts and ends at
				' zero.
				Dim endTimeMS As Integer = CInt(r.Cells("endtime").Value)
				Dim durationMS As Integer = CInt(If(r.Cells("duration").Value IsNot Nothing, r.Cells("duration").Value, 0))
				Dim lyricText As String = If(r.Cells("text").Value IsNot Nothing, r.Cells("text").Value.ToString(), "")

				' Insert a new row at the desired index
				Dim newRow As iGRow = iGridLyrics.Rows.Insert(insertIndex)
				' Set values for the new row's cells
				newRow.Cells("Index").Value = 0
				newRow.Cells("TimeMS").Value = timeMS
				newRow.Cells("time").Value = FormatLrcTime(timeMS)
				newRow.Cells("FormattedEndTime").Value = FormatLrcTime(endTimeMS)
				newRow.Cells("FormattedDuration").Value = (durationMS / 1000).ToString("0.000")
				newRow.Cells("text").Value = lyricText
				newRow.Cells("starttime").Value = timeMS
				newRow.Cells("endtime").Value = endTimeMS
				newRow.Cells("duration").Value = durationMS

				' Re-number all rows sequentially
				For i As Integer = 0 To iGridLyrics.Rows.Count - 1
					iGridLyrics.Rows(i).Cells("Index").Value = i + 1
				Next

				' Update LyricsCatalog
				If insertIndex - 1 >= 0 AndAlso insertIndex - 1 <= _LyricsCatalog.Items.Count Then
					Dim newListItem As New SubtitleListitem()
					newListItem._Index = insertIndex
					newListItem.StartTimeMs = timeMS
					newListItem.EndTimeMs = endTimeMS
					newListItem._Text = lyricText
					_LyricsCatalog.Items.Insert(insertIndex - 1, newListItem)

					' Re-number all items in LyricsCatalog
					For j = 0 To _LyricsCatalog.Items.Count - 1
						_LyricsCatalog.Items(j)._Index = j + 1
					Next
				End If
				newRow.EnsureVisible()
				newRow.Selected = True
				bDirtyFile = True
				Me.Text = MyCaption()

				' Sync waveform lyrics row array
				SyncWaveformLyrics()
			End If
		End If

	End Sub

	Private Sub cmLyricsDelete_Click(sender As System.Object, e As System.EventArgs) Handles cmLyricsDelete.Click
		DoLyricsDelete()
	End Sub
	''' <summary>
	''' Asks for confirmation, then removes the grid row and the catalog item at the same position.
	''' Any exception is reported in a message box instead of being passed on.
	''' </summary>
	Private Sub DoLyricsDelete()
		Try
			' Check pre-conditions
			If iGridLyrics.Rows.Count < 1 Then Exit Sub
			If IsNothing(iGridLyrics.CurRow) Then Exit Sub

			' Get current row info before deletion
			Dim r As iGRow = iGridLyrics.CurRow
			Dim myRowIndex As Integer = r.Index
			Dim lineText As String = ""
			If Not IsNothing(r.Cells("text").Value) Then
				lineText = r.Cells("text").Value.ToString
			End If

			' Pre-delete confirmation
			If MsgBox("Do you want to remove this line?" & vbCrLf & "---" & vbCrLf & lineText, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Delete Lyric Line") = MsgBoxResult.Yes Then

				' Updates the grid view by removing the row.
				AddHistory("Removed lyric line: " & lineText)
				iGridLyrics.Rows.RemoveAt(myRowIndex)
				' The catalog item is removed only if the catalog has that position.
				If myRowIndex < _LyricsCatalog.Items.Count Then
					_LyricsCatalog.Items.RemoveAt(myRowIndex)
				End If

				' Update _WordTimestamps dictionary
				If _WordTimestamps.ContainsKey(myRowIndex) Then
					_WordTimestamps.Remove(myRowIndex)
				End If

				' Re-index the dictionary
				Dim newWordTimestamps As New Dictionary(Of Integer, List(Of WordTimestamp))
				For Each kvp In _WordTimestamps
					If kvp.Key > myRowIndex Then
						newWordTimestamps.Add(kvp.Key - 1, kvp.Value)
					ElseIf kvp.Key < myRowIndex Then
						newWordTimestamps.Add(kvp.Key, kvp.Value)
					End If
				Next
				_WordTimestamps = newWordTimestamps

				' Update index of remaining rows and items in the lyrics catalog.
				For j As Integer = 0 To iGridLyrics.Rows.Count - 1
					iGridLyrics.Rows(j).Cells("Index").Value = j + 1
				Next
				For j As Integer = 0 To _LyricsCatalog.Items.Count - 1
					_LyricsCatalog.Items(j)._Index = j + 1
				Next

				bDirtyFile = True
				Me.Text = MyCaption()
				SyncWaveformLyrics()

				' Force refresh if we are in enhanced mode
				If _IsEnhancedMode Then
					' Resetting the enhanced preview line index forces the preview to be rebuilt
					' for the current position.
					_EnhancedPreviewLineIndex = -1
					DoApplyEnhancedPreview(iMediaCurrentMs)
				End If

				' Final Grid Positioning
				If iGridLyrics.Rows.Count > 0 Then
					' The row that followed the deleted one now sits at the same index and becomes
					' current. If the last row was deleted, the new last row is chosen. An empty
					' grid blanks the preview.
					If myRowIndex < iGridLyrics.Rows.Count Then
						iGridLyrics.CurRow = iGridLyrics.Rows(myRowIndex)
					Else
						iGridLyrics.CurRow = iGridLyrics.Rows(iGridLyrics.Rows.Count - 1)
					End If
					iGridLyrics.CurRow.Selected = True
					iGridLyrics.CurRow.EnsureVisible()
				Else
					DoBlankPreview()
				End If
			End If

		Catch ex As Exception
			MsgBox("Error deleting lyric line: " & ex.Message, MsgBoxStyle.Exclamation, "Error")
		End Try
	End Sub

	''' <summary>
	''' Requires a row after the current one. The current row is passed as the first row of the pair
	''' to merge.
	''' </summary>
	Private Sub DoLyricsMergeNext()
		If iGridLyrics.Rows.Count < 2 Then Exit Sub
		If IsNothing(iGridLyrics.CurRow) Then Exit Sub
		If iGridLyrics.CurRow.Index + 1 >= iGridLyrics.Rows.Count Then Exit Sub
		DoLyricsMergeRows(iGridLyrics.CurRow.Index)
	End Sub

	''' <summary>
	''' Requires a row before the current one. Passing index - 1 makes the earlier row the first of
	''' the pair, so both directions merge rows k and k+1.
	''' </summary>
	Private Sub DoLyricsMergePrevious()
		If iGridLyrics.Rows.Count < 2 Then Exit Sub
		If IsNothing(iGridLyrics.CurRow) Then Exit Sub
		If iGridLyrics.CurRow.Index = 0 Then Exit Sub
		DoLyricsMergeRows(iGridLyrics.CurRow.Index - 1)
	End Sub

	' ----------------------------------------------------------------------
	'   SYNC FOLDER SERVICES
	' ----------------------------------------------------------------------

	Private Sub mnuSyncAdjustTimes_Click(sender As System.Object, e As System.EventArgs) Handles mnuSyncAdjustTimes.Click

		' The dialog is given the callback and whether any rows are selected. The callback
		' performs the shift.
		Using myDialog As New frmAdjustTimes
			myDialog.Initialize(AddressOf OnAdjustTimes, iGridLyrics.SelectedRows.Count > 0)
			myDialog.ShowDialog(Me)
		End Using
	End Sub

	''' <summary>
	''' SelectionOnly shifts the selected rows only when some exist. SelectionAndForward shifts from
	''' the current row to the end. Any other choice shifts every row. SelectionOnly with nothing
	''' selected, or SelectionAndForward without a current row, therefore shifts all rows.
	''' </summary>
	Private Sub OnAdjustTimes(adjustMs As Double, selection As frmAdjustTimes.SelectionChoice)
		If iGridLyrics.Rows.Count = 0 Then Exit Sub

		Dim startIdx As Integer = 0
		Dim endIdx As Integer = iGridLyrics.Rows.Count - 1

		If selection = frmAdjustTimes.SelectionChoice.SelectionOnly AndAlso iGridLyrics.SelectedRows.Count > 0 Then
			For Each r As iGRow In iGridLyrics.SelectedRows
				AdjustRowTime(r, adjustMs)
			Next
			AddHistory("Mass synchronized " & iGridLyrics.SelectedRows.Count & " line(s) by " & CStr(adjustMs) & "ms")
		Else
			If selection = frmAdjustTimes.SelectionChoice.SelectionAndForward AndAlso Not IsNothing(iGridLyrics.CurRow) Then
				startIdx = iGridLyrics.CurRow.Index
			End If

			For i As Integer = startIdx To endIdx
				AdjustRowTime(iGridLyrics.Rows(i), adjustMs)
			Next
			' With 10 rows and a start of 4, the logged count is 9 - 4 + 1 = 6.
			AddHistory("Mass synchronized " & (endIdx - startIdx + 1) & " line(s) by " & CStr(adjustMs) & "ms")
		End If

		bDirtyFile = True
		Me.Text = MyCaption()
		SyncWaveformLyrics()
		DoApplyPreview()
	End Sub

	''' <summary>
	''' Shifts start and end by the same amount, then clamps each to zero on its own. Example:
	''' 300–1500 shifted by -500 becomes 0–1000, so the line gets shorter. CInt rounds fractional
	''' values to the nearest whole number, with halves going to the even value. The duration cells
	''' are left as they were.
	''' </summary>
	Private Sub AdjustRowTime(row As iGRow, adjustMs As Double)
		'' Update grid cells
		Dim myStart As Double = CDbl(row.Cells("starttime").Value)
		Dim myEnd As Double = CDbl(row.Cells("endtime").Value)

		myStart += adjustMs
		myEnd += adjustMs

		' Clamp to zero
		If myStart < 0 Then myStart = 0
		If myEnd < 0 Then myEnd = 0

		row.Cells("starttime").Value = CInt(myStart)
		row.Cells("endtime").Value = CInt(myEnd)
		row.Cells("TimeMS").Value = CInt(myStart)
		row.Cells("time").Value = FormatLrcTime(CInt(myStart))
		row.Cells("FormattedEndTime").Value = FormatLrcTime(CInt(myEnd))

		' Update LyricsCatalog
		Dim idx As Integer = CInt(row.Cells("Index").Value)
		If idx - 1 >= 0 AndAlso idx - 1 < _LyricsCatalog.Items.Count Then
			_LyricsCatalog.Items(idx - 1).StartTimeMs = CLng(myStart)
			_LyricsCatalog.Items(idx - 1).EndTimeMs = CLng(myEnd)
		End If
	End Sub


	Private Sub mnuFileRevert_Click(sender As System.Object, e As System.EventArgs) Handles mnuFileRevert.Click
		' The confirmation shows the selected file path. Answering Yes reloads the editor from
		' that file, and unsaved edits are dropped.
		If MsgBox(sSelectedFile, MsgBoxStyle.YesNo, "Reload LRC file?") = MsgBoxResult.Yes Then
			DoLoadEditor()
		End If
	End Sub

	'----------------------------------------------------------------------
	'   UNSYNCHED WORKSPACE (RAW TEXT)
	'----------------------------------------------------------------------
	Private Sub btUnsyncClear_Click(sender As System.Object, e As System.EventArgs) Handles btUnsyncClear.Click
		txtRaw.Clear()
	End Sub

#End Region

	''' <summary>
	''' The setter does nothing when the value is unchanged. Switching on shows the word grid in
	''' place of the input panel and fills it from the first selected row. Switching off asks before
	''' discarding any word timestamps.
	''' </summary>
	Public Property IsEnhancedMode As Boolean
		Get
			Return _IsEnhancedMode
		End Get
		Set(value As Boolean)


			If value <> _IsEnhancedMode Then
				If value Then
					' Switching TO enhanced mode from standard mode
					_IsEnhancedMode = True
					iGridWords.Visible = True
					pnlInput.Visible = False

					' Update the tab button text
					ultraTabs4.Tabs(0).Text = "Lyrics - eLRC"


					' Populate the word grid with the first selected row (if any)
					If iGridLyrics.SelectedRows.Count > 0 Then
						Dim selectedRow As iGRow = iGridLyrics.SelectedRows(0)
						Dim startTime As Integer = CInt(selectedRow.Cells("starttime").Value)
						Dim endTime As Integer = CInt(selectedRow.Cells("endtime").Value)
						' The grid Index is 1-based and the word dictionary is 0-based, hence the
						' subtraction.
						Dim lineIndex As Integer = CInt(selectedRow.Cells("Index").Value) - 1

						PopulateWordGrid(lineIndex, startTime, endTime)
					End If
				Else
					' Switching TO standard LRC mode from enhanced mode
					' Check if we should discard word timestamps
					If _WordTimestamps.Count > 0 Then
						Dim result As DialogResult = MessageBox.Show(
							"Switching to standard LRC format will discard all word-level timestamps. Continue?",
							"Format Change", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)

						If result = DialogResult.No Then
							' Answering No leaves the mode, the word grid and the stored
							' timestamps exactly as they were.
							Exit Property
						End If

						' Clear word timestamps
						_WordTimestamps.Clear()
					End If

					' Switch to standard mode
					_IsEnhancedMode = False
					iGridWords.Visible = False
					pnlInput.Visible = True

					ultraTabs4.Tabs(0).Text = "Lyrics - LRC"
				End If
			End If
		End Set
	End Property


	''' <summary>
	''' Sets up the word grid hidden, in row mode, with four columns keyed WordIndex, Word,
	''' WordStart and WordEnd. PopulateWordGrid writes cells by these keys, so this must run first.
	''' Clearing the columns first means a repeated call starts again from no columns.
	''' </summary>
	Private Sub PrepareWordGrid()
		' Initialize the iGridWords component

		With iGridWords
			.Dock = DockStyle.Fill
			.Visible = False
			.RowMode = True
			.RowHeader.Visible = False
			.Header.Height = 22
			.DefaultRow.Height = 20

			' Define columns
			' Clear all columns (keys and text)
			iGridWords.Cols.Clear()

			' Re-add needed columns with consistent styling
			Dim indexCol As iGCol = iGridWords.Cols.Add()
			indexCol.Key = "WordIndex"
			indexCol.Text = "#"
			indexCol.Width = 30
			indexCol.CellStyle.TextAlign = iGContentAlignment.MiddleCenter


			Dim wordCol As iGCol = iGridWords.Cols.Add()
			wordCol.Key = "Word"
			wordCol.Text = "Word"
			wordCol.Width = 150
			wordCol.CellStyle.TextAlign = iGContentAlignment.MiddleLeft

			Dim startCol As iGCol = iGridWords.Cols.Add()
			startCol.Key = "WordStart"
			startCol.Text = "Start"
			startCol.Width = 70
			startCol.CellStyle.TextAlign = iGContentAlignment.MiddleCenter

			Dim endCol As iGCol = iGridWords.Cols.Add()
			endCol.Key = "WordEnd"
			endCol.Text = "End"
			endCol.Width = 70
			endCol.CellStyle.TextAlign = iGContentAlignment.MiddleCenter

			pnlLyricsCommands.Controls.Add(iGridWords)
			iGridWords.BringToFront()
		End With
	End Sub
	''' <summary>
	''' Populates the word grid using current dictionary data.
	''' </summary>
	''' <param name="lineIndex">0-based index of the lyrics line.</param>
	''' <param name="lineStart">MS start time of the parent line.</param>
	''' <param name="lineEnd">MS end time of the parent line (used for terminal sentinel).</param>
	Private Sub PopulateWordGrid(ByVal lineIndex As Integer, ByVal lineStart As Integer, ByVal lineEnd As Integer)

		' CLEAR EXISTING GRID ROWS
		iGridWords.Rows.Clear()
		'  IGRIDLYRICS DOES NOT NEED THIS BLOCK OF CODE
		If _IsEnhancedMode Then

			' LINE 0 HEADER SENTINEL: Captures the start of the line.
			Dim lineNumber As Integer = lineIndex + 1

			' The header row is numbered "line-0" and carries the line start. For example,
			' lineIndex 4 gives "5-0".
			Dim r As iGRow = iGridWords.Rows.Add()
			r.Cells("WordIndex").Value = lineNumber.ToString & "-0"
			r.Cells("Word").Value = ""
			r.Cells("WordStart").Value = FormatLrcTime(lineStart)
			r.Cells("WordEnd").Value = ""   ' Word grid row end times are blank
			' Populate all actual word rows from the synchronized dictionary
			If _WordTimestamps.ContainsKey(lineIndex) Then
				Dim wordList As List(Of WordTimestamp) = _WordTimestamps(lineIndex)

				For i As Integer = 0 To wordList.Count - 1
					Dim wr As iGRow = iGridWords.Rows.Add()
					wr.Cells("WordIndex").Value = lineNumber.ToString & "-" & (i + 1).ToString
					wr.Cells("Word").Value = wordList(i).Word
					' Start times of zero or less are shown blank, which marks the word as not yet
					' timed.
					wr.Cells("WordStart").Value = If(wordList(i).StartTimeMs > 0, FormatLrcTime(CInt(wordList(i).StartTimeMs)), "")

					' TRAILING SENTINEL PROTECTION: Only the last word row gets the line_end value.
					Dim endStr As String = ""
					' A word's own end time wins. Only the last word falls back to the line end.
					' With line end 12000 and words without end times, only the final row shows
					' the time for 12000.
					If wordList(i).EndTimeMs > 0 Then
						endStr = FormatLrcTime(CInt(wordList(i).EndTimeMs))
					ElseIf i = wordList.Count - 1 AndAlso lineEnd > 0 Then
						endStr = FormatLrcTime(lineEnd)
					End If
					wr.Cells("WordEnd").Value = endStr
				Next
			Else
				' FALLBACK: ENHANCED MODE, BUT NO WORD LIST
				' Prevents loss of work if file was loaded but row was never visited
				If iGridLyrics.SelectedRows.Count > 0 Then
					' The fallback reads the text of the first selected row, not the row for
					' lineIndex. It splits on single spaces and drops empty pieces, so "a  b"
					' gives two words with zero times. That list is then stored under lineIndex in
					' the dictionary.
					Dim lyricsText As String = iGridLyrics.SelectedRows(0).Cells("Text").Text
					If Not String.IsNullOrEmpty(lyricsText) Then
						Dim words() As String = lyricsText.Split(" "c)
						Dim newWords As New List(Of WordTimestamp)

						For i As Integer = 0 To words.Length - 1
							If Not String.IsNullOrEmpty(words(i).Trim()) Then
								Dim wordData As New WordTimestamp(words(i).Trim(), 0, 0)
								newWords.Add(wordData)
							End If
						Next

						' Add word rows with sentinel protection
						For i As Integer = 0 To newWords.Count - 1
							Dim wr As iGRow = iGridWords.Rows.Add()
							wr.Cells("WordIndex").Value = lineNumber.ToString & "-" & (i + 1).ToString
							wr.Cells("Word").Value = newWords(i).Word
							wr.Cells("WordStart").Value = ""

							' TRAILING SENTINEL PROTECTION: Only the last word gets the line_end value.
							Dim endStr As String = ""
							' Only the last generated word receives the line end.
							If i = newWords.Count - 1 AndAlso lineEnd > 0 Then
								endStr = FormatLrcTime(lineEnd)
							End If
							wr.Cells("WordEnd").Value = endStr
						Next

						' Store the word list for future use
						_WordTimestamps(lineIndex) = newWords
					End If
				End If
			End If

			' Force header sentinel time
			If iGridWords.Rows.Count = 1 AndAlso lineEnd > 0 Then
				' A count of one means only the header row exists, so the header also carries the
				' line end.
				r.Cells("WordEnd").Value = FormatLrcTime(lineEnd)
			End If

			' Ensure the word grid is visible
			iGridWords.BringToFront()
		End If

	End Sub

	Private Sub pnlMediaControls_Paint(sender As System.Object, e As PaintEventArgs) Handles pnlMediaControls.Paint

	End Sub

End Class
