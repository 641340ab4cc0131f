<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program's own Form1 on one UI thread. Its program folder is app\ beside the tests: the
' build copies the program's output there (TVReserveList.exe, CtrlCmdCLI.dll,
' TVReserveList_default.ini, ...) and App.config makes it the place the program's assemblies load
' from, so the program reads and writes its files there as it does beside its exe.
Public Class App
    Public Shared ReadOnly Bin As String = Path.GetDirectoryName(GetType(App).Assembly.Location)
    Public Shared ReadOnly Dir As String = Path.Combine(Bin, "app")
    Public Shared ReadOnly Dialogs As New List(Of String)
    Public Shared Answer As DialogResult = DialogResult.Yes
    Private Shared ReadOnly jobs As New Concurrent.BlockingCollection(Of Action)
    Private Shared answering As Windows.Forms.Timer
    Private Shared ReadOnly forms As New List(Of Form1)

    Shared Sub New()
        ' The browser the program asks for through Process.Start: a script that notes each URL.
        File.WriteAllText(Path.Combine(Dir, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Path.Combine(Dir, "browser.log") & """" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(Dir, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", Dir & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim t As New Thread(Sub()
                                For Each job In jobs.GetConsumingEnumerable()
                                    job()
                                Next
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.IsBackground = True
        t.Start()
    End Sub

    ' Runs body on the UI thread and rethrows what it throws there.
    Public Shared Sub Run(ByVal body As Action)
        Dim err As Exception = Nothing
        Using done As New ManualResetEventSlim()
            jobs.Add(Sub()
                         Try
                             body()
                         Catch ex As Exception
                             err = ex
                         End Try
                         done.Set()
                     End Sub)
            If Not done.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("the UI thread did not finish")
        End Using
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ' A fresh program folder and fresh program state: every file but the program's own is deleted,
    ' the given files are written in Shift_JIS, and the modules' fields go back to their first values.
    Public Shared Sub Reset(ByVal ParamArray files As String())
        ' A closed Form1 may still have its timer running; stopped, it takes no work of the next test.
        For Each f In forms
            f.Timer1.Stop()
            f.Dispose()
        Next
        forms.Clear()
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        For Each f In Directory.GetFiles(Dir)
            If Not {".exe", ".dll", ".pdb", ".config"}.Contains(Path.GetExtension(f)) AndAlso Not {"TVReserveList_default.ini", "xdg-open"}.Contains(Path.GetFileName(f)) Then File.Delete(f)
        Next
        For Each d In Directory.GetDirectories(Dir)
            Directory.Delete(d, True)
        Next
        For i As Integer = 0 To files.Length - 2 Step 2
            WriteFile(files(i), files(i + 1))
        Next
        For Each t In GetType(Form1).Assembly.GetTypes()
            If t.IsDefined(GetType(CompilerServices.StandardModuleAttribute), False) Then
                ' Fields without an initializer (word lists, reservations) go back to Nothing / 0 too.
                For Each fi In t.GetFields(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic)
                    If Not fi.IsLiteral AndAlso Not fi.IsInitOnly Then fi.SetValue(Nothing, Nothing)
                Next
                If t.TypeInitializer IsNot Nothing Then t.TypeInitializer.Invoke(Nothing, Nothing)
            End If
        Next
        Dialogs.Clear()
        Answer = DialogResult.Yes
    End Sub

    Public Shared Sub WriteFile(ByVal name As String, ByVal text As String)
        File.WriteAllText(Path.Combine(Dir, name), text, System.Text.Encoding.GetEncoding("shift_jis"))
    End Sub

    Public Shared Function ReadFile(ByVal name As String) As String
        Dim p As String = Path.Combine(Dir, name)
        Return If(File.Exists(p), File.ReadAllText(p, System.Text.Encoding.GetEncoding("shift_jis")), "")
    End Function

    ' Reset with the given files (name, text, name, text, ...), then Form1 created and shown as the
    ' program shows it. Call on the UI thread.
    Public Shared Function Start(ByVal ParamArray files As String()) As Form1
        Reset(files)
        Return Open()
    End Function

    ' Form1 created and shown as the program shows it, in the program folder as it is (the next
    ' start of the program). Call on the UI thread.
    Public Shared Function Open() As Form1
        StartAnswering()
        Dim f As New Form1()
        forms.Add(f)
        f.Show()
        Pump()
        Return f
    End Function

    ' Lets the form handle its messages for a while (Shown, timers, repaint).
    Public Shared Sub Pump(Optional ByVal ms As Integer = 300)
        Dim until As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop While Now < until
    End Sub

    ' Pumps until cond holds or the time is up.
    Public Shared Function WaitFor(ByVal cond As Func(Of Boolean), Optional ByVal ms As Integer = 10000) As Boolean
        Dim until As Date = Now.AddMilliseconds(ms)
        Do Until cond()
            If Now > until Then Return False
            Pump(50)
        Loop
        Return True
    End Function

    ' Answers every message box and input box the program opens: notes its text in Dialogs and
    ' closes it with Answer (OK or Cancel for an input box, which keeps its text).
    Private Shared Sub StartAnswering()
        If answering IsNot Nothing Then Return
        answering = New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answering.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If f.Modal AndAlso f.DialogResult = DialogResult.None Then
                        Dim msg As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Dialogs.Add(If(msg IsNot Nothing, CStr(msg.GetValue(f)), f.Text))
                        Dim box As TextBox = f.Controls.OfType(Of TextBox).FirstOrDefault()
                        f.DialogResult = If(box IsNot Nothing, If(Answer = DialogResult.Yes, DialogResult.OK, DialogResult.Cancel), Answer)
                    End If
                Next
            End Sub
        answering.Start()
    End Sub

    ' Calls a member of the form by name, private ones included.
    Public Shared Function Method(ByVal f As Object, ByVal name As String, ByVal ParamArray args As Object()) As Object
        Try
            Return f.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(f, args)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Return Nothing
        End Try
    End Function

    ' A click of the mouse on a cell of the reservation grid, as the grid reports it.
    Public Shared Sub Click(ByVal f As Form1, ByVal col As Integer, ByVal row As Integer, Optional ByVal button As MouseButtons = MouseButtons.Left, Optional ByVal handler As String = "DataGridViewReserve_CellMouseClick")
        Method(f, handler, f.DataGridViewReserve, New DataGridViewCellMouseEventArgs(col, row, 0, 0, New MouseEventArgs(button, 1, 0, 0, 0)))
    End Sub

    ' The URLs the program has handed to the browser so far.
    Public Shared Function BrowserRequests() As String()
        Dim p As String = Path.Combine(Dir, "browser.log")
        Return If(File.Exists(p), File.ReadAllLines(p), New String() {})
    End Function

    Public Shared Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    ' A sample data file of stubs/, as copied beside the tests.
    Public Shared Function Sample(ByVal relative As String) As String
        Return Path.Combine(Bin, "stubs", relative)
    End Function

    ' The cell texts of the reservation grid, one row a line, columns joined by "|".
    Public Shared Function Grid(ByVal f As Form1) As String()
        Return f.DataGridViewReserve.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(c) c.Value & ""))).ToArray()
    End Function

End Class
