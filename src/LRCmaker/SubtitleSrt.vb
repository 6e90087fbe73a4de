''' <summary>
''' SubtitleCatalog is only a list of SubtitleListitem, and each item keeps its times as TimeSpan
''' values that are read and written through millisecond properties. Setting StartTimeMs also sets
''' the trigger time while that is still zero. Setting EndTimeMs recomputes the stored length, so
''' the start must be set first for that length to match, while Duration always subtracts the two
''' current values.
''' </summary>
Public Class SubtitleCatalog
    ' list of minimum items to make a subtitle
    Public Items As New List(Of SubtitleListitem)

End Class
Public Class SubtitleListitem
    Public _Index As Integer
    Public _Text As String
    Public _StartTime As New System.TimeSpan
    Public _EndTime As New System.TimeSpan
    ''' <summary>
    ''' for lrc
    ''' </summary>
    Public _TriggerTime As New System.TimeSpan
    ''' <summary>
    ''' Only the EndTimeMs setter refreshes this value, so a later StartTimeMs change leaves it out
    ''' of date until the end is set again.
    ''' </summary>
    Public _TotalMilliseconds As Long

    Public ReadOnly Property Duration As Long
        Get
            Return CType((_EndTime - _StartTime).TotalMilliseconds, Long)
        End Get
    End Property

    Public Property StartTimeMs As Long
        Get
            Return CType(_StartTime.TotalMilliseconds, Long)
        End Get
        Set(value As Long)
            'convert ms to ts
            _StartTime = New TimeSpan(0, 0, 0, 0, CInt(value))
            ' A trigger set earlier is kept; with the trigger still zero, a start of 5000 also
            ' makes the trigger 5000.
            If _TriggerTime = TimeSpan.Zero Then
                _TriggerTime = _StartTime
            End If
        End Set
    End Property

    Public Property EndTimeMs As Long
        Get
            Return CType(_EndTime.TotalMilliseconds, Long)
        End Get
        Set(value As Long)
            _EndTime = New TimeSpan(0, 0, 0, 0, CInt(value))
            CalculateLengthMs()
        End Set
    End Property

    Public Property TriggerTimeMs As Long
        Get
            Return CType(_TriggerTime.TotalMilliseconds, Long)
        End Get
        Set(value As Long)
            _TriggerTime = New TimeSpan(0, 0, 0, 0, CInt(value))
        End Set
    End Property

    Private Sub CalculateLengthMs()
        'calculate length in ms
        With Me
            Dim durationTs As TimeSpan = ._EndTime - ._StartTime
            ._TotalMilliseconds = CType(durationTs.TotalMilliseconds, Long)
        End With
    End Sub

End Class
