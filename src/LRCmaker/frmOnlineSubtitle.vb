''' <summary>
''' The Online > Subtitle Edit dialog, in its plainest form.
''' </summary>
Public Class frmOnlineSubtitle
End Class
