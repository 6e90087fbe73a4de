''' <summary>
''' Draws the track's peaks into a PictureBox, with each lyric line's span and the play position
''' over them, and tells where the user clicks.
''' </summary>
Public Class WaveformRenderer
    ''' <summary>
    ''' Raised only from a click, with the time found from the click's share of the width; the
    ''' handler in frmMain seeks the media to it.
    ''' </summary>
    Public Event PositionClicked(positionMs As Double)

    Private WithEvents picTarget As PictureBox
    ''' <summary>
    ''' Kept non-null: the Peaks setter turns Nothing into an empty array, so Paint can test Length
    ''' without a null check.
    ''' </summary>
    Private _Peaks As Single() = {}
    Private _Lyrics As New List(Of WaveformLyricEntry)
    Private _DurationMs As Double
    Private _PositionMs As Double

    Public Sub New(target As PictureBox)
        picTarget = target
    End Sub

    Public Property Peaks As Single()
        Get
            Return _Peaks
        End Get
        Set(value As Single())
            _Peaks = If(value, {})
            picTarget.Invalidate()
        End Set
    End Property

    Public Property DurationMs As Double
        Get
            Return _DurationMs
        End Get
        Set(value As Double)
            _DurationMs = value
            picTarget.Invalidate()
        End Set
    End Property

    Public Property PositionMs As Double
        Get
            Return _PositionMs
        End Get
        Set(value As Double)
            ' An unchanged position returns early, so the media timer can set it on every tick
            ' without forcing a repaint each time.
            If value = _PositionMs Then Exit Property
            _PositionMs = value
            picTarget.Invalidate()
        End Set
    End Property

    Public Property Lyrics As List(Of WaveformLyricEntry)
        Get
            Return _Lyrics
        End Get
        Set(value As List(Of WaveformLyricEntry))
            ' The list reference is stored as given; frmMain builds a fresh list for each update,
            ' and Paint reads whatever list is held at the next repaint.
            _Lyrics = value
            picTarget.Invalidate()
        End Set
    End Property

    Private Function XOf(ms As Double) As Single
        ' Maps a time to a pixel column. For example, 50000 ms of a 200000 ms track in a 1000 px
        ' box gives x = 250. Paint calls it only after checking that _DurationMs is above zero.
        Return CSng(ms / _DurationMs * picTarget.ClientSize.Width)
    End Function

    Private Sub picTarget_Paint(sender As Object, e As PaintEventArgs) Handles picTarget.Paint
        Dim g As Graphics = e.Graphics
        Dim w As Integer = picTarget.ClientSize.Width
        Dim h As Integer = picTarget.ClientSize.Height
        Dim iMiddle As Single = h / 2.0F

        ' The drawing order sets the layering: lyric spans go underneath, the peaks are drawn over
        ' them, and the red position line goes on top.
        If _DurationMs > 0 Then
            Using brSpan As New SolidBrush(Color.FromArgb(60, Color.DodgerBlue)), pnEdge As New Pen(Color.SteelBlue)
                For Each myEntry In _Lyrics
                    Dim x1 As Single = XOf(myEntry.StartTimeMs)
                    Dim x2 As Single = XOf(myEntry.EndTimeMs)
                    ' The width is at least 1 px, so a zero-length or reversed span still shows as
                    ' a sliver.
                    g.FillRectangle(brSpan, x1, 0, Math.Max(1, x2 - x1), h)
                    g.DrawLine(pnEdge, x1, 0, x1, h)
                    g.DrawString(CStr(myEntry.Index), picTarget.Font, Brushes.LightSteelBlue, x1 + 2, 2)
                Next
            End Using
        End If

        If _Peaks.Length > 0 Then
            For x As Integer = 0 To w - 1
                ' Each pixel column takes one peak by proportion. For example, with 2000 peaks and
                ' a 500 px box, column 10 reads peak 40. Min keeps the last column in range.
                Dim fPeak As Single = _Peaks(Math.Min(_Peaks.Length - 1, x * _Peaks.Length \ Math.Max(1, w)))
                ' Each bar stands on the vertical middle and reaches up and down by the peak times
                ' half the height, so a peak of 1 fills the full height.
                g.DrawLine(Pens.LimeGreen, x, iMiddle - fPeak * iMiddle, x, iMiddle + fPeak * iMiddle)
            Next
        End If

        If _DurationMs > 0 Then
            Dim xPos As Single = XOf(_PositionMs)
            g.DrawLine(Pens.Red, xPos, 0, xPos, h)
        End If
    End Sub

    Private Sub picTarget_MouseClick(sender As Object, e As MouseEventArgs) Handles picTarget.MouseClick
        ' This guard prevents dividing by zero before any media length is known.
        If _DurationMs <= 0 OrElse picTarget.ClientSize.Width <= 0 Then Exit Sub
        ' This is the inverse of XOf. For example, a click at x = 250 in a 1000 px box of a 200000
        ' ms track reports 50000 ms.
        RaiseEvent PositionClicked(e.X / picTarget.ClientSize.Width * _DurationMs)
    End Sub
End Class
