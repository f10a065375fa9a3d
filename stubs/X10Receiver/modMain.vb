' Stand-in for the main program (X10Receiver.NET.exe): loads X10GenericRemote and the plug-ins in
' Plugins/*.dll, is their host, and carries out the commands typed on standard input on the UI
' thread. It prints the switch it was started with.
Module modMain
    <STAThread()>
    Sub Main(ByVal args() As String)
        ' Started by the Updater with a Windows path ("folder\X10Receiver.NET.exe"), Mono takes the
        ' folder before the last "/" as the application base; the program's assemblies lie beside it.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(sender, e)
                Dim file As String = IO.Path.Combine(Application.StartupPath, New Reflection.AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(file), Reflection.Assembly.LoadFrom(file), Nothing)
            End Function
        Run(args)
    End Sub

    Private Sub Run(ByVal args() As String)
        Console.WriteLine("X10Receiver.NET gestartet " & String.Join(" ", args))
        Dim host As New clsHost(Application.StartupPath)
        host.LoadPlugins()
        Dim reader As New Threading.Thread(
            Sub()
                Dim line As String = Console.ReadLine()
                Do While line IsNot Nothing
                    Dim command As String = line
                    host.UI.BeginInvoke(New MethodInvoker(Sub() host.Command(command)))
                    line = Console.ReadLine()
                Loop
                host.UI.BeginInvoke(New MethodInvoker(Sub() host.Command("quit")))
            End Sub)
        reader.IsBackground = True
        reader.Start()
        Application.Run()
    End Sub
End Module
