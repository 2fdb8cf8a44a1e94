' Runs each test on one UI thread, as the program runs its screens on its main thread, and answers
' the message boxes that the program shows, as a user would, from a timer on that thread.
Public Module Ui
    Private ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    Private UiThread As Threading.Thread
    Private Stuck As Boolean
    Private WithEvents Answerer As Timer
    Public ReadOnly Answers As New Queue(Of String)
    Public ReadOnly Seen As New List(Of String)

    ' Runs body on the UI thread and rethrows what it threw.
    Public Sub Run(ByVal body As Action)
        If Stuck Then Throw New TimeoutException("UI thread stuck in an earlier test")
        SyncLock Work
            If UiThread Is Nothing Then
                UiThread = New Threading.Thread(Sub()
                                                    For Each a In Work.GetConsumingEnumerable()
                                                        a()
                                                    Next
                                                End Sub)
                UiThread.SetApartmentState(Threading.ApartmentState.STA)
                UiThread.IsBackground = True
                UiThread.Start()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim()
        Work.Add(Sub()
                     Try
                         Answers.Clear() : Seen.Clear()
                         If Answerer Is Nothing Then Answerer = New Timer With {.Interval = 150, .Enabled = True}
                         body()
                     Catch ex As Exception
                         failure = ex
                     Finally
                         For Each f In Application.OpenForms.Cast(Of Form).ToList()
                             f.Dispose()
                         Next
                         done.Set()
                     End Try
                 End Sub)
        If Not done.Wait(TimeSpan.FromMinutes(3)) Then
            Stuck = True
            Throw New TimeoutException("UI thread did not finish")
        End If
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ' Lets the screen handle what is pending, as its message loop does.
    Public Sub Pump(Optional ByVal times As Integer = 5)
        For i = 1 To times
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Next
    End Sub

    ' Raises a control's event as the message loop does (OnKeyDown, OnKeyPress, ...).
    Public Sub Raise(ByVal target As Control, ByVal name As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {e})
    End Sub

    ' Runs act on the window titled title once it is open, as a user works in a modal window.
    Public Sub OnWindow(ByVal title As String, ByVal act As Action(Of Form))
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim w = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Text = title AndAlso x.Visible)
                               If w Is Nothing Then Return
                               t.Stop()
                               act(w)
                           End Sub
        t.Start()
    End Sub

    ' Starts the program as the POS does, with its 11 arguments, on a copy of mono named TORREVAN as
    ' run.sh starts it, since Mono names another process after its runtime.
    Public Function StartProgram(ByVal args As String) As Diagnostics.Process
        Dim dir = IO.Path.GetDirectoryName(GetType(frmUpdate).Assembly.Location)
        Dim runtime = IO.Path.Combine(dir, "TORREVAN")
        If Not IO.File.Exists(runtime) Then Diagnostics.Process.Start("cp", "/proc/" & Diagnostics.Process.GetCurrentProcess().Id & "/exe " & runtime).WaitForExit()
        Dim si As New Diagnostics.ProcessStartInfo(runtime, "TORREVAN.exe " & args) With {.WorkingDirectory = dir, .UseShellExecute = False, .RedirectStandardOutput = True}
        si.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Diagnostics.Process.Start(si)
    End Function

    ' The first window on the screen whose title matches title, as another program shows it
    ' (xdotool), once it is there; Nothing when none is there within seconds.
    Public Function WaitForWindow(ByVal title As String, Optional ByVal seconds As Integer = 30) As String
        For i = 1 To seconds * 2
            Dim si As New Diagnostics.ProcessStartInfo("xdotool", "search --onlyvisible --name ""^" & title & "$""") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Dim found = Diagnostics.Process.Start(si).StandardOutput.ReadToEnd().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If found.Length > 0 Then Return found(0)
            Threading.Thread.Sleep(500)
        Next
        Return Nothing
    End Function

    Public Function Scalar(ByVal sql As String) As Object
        Return Con.GetValueFromTbl(sql, True, Nothing, 30)
    End Function

    ' Answers Mono's file dialog titled title ("Open", "Save As") with path: types the file name and
    ' presses Open or Save, again on each tick until the dialog closes, as its first ticks may come
    ' before it is ready.
    Public Sub AnswerFileDialog(ByVal title As String, ByVal path As String)
        Dim seen As Boolean = False
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               Dim w = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.Text = title)
                               If w Is Nothing Then
                                   If seen Then t.Dispose()
                                   Return
                               End If
                               seen = True
                               For Each c In w.Controls.OfType(Of ComboBox)().Where(Function(x) x.GetType() Is GetType(ComboBox) AndAlso x.DropDownStyle = ComboBoxStyle.DropDown)
                                   c.Text = path
                               Next
                               w.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = title.Split(" "c)(0)).PerformClick()
                           End Sub
        t.Start()
    End Sub

    ' Answers an open message box with the next queued button text (OK when none is queued).
    Private Sub Answerer_Tick(sender As Object, e As EventArgs) Handles Answerer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name <> "MessageBoxForm" Then Continue For
            Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f)
            Seen.Add(CStr(text))
            Dim answer = If(Answers.Count > 0, Answers.Dequeue(), "")
            Dim buttons = f.Controls.OfType(Of Button)().ToList()
            Dim b = buttons.FirstOrDefault(Function(x) x.Text.Replace("&", "") = answer)
            If b Is Nothing Then b = buttons.First()
            b.PerformClick()
        Next
    End Sub
End Module
