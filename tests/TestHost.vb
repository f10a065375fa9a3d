Imports X10Receiver
Imports Xunit
Imports System.Runtime.InteropServices

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One host for the whole test run, loading the plug-ins from the installed Plugins folder as the
''' program does, on one UI thread, and helpers that answer the dialogs a job opens.
''' </summary>
Public Module TestHost
    Public ReadOnly InstallDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "install"))
    Private mHost As clsHost
    Private UiControl As Control

    Public Function Host() As clsHost
        If mHost Is Nothing Then
            ' Made on the UI thread, which its Invoke runs on.
            OnUi(Sub()
                     mHost = New clsHost(InstallDir)
                     mHost.LoadPlugins()
                 End Sub)
        End If
        Return mHost
    End Function

    Private Resolving As Boolean

    ''' <summary>The tests name plug-in classes: they resolve to the copies the host loads from Plugins.</summary>
    Public Sub ResolvePluginsFromInstall()
        If Resolving Then Return
        Resolving = True
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim file As String = IO.Path.Combine(InstallDir, "Plugins", New Reflection.AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(file), Reflection.Assembly.LoadFrom(file), Nothing)
            End Function
    End Sub

    ''' <summary>Runs Body on the one thread that owns every window of the test run, as the program's UI thread does.</summary>
    Public Sub OnUi(ByVal Body As Action)
        If UiControl Is Nothing Then
            Dim ready As New Threading.ManualResetEvent(False)
            Dim t As New Threading.Thread(
                Sub()
                    UiControl = New Control
                    UiControl.CreateControl()
                    Dim h As IntPtr = UiControl.Handle
                    ready.Set()
                    Application.Run()
                End Sub) With {.IsBackground = True}
            t.SetApartmentState(Threading.ApartmentState.STA)
            t.Start()
            ready.WaitOne()
        End If
        UiControl.Invoke(Body)
    End Sub

    ''' <summary>Runs Command with standard output captured and returns what it printed.</summary>
    Public Function Capture(ByVal Command As Action) As String
        Dim old As IO.TextWriter = Console.Out
        Dim sw As New IO.StringWriter
        Console.SetOut(sw)
        Try
            Command()
        Finally
            Console.SetOut(old)
        End Try
        Return sw.ToString()
    End Function

    ''' <summary>A host command run with standard output captured.</summary>
    Public Function Run(ByVal Command As String, ParamArray Answers() As Action(Of Form)) As String
        Return Capture(Sub() Answering(Sub() Host.Command(Command), Answers))
    End Function

    <DllImport("libc")> Private Function dup(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function dup2(ByVal fd As Integer, ByVal fd2 As Integer) As Integer
    End Function
    <DllImport("libc")> Private Function close(ByVal fd As Integer) As Integer
    End Function
    <DllImport("libc", CharSet:=CharSet.Ansi)> Private Function open(ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    End Function

    ''' <summary>
    ''' Runs Command with a native file descriptor (2: where the Windows-DLL stand-in writes; 1: what a
    ''' started program inherits) going to a file, and returns the file's text once it holds WaitFor.
    ''' </summary>
    Public Function CaptureNative(ByVal Fd As Integer, ByVal Command As Action, Optional ByVal WaitFor As String = "") As String
        Dim file As String = IO.Path.GetTempFileName()
        Dim saved As Integer = dup(Fd)
        Dim target As Integer = open(file, &H241, &H1B6) ' O_WRONLY|O_CREAT|O_TRUNC
        dup2(target, Fd)
        close(target)
        Try
            Command()
        Finally
            dup2(saved, Fd)
            close(saved)
        End Try
        For i As Integer = 1 To 100
            If IO.File.ReadAllText(file).Contains(WaitFor) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Return IO.File.ReadAllText(file)
    End Function

    ''' <summary>
    ''' Runs Command; the next windows that open (one per answer) are handed in turn to the answers.
    ''' A dialog still open 10 s after the answers ran out is cancelled, and the test fails.
    ''' </summary>
    Public Sub Answering(ByVal Command As Action, ParamArray Answers() As Action(Of Form))
        Dim queue As New Queue(Of Action(Of Form))(Answers)
        Dim timer As New Timer With {.Interval = 100}
        Dim known As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim idle As Integer, stuck As String = Nothing
        AddHandler timer.Tick,
            Sub()
                known.RemoveAll(Function(k) Not k.Visible) ' a dialog shown again is answered again
                Dim modal As List(Of Form) = Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Modal).ToList()
                For Each f As Form In modal
                    If Not known.Contains(f) AndAlso queue.Count > 0 Then
                        known.Add(f)
                        ' Posted, so that a dialog the answer opens is answered by the next tick.
                        Dim answer As Action(Of Form) = queue.Dequeue()
                        f.BeginInvoke(answer, f)
                        idle = 0
                    End If
                Next
                idle = If(queue.Count = 0 AndAlso modal.Count > 0, idle + 1, 0)
                If idle > 100 Then
                    stuck = modal.Last().Text & ": " & If(modal.Last().GetType().Name = "MessageBoxForm", BoxText(modal.Last()), "")
                    modal.Last().DialogResult = DialogResult.Cancel
                End If
            End Sub
        timer.Start()
        Try
            Command()
        Finally
            timer.Stop()
        End Try
        If stuck IsNot Nothing Then Throw New Exception("Unbeantworteter Dialog " & stuck)
    End Sub

    ''' <summary>Types Text into the dialog's text box and confirms it.</summary>
    Public Function Typing(ByVal Text As String) As Action(Of Form)
        Return Sub(f)
                   FindControls(Of TextBox)(f).First().Text = Text
                   ClickButton(f, "OK")
               End Sub
    End Function

    ''' <summary>Clicks the dialog's button with that text.</summary>
    Public Function Choosing(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = Result
    End Function

    Public Function Clicking(ByVal ButtonText As String) As Action(Of Form)
        Return Sub(f) ClickButton(f, ButtonText)
    End Function

    ''' <summary>The text of a message box.</summary>
    Public Function BoxText(ByVal f As Form) As String
        Return CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>Notes the message box's text in Seen and clicks its button with that text.</summary>
    Public Function Noting(ByVal Seen As List(Of String), ByVal ButtonText As String) As Action(Of Form)
        Return Sub(f)
                   Seen.Add(BoxText(f))
                   ClickButton(f, ButtonText)
               End Sub
    End Function

    Public Sub ClickButton(ByVal f As Form, ByVal ButtonText As String)
        ClickOn(FindControls(Of Button)(f).First(Function(b) b.Text.Replace("&", "") = ButtonText))
    End Sub

    ''' <summary>A click on the button. (Under Mono, PerformClick does nothing on a form that was shown before ShowDialog.)</summary>
    Public Sub ClickOn(ByVal b As Button)
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(b, {EventArgs.Empty})
    End Sub

    Public Function FindControls(Of T As Control)(ByVal Parent As Control) As List(Of T)
        Dim found As New List(Of T)
        For Each c As Control In Parent.Controls
            If TypeOf c Is T Then found.Add(CType(c, T))
            found.AddRange(FindControls(Of T)(c))
        Next
        Return found
    End Function

    ''' <summary>Lets the message loop run for the given time.</summary>
    Public Sub Pump(ByVal Milliseconds As Integer)
        Dim sw As Stopwatch = Stopwatch.StartNew()
        Do While sw.ElapsedMilliseconds < Milliseconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub
End Module
