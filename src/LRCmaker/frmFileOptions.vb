Public Class frmFileOptions
    Private Sub btOK_Click(sender As Object, e As EventArgs) Handles btOK.Click

        If RadioButton1.Checked Then
            iOptionEditor = 0
        End If
        If RadioButton2.Checked Then
            iOptionEditor = 1
        End If

        ' Offset has no choices on this form, so it is always stored as 0.
        iOptionOffset = 0

        If RadioButton6.Checked Then
            iOptionLength = 0
        End If
        If RadioButton5.Checked Then
            iOptionLength = 1
        End If
        If RadioButton7.Checked Then
            iOptionLength = 2
        End If

        SaveFileOptions()

    End Sub

    Private Sub frmFileOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
        If iOptionEditor = 0 Then
            RadioButton1.Checked = True
        Else
            ' Any nonzero editor code shows "do not change".
            RadioButton2.Checked = True
        End If

        If iOptionLength = 0 Then
            RadioButton6.Checked = True
        ElseIf iOptionLength = 1 Then
            RadioButton5.Checked = True
        Else
            ' Any length code other than 0 or 1 shows the correction option.
            RadioButton7.Checked = True
        End If
    End Sub
End Class
