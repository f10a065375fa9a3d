' Runs the update steps for the X10Receiver.NET program, and the first command-line argument picks
' the step. Most steps first call CheckThatClosed so that no instance of the main program is
' running while its files are replaced or deleted. Downloaded files wait in an Update folder under
' SettingsFolder, or under ProgramFolder for DoCopy only. DoCopy and DoCopy2 move them into
' ProgramFolder and its Plugins subfolder, and DoDeletion removes the plugin files listed in
' ToDelete.info. After the -docopy and -dodeletion steps the main program is started again with a
' flag that reports what was done.
Imports System.Runtime.InteropServices

Module modUpdater

    ''' <summary>
    ''' Shared machine-wide data folder, which holds the Update staging folder and the ToDelete.info
    ''' list.
    ''' </summary>
    Public SettingsFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "X10Receiver.NET"
    Public ProgramFolder As String = Application.StartupPath

    <STAThread()> _
    Public Sub Main(ByVal sArgs() As String)

        ' With no arguments the update form is shown. Each argument form below handles one
        ' separate step.
        If sArgs.Length = 0 Then
            ' Perform an update
            If Not CheckThatClosed() Then
                Return
            End If
            ActivateVisualStyles()
            Dim f As New frmUpdate
            f.DoUpdate()
        Else
            ' Only sArgs(0) is matched, and an unknown switch does nothing. The -deletefile and
            ' -deletefolder cases also read sArgs(1), so they need a second argument.
            Select Case sArgs(0)
                Case "-docopy" ' actual updating step 1 - copy files
                    If Not CheckThatClosed() Then
                        Return
                    End If
                    ' The files are moved first, then any "x10nets" processes are ended, then the
                    ' main program is started with "-autoupdated".
                    DoCopy()
                    KillX10Nets()
                    Threading.Thread.Sleep(100)
                    Application.DoEvents()
                    Process.Start(Application.StartupPath & "\X10Receiver.NET.exe", "-autoupdated")
                Case "-docopy2" ' actual updating step 2 - copy files that have been downloaded by the plugin downloader
                    DoCopy2()
                Case "-doplugindownload"
                    If Not CheckThatClosed() Then
                        Return
                    End If
                    ActivateVisualStyles()
                    Dim f As New frmPluginDownloader
                    f.ShowDialog()
                Case "-dodeletion"
                    If Not CheckThatClosed() Then
                        Return
                    End If
                    DoDeletion()
                    Process.Start(Application.StartupPath & "\X10Receiver.NET.exe", "-pluginsdeleted")
                Case "-deletefile"
                    Dim sFile As String = sArgs(1)
                    If IO.File.Exists(sFile) Then
                        IO.File.Delete(sFile)
                    End If
                Case "-deletefolder"
                    Try
                        ' Deletes the folder recursively, and any error is ignored.
                        IO.Directory.Delete(sArgs(1), True)
                    Catch
                    End Try
            End Select
        End If
    End Sub

    Private Sub KillX10Nets()
        ' Every process with this name is ended, whatever its number.
        Dim aProcs As Process() = Process.GetProcessesByName("x10nets")
        For Each p As Process In aProcs
            p.Kill()
        Next
    End Sub

    Private Sub ActivateVisualStyles()
        ' Must run before the first form is created, which is why it is called just ahead of
        ' constructing frmUpdate or frmPluginDownloader.
        Application.SetCompatibleTextRenderingDefault(False)
        Application.EnableVisualStyles()
    End Sub

    Private Sub DoCopy()
        Try
            Dim sProgramTarget As String = ProgramFolder & "\"
            Dim sSource As String = SettingsFolder & "\Update\"
            ' The staging folder under SettingsFolder is preferred, and ProgramFolder\Update is
            ' used only when it is missing. If neither exists, nothing is copied.
            If Not IO.Directory.Exists(sSource) Then
                sSource = ProgramFolder & "\Update\"
                If Not IO.Directory.Exists(sSource) Then
                    Return
                End If
            End If
            For Each f As String In IO.Directory.GetFiles(sSource, "*", IO.SearchOption.TopDirectoryOnly)
                Dim sTargetFile As String = sProgramTarget & IO.Path.GetFileName(f)
                ' An existing target is deleted first because File.Move does not overwrite.
                If IO.File.Exists(sTargetFile) Then
                    IO.File.Delete(sTargetFile)
                End If
                IO.File.Move(f, sTargetFile)
            Next
            sProgramTarget &= "Plugins\"
            sSource &= "Plugins\"
            If Not IO.Directory.Exists(sSource) Then
                ' With no Plugins subfolder, the now-emptied Update folder itself is removed
                ' without recursion. For example, "C:\Data\Update\Plugins\" trims to
                ' "...\Update\Plugins", and its parent is "...\Update".
                IO.Directory.Delete(IO.Path.GetDirectoryName(sSource.TrimEnd("\"c)))
                Return
            End If
            If Not IO.Directory.Exists(sProgramTarget) Then
                IO.Directory.CreateDirectory(sProgramTarget)
            End If
            For Each f As String In IO.Directory.GetFiles(sSource, "*", IO.SearchOption.TopDirectoryOnly)
                Dim sTargetFile As String = sProgramTarget & IO.Path.GetFileName(f)
                If IO.File.Exists(sTargetFile) Then
                    IO.File.Delete(sTargetFile)
                End If
                IO.File.Move(f, sTargetFile)
            Next
            ' Removes the whole Update staging folder, including the emptied Plugins subfolder.
            IO.Directory.Delete(IO.Path.GetDirectoryName(sSource.TrimEnd("\"c)), True)
        Catch ex As Exception
            ' Any failure stops the remaining moves and shows the message and stack trace instead
            ' of throwing.
            MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try
    End Sub

    Private Sub DoCopy2()
        Try
            Dim sProgramTarget As String = ProgramFolder & "\Plugins\"
            Dim sSource As String = SettingsFolder & "\Update\Plugins\"
            If Not IO.Directory.Exists(sSource) Then
                Return
            End If
            If Not IO.Directory.Exists(sProgramTarget) Then
                IO.Directory.CreateDirectory(sProgramTarget)
            End If
            For Each f As String In IO.Directory.GetFiles(sSource, "*", IO.SearchOption.TopDirectoryOnly)
                Dim sTargetFile As String = sProgramTarget & IO.Path.GetFileName(f)
                ' Unlike DoCopy, existing plugin files are kept and the staged copy is skipped.
                ' Skipped files are then discarded with the Update folder below.
                If Not IO.File.Exists(sTargetFile) Then
                    IO.File.Move(f, sTargetFile)
                End If
            Next
            IO.Directory.Delete(SettingsFolder & "\Update", True)
        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.NewLine & ex.StackTrace)
        End Try
    End Sub

    Private Function CheckThatClosed() As Boolean
        Dim aProcs As Process() = Process.GetProcessesByName("X10Receiver.NET")
        ' No instance is running, so the update may go on.
        If aProcs.Length = 0 Then
            Return True
        ElseIf aProcs.Length = 1 Then
            ' One instance gets up to 6 seconds to exit by itself before a window titled
            ' "X10SMInput" is looked for and sent a message. After that it gets another 6 seconds.
            aProcs(0).WaitForExit(6000)
            If aProcs(0).HasExited Then
                Return True
            Else
                Dim iOpenWindow As IntPtr = New IntPtr(FindWindow(Nothing, "X10SMInput"))
                If iOpenWindow <> IntPtr.Zero Then
                    SendMessage(iOpenWindow, &H633, &HB, New IntPtr(&HC))
                    aProcs(0).WaitForExit(6000)
                    If aProcs(0).HasExited Then
                        Return True
                    End If
                End If
            End If
            ' Shows a message asking the user to close the program and click OK, then checks the
            ' process list exactly once more.
            MessageBox.Show("Der X10Receiver.NET muss beendet werden, bevor der Updatevorgang fortgesetzt werden kann. Bitte beenden Sie ihn und klicken Sie anschließend auf OK.")
            aProcs = Process.GetProcessesByName("X10Receiver.NET")
            If aProcs.Length = 0 Then
                Return True
            Else
                MessageBox.Show("Es sind immer noch Instanzen geöffnet, der Updatevorgang muss abgebrochen werden.")
                Return False
            End If
        Else
            ' With several instances running, there is no waiting or message. The user is asked to
            ' close all of them, and the list is checked once more.
            MessageBox.Show("Es sind mehrere Instanzen des X10Receiver.NET geöffnet. Bitte beenden Sie diese alle, um den Updatevorgang fortzusetzen. Klicken Sie erst anschließend auf OK!")
            aProcs = Process.GetProcessesByName("X10Receiver.NET")
            If aProcs.Length = 0 Then
                Return True
            Else
                MessageBox.Show("Es sind immer noch Instanzen geöffnet, der Updatevorgang muss abgebrochen werden.")
                Return False
            End If
        End If
    End Function

    <DllImport("user32.dll")> _
    Public Function FindWindow(ByVal strClassName As String, ByVal strWindowName As String) As Integer
    End Function
    <DllImport("user32.dll")> _
    Private Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer
    End Function

    Private Sub DoDeletion()
        Dim sListFile As String = SettingsFolder & "\ToDelete.info"
        If Not IO.File.Exists(sListFile) Then
            Return
        End If
        ' GetFullPath normalises the folder so that the prefix check below compares like with
        ' like.
        Dim sPluginFolder As String = IO.Path.GetFullPath(ProgramFolder & "\Plugins\")
        Dim oSR As New IO.StreamReader(sListFile)
        Do
            ' Each line of the list is a path relative to the Plugins folder.
            Dim sTarget As String = IO.Path.GetFullPath(sPluginFolder & oSR.ReadLine)
            ' The resolved path must still start with the Plugins folder. Entries containing ".."
            ' or rooted paths that lead outside it are skipped.
            If sTarget.StartsWith(sPluginFolder, StringComparison.OrdinalIgnoreCase) AndAlso IO.File.Exists(sTarget) Then
                IO.File.Delete(sTarget)
            End If
            ' The loop body runs once before EndOfStream is checked, so at least one line is
            ' always read.
            If oSR.EndOfStream Then
                Exit Do
            End If
        Loop
        oSR.Close()
        ' The list is deleted only after the reader is closed, so the next run starts with no
        ' pending deletions.
        IO.File.Delete(sListFile)
    End Sub

End Module
