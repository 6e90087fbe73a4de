''' <summary>
''' Asks for a lyric line's new text, showing the current text beside it.
''' </summary>
Public Class frmRenameLine
    Public Property OldValue As String
        Get
            Return txtOld.Text
        End Get
        Set(value As String)
            txtOld.Text = value
        End Set
    End Property

    Public Property NewValue As String
        Get
            Return txtNew.Text
        End Get
        Set(value As String)
            txtNew.Text = value
        End Set
    End Property
End Class
