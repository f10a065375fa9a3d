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
            mHost = New clsHost(InstallDir)
            mHost.LoadPlugins()
        End If
        Return mHost
    End Function

    ''' <summary>Runs Body on the one thread that owns every window of the test run, as the program's UI thread does.</summary>
    Public Sub OnUi(ByVal Body As Action)
        If UiControl Is Nothing Then
            ' The tests name plug-in classes; they resolve to the copies the host loads from Plugins.
            AddHandler AppDomain.CurrentDomain.AssemblyResolve,
                Function(sender, e)
                    Dim file As String = IO.Path.Combine(InstallDir, "Plugins", New Reflection.AssemblyName(e.Name).Name & ".dll")
                    Return If(IO.File.Exists(file), Reflection.Assembly.LoadFrom(file), Nothing)
                End Function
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

    ''' <summary>Runs Command with the native standard error (where the Windows-DLL stand-in writes) captured.</summary>
    Public Function CaptureNativeError(ByVal Command As Action) As String
        Dim file As String = IO.Path.GetTempFileName()
        Dim saved As Integer = dup(2)
        Dim fd As Integer = open(file, &H241, &H1B6) ' O_WRONLY|O_CREAT|O_TRUNC
        dup2(fd, 2)
        close(fd)
        Try
            Command()
        Finally
            dup2(saved, 2)
            close(saved)
        End Try
        Return IO.File.ReadAllText(file)
    End Function

    ''' <summary>Runs Command; the next windows that open (one per answer) are handed in turn to the answers.</summary>
    Public Sub Answering(ByVal Command As Action, ParamArray Answers() As Action(Of Form))
        Dim queue As New Queue(Of Action(Of Form))(Answers)
        Dim timer As New Timer With {.Interval = 100}
        Dim known As New List(Of Form)(Application.OpenForms.Cast(Of Form)())
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.Visible AndAlso Not known.Contains(f) AndAlso queue.Count > 0 Then
                        known.Add(f)
                        queue.Dequeue()(f)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            Command()
        Finally
            timer.Stop()
        End Try
    End Sub

    ''' <summary>Types Text into the dialog's text box and confirms it.</summary>
    Public Function Typing(ByVal Text As String) As Action(Of Form)
        Return Sub(f)
                   FindControls(Of TextBox)(f).First().Text = Text
                   ClickButton(f, "OK")
               End Sub
    End Function

    ''' <summary>Clicks the dialog's button with that text.</summary>
    Public Function Clicking(ByVal ButtonText As String) As Action(Of Form)
        Return Sub(f) ClickButton(f, ButtonText)
    End Function

    Public Sub ClickButton(ByVal f As Form, ByVal ButtonText As String)
        FindControls(Of Button)(f).First(Function(b) b.Text.Replace("&", "") = ButtonText).PerformClick()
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
