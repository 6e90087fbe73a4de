' Keeps INI settings in memory in a sorted dictionary keyed "Section/Key", fills it from the file
' with Load and writes all of it back with Flush. The typed getters and writers only touch the
' dictionary, so reads reflect the file only after Load, and changes reach disk only through
' Flush. Integers and booleans are stored as strings and parsed on each read.
Imports System.IO

Public Class clsINI
    Private strFilename As String
    ''' <summary>
    ''' Each key joins section and key with a slash, e.g. section "Main" and key "Width" give
    ''' "Main/Width".
    ''' </summary>
    Public sdSettings As New SortedDictionary(Of String, String)

    Public Sub New(ByVal Filename As String)
        strFilename = Filename
    End Sub

    Public ReadOnly Property FileName() As String
        Get
            Return strFilename
        End Get
    End Property

    Public Function GetString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String) _
    As String
        Dim strRet As String = [Default]
        If (sdSettings.ContainsKey(Section & "/" & Key)) Then
            strRet = sdSettings.Item(Section & "/" & Key)
        End If
        Return strRet
    End Function

    Public Function GetInteger(ByVal Section As String, ByVal Key As String, ByVal [Default] As Integer) _
       As Integer
        Dim iRet As Integer = [Default]
        If (sdSettings.ContainsKey(Section & "/" & Key)) Then
            ' TryParse sets iRet to 0 when parsing fails, so the default has to be restored here;
            ' e.g. a stored "abc" with default 5 returns 5, not 0.
            If Not (Int32.TryParse(sdSettings.Item(Section & "/" & Key), iRet)) Then
                iRet = [Default]
            End If
        End If
        Return iRet
    End Function

    Public Function GetBoolean(ByVal Section As String, ByVal Key As String, ByVal [Default] As Boolean) _
          As Boolean
        Dim bRet As Boolean = [Default]
        If (sdSettings.ContainsKey(Section & "/" & Key)) Then
            If Not (Boolean.TryParse(sdSettings.Item(Section & "/" & Key), bRet)) Then
                bRet = [Default]
            End If
        End If
        Return bRet
    End Function


    ''' <summary>
    ''' Adds the entry or replaces the existing value, so a key written twice keeps only the last
    ''' value.
    ''' </summary>
    Public Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String)
        If (sdSettings.ContainsKey(Section & "/" & Key)) Then
            sdSettings.Item(Section & "/" & Key) = Value
        Else
            sdSettings.Add(Section & "/" & Key, Value)
        End If
    End Sub

    Public Sub WriteInteger(ByVal Section As String, ByVal Key As String, ByVal Value As Integer)
        If (sdSettings.ContainsKey(Section & "/" & Key)) Then
            sdSettings.Item(Section & "/" & Key) = Value.ToString
        Else
            sdSettings.Add(Section & "/" & Key, Value.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Value.ToString gives "True" or "False", which Boolean.TryParse in GetBoolean reads back.
    ''' </summary>
    Public Sub WriteBoolean(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean)
        If (sdSettings.ContainsKey(Section & "/" & Key)) Then
            sdSettings.Item(Section & "/" & Key) = Value.ToString
        Else
            sdSettings.Add(Section & "/" & Key, Value.ToString)
        End If
    End Sub

    Public Sub Flush()
        Dim strSect As String = ""
        Dim strLast As String = ""
        Dim nSects As Integer = 0
        Dim strKey As String = ""
        Dim strValue As String = ""

        Try
            ' Opening with append False replaces the whole file, so only the entries in the
            ' dictionary remain; any error is swallowed and the caller gets no notice.
            Using srOutFile As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(strFilename, False)
                For Each entry As KeyValuePair(Of String, String) In sdSettings
                    Dim parts As String() = entry.Key.Split("/"c)
                    strSect = parts(0)
                    strKey = parts(1)
                    strValue = entry.Value

                    ' A header is written each time the section differs from the previous entry's,
                    ' relying on the sorted order to keep a section's keys together; every section
                    ' after the first is preceded by a blank line.
                    If (strSect <> strLast) Then
                        If (nSects > 0) Then
                            srOutFile.WriteLine()
                        End If
                        nSects += 1
                        strLast = strSect
                        srOutFile.WriteLine("[" & strSect & "]")
                    End If
                    srOutFile.WriteLine(strKey & "=" & strValue)
                Next
            End Using
        Catch e As Exception
        End Try
    End Sub

    Public Sub Load()
        If (My.Computer.FileSystem.FileExists(strFilename)) Then
            Try
                ' Entries are merged into the dictionary without clearing it, so loading again
                ' overwrites matching keys and keeps the rest.
                Using srReadFile As StreamReader = My.Computer.FileSystem.OpenTextFileReader(strFilename)
                    Dim s As String = Nothing
                    Dim strCurrentSection As String = ""
                    Dim strKey As String = ""
                    Dim strValue As String = ""
                    Dim iEqualPos As Integer = 0
                    While srReadFile.Peek <> -1
                        s = srReadFile.ReadLine
                        ' Lines before any header fall under the empty section and are stored as
                        ' "/Key".
                        If (s.StartsWith("[")) Then
                            strCurrentSection = DoCleanSectionName(s)
                        ElseIf (String.IsNullOrEmpty(s)) Then
                            ' Do nothing as blank line
                        Else
                            ' Splits at the first "=", so "Path=a=b" gives key "Path" and value
                            ' "a=b"; lines without "=" are skipped, and neither part is trimmed.
                            iEqualPos = s.IndexOf("=")
                            If (iEqualPos > -1) Then
                                strKey = s.Substring(0, iEqualPos)
                                strValue = s.Substring(iEqualPos + 1)
                                WriteString(strCurrentSection, strKey, strValue)
                            End If
                        End If
                    End While
                End Using
            Catch e As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Removes the first and last characters, e.g. "[Main]" becomes "Main", so the line is expected
    ''' to end with the closing bracket.
    ''' </summary>
    Private Function DoCleanSectionName(sInput As String) As String
        Return sInput.Substring(1, sInput.Length - 2)
    End Function
End Class
