''' <summary>
''' Holds one word with its start and end in milliseconds; the two-argument constructor leaves
''' EndTimeMs at 0.
''' </summary>
Public Class WordTimestamp
    Public Word As String = ""
    Public StartTimeMs As Long = 0
    Public EndTimeMs As Long = 0
    Public Sub New()
    End Sub
    Public Sub New(ByVal word As String, ByVal startMs As Long)
        Me.Word = word
        Me.StartTimeMs = startMs
    End Sub
    Public Sub New(ByVal word As String, ByVal startMs As Long, endMs As Long)
        Me.Word = word
        Me.StartTimeMs = startMs
        Me.EndTimeMs = endMs
    End Sub
End Class
