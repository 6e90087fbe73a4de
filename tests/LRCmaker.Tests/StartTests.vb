''' <summary>
''' Starts the program as a user would and checks the main form's opening state: its top menus in
''' order, grid columns, 100% speed, a running lyrics timer and the bare title.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub MainFormStartsWithMenusGridsAndSpeed()
        Using myForm = StartMainForm()
            Assert.True(myForm.Visible)
            Assert.Equal({"File", "Edit", "Synchronization", "Online", "Language", "Window", "Help"},
                         myForm.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
            Assert.Equal(9, myForm.iGridLyrics.Cols.Count)
            Assert.Equal("text", myForm.iGridLines.Cols(0).Key)
            Assert.Equal("100%", myForm.cbMediaSpeed.SelectedItem)
            Assert.True(myForm.tmrLyrics.Enabled)
            Assert.Equal("LrcMaker", myForm.Text)
        End Using
    End Sub
End Class
