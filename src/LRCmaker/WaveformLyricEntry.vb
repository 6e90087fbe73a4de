''' <summary>
''' Times are Double milliseconds here, unlike SubtitleListitem's Long, so fractional milliseconds
''' are kept without rounding.
''' </summary>
Public Class WaveformLyricEntry
    ''' <summary>
    ''' Until set, Index and both times read 0 and Text reads Nothing, the Visual Basic field
    ''' defaults.
    ''' </summary>
    Private _Index As Integer, _StartTimeMs As Double, _EndTimeMs As Double, _Text As String

    Public Property Index As Integer
        Get
            Return _Index
        End Get
        Set(value As Integer)
            _Index = value
        End Set
    End Property
    Public Property StartTimeMs As Double
        Get
            Return _StartTimeMs
        End Get
        Set(value As Double)
            _StartTimeMs = value
        End Set
    End Property
    ''' <summary>
    ''' EndTimeMs is stored as given, and nothing here keeps it at or after StartTimeMs.
    ''' </summary>
    Public Property EndTimeMs As Double
        Get
            Return _EndTimeMs
        End Get
        Set(value As Double)
            _EndTimeMs = value
        End Set
    End Property
    Public Property Text As String
        Get
            Return _Text
        End Get
        Set(value As String)
            ' Any string is stored unchanged, including Nothing or an empty one.
            _Text = value
        End Set
    End Property
End Class
