Imports System.IO
Imports System.Threading

''' <summary>
''' Reads an audio file's samples in the background and hands on one peak (0 to 1) per slice of
''' the track. MP3 is decoded with NLayer; other formats are reported as unreadable.
''' </summary>
Public Class WaveformGenerator
    ''' <summary>
    ''' Both events are raised on the thread that called Generate.
    ''' </summary>
    Public Event PeaksReady(peaks As Single())
    Public Event GenerationFailed(message As String)

    Public Sub Generate(sAudioPath As String, iPeakCount As Integer)
        Dim myContext As SynchronizationContext = If(SynchronizationContext.Current, New SynchronizationContext())
        Dim myThread As New Thread(
            Sub()
                Try
                    Dim peaks As Single() = ReadPeaks(sAudioPath, iPeakCount)
                    myContext.Post(Sub() RaiseEvent PeaksReady(peaks), Nothing)
                Catch ex As Exception
                    myContext.Post(Sub() RaiseEvent GenerationFailed(ex.Message), Nothing)
                End Try
            End Sub)
        myThread.IsBackground = True
        myThread.Start()
    End Sub

    Private Shared Function ReadPeaks(sAudioPath As String, iPeakCount As Integer) As Single()
        If Not Path.GetExtension(sAudioPath).Equals(".mp3", StringComparison.OrdinalIgnoreCase) Then
            Throw New NotSupportedException("no waveform for " & Path.GetExtension(sAudioPath) & " files, only for MP3")
        End If
        Using myMpeg As New NLayer.MpegFile(sAudioPath)
            ' Length is in samples of all channels together.
            Dim iTotal As Long = Math.Max(1, myMpeg.Length \ 4)
            Dim peaks(iPeakCount - 1) As Single
            Dim buffer(4095) As Single
            Dim iRead As Integer
            Dim iSample As Long = 0
            Do
                iRead = myMpeg.ReadSamples(buffer, 0, buffer.Length)
                For i As Integer = 0 To iRead - 1
                    Dim iSlot As Integer = CInt(Math.Min(iPeakCount - 1, iSample * iPeakCount \ iTotal))
                    peaks(iSlot) = Math.Max(peaks(iSlot), Math.Min(1.0F, Math.Abs(buffer(i))))
                    iSample += 1
                Next
            Loop While iRead > 0
            Return peaks
        End Using
    End Function
End Class
