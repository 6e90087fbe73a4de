Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives frmMain as a user would: it is created through the program's own start, its private
''' members are reached by name, and modal dialogs are answered when they show.
''' </summary>
Friend Module UiHelpers
    Private Const ANY_INSTANCE As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Private ReadOnly myPendingAnswers As New List(Of System.Windows.Forms.Timer)

    Public ReadOnly DataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")

    ''' <summary>
    ''' My.Application's start creates the main form; showing it runs its Load.
    ''' </summary>
    Public Function StartMainForm() As LRCmaker.frmMain
        ' An answer left waiting by a failed test would act on this test's dialogs.
        For Each myTimer In myPendingAnswers
            myTimer.Dispose()
        Next
        myPendingAnswers.Clear()
        Dim myApp As Object = Activator.CreateInstance(GetType(LRCmaker.frmMain).Assembly.GetType("LRCmaker.My.MyApplication"))
        myApp.GetType().GetMethod("OnCreateMainForm", ANY_INSTANCE).Invoke(myApp, Nothing)
        Dim myForm = CType(myApp.GetType().GetProperty("MainForm", ANY_INSTANCE).GetValue(myApp), LRCmaker.frmMain)
        myForm.Show()
        Pump(50)
        Return myForm
    End Function

    Public Function GetField(target As Object, name As String) As Object
        Dim t As Type = target.GetType()
        Do
            Dim f As FieldInfo = t.GetField(name, ANY_INSTANCE)
            If f IsNot Nothing Then Return f.GetValue(target)
            ' A WithEvents field is a property over a hidden field.
            Dim p As PropertyInfo = t.GetProperty(name, ANY_INSTANCE)
            If p IsNot Nothing Then Return p.GetValue(target)
            t = t.BaseType
        Loop
    End Function

    Public Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, ANY_INSTANCE).SetValue(target, value)
    End Sub

    Public Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, ANY_INSTANCE).Invoke(target, args)
    End Function

    ''' <summary>
    ''' A user's click on a control whose click has no public trigger.
    ''' </summary>
    Public Sub ClickOn(myControl As Control)
        GetType(Control).GetMethod("OnClick", ANY_INSTANCE).Invoke(myControl, {EventArgs.Empty})
    End Sub

    Public Sub Pump(ms As Integer)
        Dim myEnd As Date = Date.Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Thread.Sleep(5)
        Loop While Date.Now < myEnd
    End Sub

    Public Function WaitUntil(condition As Func(Of Boolean), timeoutMs As Integer) As Boolean
        Dim myEnd As Date = Date.Now.AddMilliseconds(timeoutMs)
        Do Until condition()
            If Date.Now > myEnd Then Return False
            Pump(20)
        Loop
        Return True
    End Function

    ''' <summary>
    ''' Runs the answer on the next form that shows and matches, from inside its modal loop.
    ''' </summary>
    Public Sub WhenDialogShows(match As Func(Of Form, Boolean), answer As Action(Of Form))
        Dim myTimer As New System.Windows.Forms.Timer With {.Interval = 50}
        myPendingAnswers.Add(myTimer)
        AddHandler myTimer.Tick,
            Sub()
                For Each myForm As Form In Application.OpenForms
                    If myForm.Visible AndAlso Not TypeOf myForm Is LRCmaker.frmMain AndAlso match(myForm) Then
                        myTimer.Stop()
                        answer(myForm)
                        Exit For
                    End If
                Next
            End Sub
        myTimer.Start()
    End Sub

    Public Sub WhenDialogShows(Of T As Form)(answer As Action(Of T))
        WhenDialogShows(Function(f) TypeOf f Is T, Sub(f) answer(CType(f, T)))
    End Sub

    ''' <summary>
    ''' Presses the button with this text (access keys ignored) on the next message box.
    ''' </summary>
    Public Sub AnswerMessageBox(buttonText As String)
        WhenDialogShows(Function(f) FindButton(f, buttonText) IsNot Nothing, Sub(f) FindButton(f, buttonText).PerformClick())
    End Sub

    Public Function FindButton(parent As Control, text As String) As Button
        For Each myControl As Control In parent.Controls
            If TypeOf myControl Is Button AndAlso myControl.Text.Replace("&", "") = text Then Return CType(myControl, Button)
            Dim myFound As Button = FindButton(myControl, text)
            If myFound IsNot Nothing Then Return myFound
        Next
        Return Nothing
    End Function

    Public ReadOnly SampleLrc As String = String.Join(vbLf, "[ti:Tone Test]", "[ar:Test Artist]", "[al:Test Album]", "[re:Someone]",
        "[length:00:09]", "[00:00.50]first line", "[00:01.50]second line", "[00:03.00]third line")

    ''' <summary>
    ''' The program started and the sample lyrics opened as File > Open does, with the test MP3
    ''' beside them when asked.
    ''' </summary>
    Public Function StartWithSample(withAudio As Boolean) As LRCmaker.frmMain
        Dim myForm = StartMainForm()
        CallPrivate(myForm, "DoOpenFile", MakeSongFiles(SampleLrc, withAudio))
        Return myForm
    End Function

    Public Sub SelectRow(myGrid As TenTec.Windows.iGridLib.iGrid, index As Integer)
        For Each r As TenTec.Windows.iGridLib.iGRow In myGrid.Rows
            r.Selected = r.Index = index
        Next
        myGrid.CurRow = If(index < 0, Nothing, myGrid.Rows(index))
    End Sub

    Public Function Cell(myGrid As TenTec.Windows.iGridLib.iGrid, row As Integer, key As String) As Object
        Return myGrid.Rows(row).Cells(key).Value
    End Function

    Public Sub ClickLink(myLink As LinkLabel)
        GetType(LinkLabel).GetMethod("OnLinkClicked", ANY_INSTANCE).Invoke(myLink, {New LinkLabelLinkClickedEventArgs(myLink.Links(0))})
    End Sub

    ''' <summary>
    ''' A temporary folder holding an .lrc file of this text and, when asked, the test MP3 under
    ''' the same name.
    ''' </summary>
    Public Function MakeSongFiles(lrcText As String, withAudio As Boolean) As String
        Dim myDir As String = Path.Combine(Path.GetTempPath(), "lrcmaker_test_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(myDir)
        File.WriteAllText(Path.Combine(myDir, "song.lrc"), lrcText)
        If withAudio Then File.Copy(Path.Combine(DataDir, "song.mp3"), Path.Combine(myDir, "song.mp3"))
        Return Path.Combine(myDir, "song.lrc")
    End Function
End Module
