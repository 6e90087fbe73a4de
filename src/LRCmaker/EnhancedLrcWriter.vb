Imports System.IO
Imports System.Text

''' <summary>
''' Writes an LRC file: optional metadata tags first, then one line per catalog item.
''' </summary>
Public Class EnhancedLrcWriter
    Public Shared Sub SaveFile(ByVal filePath As String, ByVal catalog As SubtitleCatalog, _
                              ByVal wordTimestamps As Dictionary(Of Integer, List(Of WordTimestamp)), _
                              Optional ByVal title As String = "", _
                              Optional ByVal artist As String = "", _
                              Optional ByVal album As String = "", _
                              Optional ByVal editor As String = "", _
                              Optional ByVal offset As String = "", _
                              Optional ByVal author As String = "", _
                              Optional ByVal length As String = "", _
                              Optional ByVal version As String = "")
        ' Create a StringBuilder for efficient string concatenation
        Dim sb As New StringBuilder()

        ' Add header metadata if provided
        If Not String.IsNullOrEmpty(title) Then
            sb.AppendLine("[ti:" & title & "]")
        End If

        If Not String.IsNullOrEmpty(artist) Then
            sb.AppendLine("[ar:" & artist & "]")
        End If

        If Not String.IsNullOrEmpty(album) Then
            sb.AppendLine("[al:" & album & "]")
        End If

        If Not String.IsNullOrEmpty(author) Then
            sb.AppendLine("[au:" & author & "]")
        End If

        If Not String.IsNullOrEmpty(editor) Then
            sb.AppendLine("[re:" & editor & "]")
        End If

        If Not String.IsNullOrEmpty(version) Then
            sb.AppendLine("[ve:" & version & "]")
        End If

        If Not String.IsNullOrEmpty(length) Then
            sb.AppendLine("[length:" & length & "]")
        End If

        If Not String.IsNullOrEmpty(offset) Then
            sb.AppendLine("[offset:" & offset & "]")
        End If

        ' Add all subtitle lines one at a time
        For i As Integer = 0 To catalog.Items.Count - 1
            ' Get the base timestamp from the subtitle item
            Dim item As SubtitleListitem = catalog.Items(i)

            ' Create the line timestamp in mm:ss.xx format
            Dim lineTimestamp As String = FormatTime(item.StartTimeMs)

            ' Start building the line with the subtitle's time tag
            If wordTimestamps IsNot Nothing AndAlso wordTimestamps.ContainsKey(i) Then
                ' Get word timestamps for this line
                Dim words As List(Of WordTimestamp) = wordTimestamps(i)

                ' Single StringBuilder for the entire line
                Dim lineBuilder As New StringBuilder()
                lineBuilder.Append("[" & lineTimestamp & "]")

                ' Add all word timestamps within the same line
                For Each word As WordTimestamp In words
                    ' Each word gets its own time tag, giving "[01:02.30]<01:02.30>word
                    ' <01:03.10>word". The line's _Text is not written on this path.
                    lineBuilder.Append("<" & FormatTime(word.StartTimeMs) & ">" & word.Word & " ")
                Next

                ' Add the complete line to the main StringBuilder
                sb.AppendLine(lineBuilder.ToString().TrimEnd())
            Else
                ' No word timestamps, just add the line timestamp and text
                sb.AppendLine("[" & lineTimestamp & "]" & item._Text)
            End If
        Next

        ' Write the final string to the file
        Try
            ' Encoding.UTF8 writes a byte-order mark. Errors are shown in a message box and are
            ' not rethrown to the caller.
            File.WriteAllText(filePath, sb.ToString(), Encoding.UTF8)
        Catch ex As Exception
            MsgBox("Error saving eLRC file: " & ex.Message, MsgBoxStyle.OkOnly, "Save Error")
        End Try
    End Sub

    Friend Shared Function FormatTime(ByVal timeMs As Long) As String
        ' Format time in mm:ss.xx format where xx is 0.01 second precision

        Dim ts As TimeSpan = New TimeSpan(0, 0, 0, 0, CInt(timeMs))

        ' Minutes come from TotalMinutes, so they do not wrap at one hour. Times of 100 minutes or
        ' more print three digits.
        Dim minutes As Integer = CInt(Math.Floor(ts.TotalMinutes))
        Dim seconds As Integer = ts.Seconds
        ' Hundredths are truncated, not rounded. For example, 83456 ms gives 1 min, 23 s and
        ' "456", which becomes "01:23.45".
        Dim milliseconds As String = String.Format("{0:000}", ts.Milliseconds).Substring(0, 2) ' Keep only 2 digits for 0.01s precision

        Return String.Format("{0:00}", minutes) & ":" & String.Format("{0:00}", seconds) & "." & milliseconds
    End Function

End Class
