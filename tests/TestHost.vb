Imports X10Receiver
Imports Xunit

''' <summary>
''' One host for the whole test run, loading the plug-ins from the installed Plugins folder as the
''' program does, and helpers that answer the dialogs a job opens.
''' </summary>
Public Module TestHost
    Public ReadOnly InstallDir As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "install"))
    Private mHost As clsHost

    Public Function Host() As clsHost
        If mHost Is Nothing Then
            mHost = New clsHost(InstallDir)
            mHost.LoadPlugins()
        End If
        Return mHost
    End Function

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

    ''' <summary>Runs Command; the next dialogs that open (one per answer) are handed in turn to the answers.</summary>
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
                   f.DialogResult = DialogResult.OK
                   If f.AcceptButton IsNot Nothing Then f.AcceptButton.PerformClick()
               End Sub
    End Function

    ''' <summary>Closes the dialog with Result.</summary>
    Public Function Choosing(ByVal Result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = Result
    End Function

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
