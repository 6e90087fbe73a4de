Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' Time formatting shared by the forms, and the file options that frmFileOptions edits and the
''' File menu's save reads.
''' </summary>
Public Module modCommon
    ''' <summary>
    ''' 0 writes "LrcMaker" as the editor tag, any other value keeps the file's own.
    ''' </summary>
    Public iOptionEditor As Integer
    Public iOptionOffset As Integer
    ''' <summary>
    ''' 0 keeps the length tag, 1 fills it when blank, 2 also corrects it when it differs from the
    ''' media.
    ''' </summary>
    Public iOptionLength As Integer

    Private Const FILE_OPTIONS As String = "FileOptions"

    Private Function OptionsIni() As clsINI
        Return New clsINI(Path.Combine(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "LrcMaker.ini"))
    End Function

    Public Sub LoadFileOptions()
        Dim myIni As clsINI = OptionsIni()
        myIni.Load()
        iOptionEditor = myIni.GetInteger(FILE_OPTIONS, "Editor", 0)
        iOptionOffset = myIni.GetInteger(FILE_OPTIONS, "Offset", 0)
        iOptionLength = myIni.GetInteger(FILE_OPTIONS, "Length", 0)
    End Sub

    Public Sub SaveFileOptions()
        Dim myIni As clsINI = OptionsIni()
        myIni.WriteInteger(FILE_OPTIONS, "Editor", iOptionEditor)
        myIni.WriteInteger(FILE_OPTIONS, "Offset", iOptionOffset)
        myIni.WriteInteger(FILE_OPTIONS, "Length", iOptionLength)
        myIni.Flush()
    End Sub

    ''' <summary>
    ''' "mm:ss.xx", the same form the saved files use.
    ''' </summary>
    Public Function FormatLrcTime(ms As Long) As String
        Return EnhancedLrcWriter.FormatTime(ms)
    End Function

    ''' <summary>
    ''' Reads "mm:ss", "mm:ss.xx" or "mm:ss.xxx" into milliseconds; any other text gives 0.
    ''' </summary>
    Public Function ParseLrcTimeInput(text As String) As Integer
        Dim m As Match = Regex.Match(If(text, "").Trim(), "^(\d+):(\d{1,2})(?:\.(\d{1,3}))?$")
        If Not m.Success Then Return 0
        Dim iFraction As Integer = If(m.Groups(3).Success, CInt(m.Groups(3).Value.PadRight(3, "0"c)), 0)
        Return CInt(m.Groups(1).Value) * 60000 + CInt(m.Groups(2).Value) * 1000 + iFraction
    End Function

    Public Function GetDpiScaleFactor(myForm As Form) As Single
        Using g As Graphics = myForm.CreateGraphics()
            Return g.DpiX / 96.0F
        End Using
    End Function

    Public Sub ScaleClientSize(myForm As Form, factor As Single)
        myForm.ClientSize = New Size(CInt(myForm.ClientSize.Width * factor), CInt(myForm.ClientSize.Height * factor))
    End Sub
End Module
