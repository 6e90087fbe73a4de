''' <summary>
''' The Online > Generate Lyrics with AI dialog, in its plainest form.
''' </summary>
Public Class frmOnlineGenerate
End Class
