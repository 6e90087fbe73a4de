' Stand-in for the PVS.MediaPlayer library, which plays through Windows Media Foundation and is
' not served by any registry. A media player is a device, so this one plays silently: the
' position advances with a clock at the set speed, and the length is read from the file with
' TagLibSharp.
Public Class Player
    Implements IDisposable

    Private ReadOnly _Clock As New Stopwatch
    Private _BaseMs As Double
    Private _Paused As Boolean
    Private _Playing As Boolean
    Private _Length As TimeSpan

    Public ReadOnly Property Speed As New SpeedSettings(Me)

    ''' <summary>
    ''' Opens the file and plays it from the start.
    ''' </summary>
    Public Sub Play(fileName As String)
        Using f = TagLib.File.Create(fileName)
            _Length = f.Properties.Duration
        End Using
        _BaseMs = 0
        _Paused = False
        _Playing = True
        _Clock.Restart()
    End Sub

    Public Sub [Stop]()
        _Clock.Reset()
        _BaseMs = 0
        _Paused = False
        _Playing = False
    End Sub

    Public ReadOnly Property Playing As Boolean
        Get
            ' Reading the position ends the play once the clock passes the length.
            Dim unused = Position
            Return _Playing
        End Get
    End Property

    Public Property Paused As Boolean
        Get
            Return _Paused
        End Get
        Set(value As Boolean)
            If value = _Paused Then Exit Property
            _BaseMs = Position.TotalMilliseconds
            _Paused = value
            If value OrElse Not _Playing Then _Clock.Reset() Else _Clock.Restart()
        End Set
    End Property

    Public Property Position As TimeSpan
        Get
            Dim ms As Double = _BaseMs + _Clock.Elapsed.TotalMilliseconds * Speed.Rate
            If _Playing AndAlso ms >= _Length.TotalMilliseconds Then
                [Stop]()
                Return _Length
            End If
            Return TimeSpan.FromMilliseconds(ms)
        End Get
        Set(value As TimeSpan)
            _BaseMs = Math.Max(0, Math.Min(value.TotalMilliseconds, _Length.TotalMilliseconds))
            If _Playing AndAlso Not _Paused Then _Clock.Restart() Else _Clock.Reset()
        End Set
    End Property

    Public ReadOnly Property Length As TimeSpan
        Get
            Return _Length
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    Public Class SpeedSettings
        Private ReadOnly _Owner As Player
        Private _Rate As Single = 1

        Friend Sub New(owner As Player)
            _Owner = owner
        End Sub

        Public Property Rate As Single
            Get
                Return _Rate
            End Get
            Set(value As Single)
                ' The time played so far keeps the old rate.
                Dim pos = _Owner.Position
                _Rate = value
                _Owner.Position = pos
            End Set
        End Property
    End Class
End Class

''' <summary>
''' Declared by the program as a field type only.
''' </summary>
Public Class Metadata
End Class
