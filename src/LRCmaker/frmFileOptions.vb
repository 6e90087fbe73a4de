''' <summary>
''' Mirrors the shared option values iOptionEditor and iOptionLength in radio buttons: loading
''' checks the matching buttons, and OK writes the checked choices back and then calls
''' SaveFileOptions.
''' </summary>
Public Class frmFileOptions
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click

        If rbEditorLrcMaker.Checked Then
            iOptionEditor = 0
        End If
        If rbEditorKeep.Checked Then
            iOptionEditor = 1
        End If

        ' The offset option has no control here, so OK always resets it to 0.
        iOptionOffset = 0

        If rbLengthKeep.Checked Then
            iOptionLength = 0
        End If
        If rbLengthFill.Checked Then
            iOptionLength = 1
        End If
        If rbLengthCorrect.Checked Then
            iOptionLength = 2
        End If

        SaveFileOptions()

    End Sub

    Private Sub frmFileOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        If iOptionEditor = 0 Then
            rbEditorLrcMaker.Checked = True
        Else
            rbEditorKeep.Checked = True
        End If

        If iOptionLength = 0 Then
            rbLengthKeep.Checked = True
        ElseIf iOptionLength = 1 Then
            rbLengthFill.Checked = True
        Else
            rbLengthCorrect.Checked = True
        End If
    End Sub
End Class
