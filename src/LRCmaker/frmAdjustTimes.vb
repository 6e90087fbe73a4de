''' <summary>
''' Asks how many milliseconds to move the lines by, and which lines; OK hands both to the
''' callback given to Initialize.
''' </summary>
Public Class frmAdjustTimes
    Public Enum SelectionChoice
        SelectionOnly
        SelectionAndForward
        AllLines
    End Enum

    Private _Callback As Action(Of Double, SelectionChoice)

    Public Sub Initialize(callback As Action(Of Double, SelectionChoice), hasSelection As Boolean)
        _Callback = callback
        rbSelectionOnly.Enabled = hasSelection
    End Sub

    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click
        Dim myChoice As SelectionChoice = SelectionChoice.AllLines
        If rbSelectionOnly.Checked Then myChoice = SelectionChoice.SelectionOnly
        If rbSelectionAndForward.Checked Then myChoice = SelectionChoice.SelectionAndForward
        _Callback(CDbl(numAdjustMs.Value), myChoice)
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
