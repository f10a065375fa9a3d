Imports Xunit
Imports Updater
Imports UpdateServer

''' <summary>
''' Every switch of the Updater through modUpdater.Main, with its folders pointed at temporary ones.
''' Downloads and the main program's start use Application.StartupPath, the test host's folder: the
''' tests lay the main program and a Plugins folder there and remove them again.
''' </summary>
Public Class UpdaterTests
    Implements IDisposable
    ''' <summary>
    ''' Every server in this class binds this fixed port, and the constructor points http_proxy at
    ''' it. Parallelization is switched off for the whole run, so two servers never bind it at once.
    ''' </summary>
    Private Const Port As Integer = 18329
    ''' <summary>
    ''' Read once for the class. The constructor lays the main program and a fresh Plugins folder
    ''' out here, and Dispose removes them, so each test starts from the same files.
    ''' </summary>
    Private Shared ReadOnly StartupPath As String = Application.StartupPath
    Private ProgramDir, SettingsDir As String

    ''' <summary>A server that serves its own update list, as a test behind the licence gate does.</summary>
    Private Class ListServer
        Inherits clsUpdateServer
        ''' <summary>
        ''' The body returned for any request whose path ends in /update.php.
        ''' </summary>
        Private ReadOnly List As String
        ''' <summary>
        ''' Holds each request's scheme, host and path without the query, in arrival order. Tests
        ''' compare it whole, so an extra or reordered request fails them.
        ''' </summary>
        Public ReadOnly Asked As New List(Of String)
        Public Sub New(ByVal ServedFolder As String, ByVal UpdateList As String)
            MyBase.New(Port, ServedFolder)
            List = UpdateList
        End Sub
        ''' <summary>
        ''' Every request is recorded first. update.php gets List as UTF-8 bytes, and anything else
        ''' falls through to the base server, which answers from ServedFolder.
        ''' </summary>
        Protected Overrides Function Answer(ByVal Url As Uri) As Byte()
            Asked.Add(Url.GetLeftPart(UriPartial.Path))
            If Url.AbsolutePath.EndsWith("/update.php") Then Return Text.Encoding.UTF8.GetBytes(List)
            Return MyBase.Answer(Url)
        End Function
    End Class

    ''' <summary>
    ''' xUnit creates a new instance for each test, so this setup runs before every Fact and Dispose
    ''' runs after it.
    ''' </summary>
    Public Sub New()
        ' The setting that points the Updater's URLs at the stand-in server.
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & Port)
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software")
        ' The plug-in manager keeps its list in the settings folder that the main program creates.
        IO.Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "X10Receiver.NET"))
        ' Each test starts with no serial registered, so only tests that call
        ' RegisterPlaceholderSerial get past the licence check. Passing False means a missing
        ' value is not an error.
        SerialKey().DeleteValue(SerialName, False)
        ' Two fresh temporary folders per test, which are handed to modUpdater below as its
        ' program and settings folders.
        ProgramDir = NewDir()
        SettingsDir = NewDir()
        IO.Directory.CreateDirectory(IO.Path.Combine(ProgramDir, "Plugins"))
        ' The program folder gets the main program, the interface library and two plug-ins. The
        ' update, copy and deletion switches compare against or replace these files.
        For Each f As String In {"X10Receiver.NET.exe", "X10Interfaces.dll"}
            IO.File.Copy(IO.Path.Combine(InstallDir, f), IO.Path.Combine(ProgramDir, f))
        Next
        For Each f As String In {"X10Diverses.dll", "X10GRExtensions.dll"}
            IO.File.Copy(IO.Path.Combine(InstallDir, "Plugins", f), IO.Path.Combine(ProgramDir, "Plugins", f))
        Next
        modUpdater.ProgramFolder = ProgramDir
        modUpdater.SettingsFolder = SettingsDir
        ' Removes a Plugins folder left by an earlier run, so the download tests check their
        ' assertions against an empty folder.
        If IO.Directory.Exists(IO.Path.Combine(StartupPath, "Plugins")) Then IO.Directory.Delete(IO.Path.Combine(StartupPath, "Plugins"), True)
        IO.Directory.CreateDirectory(IO.Path.Combine(StartupPath, "Plugins"))
        ' Overwrite is True because copies stay behind when a run ends before Dispose.
        For Each f As String In MainProgram
            IO.File.Copy(IO.Path.Combine(InstallDir, f), IO.Path.Combine(StartupPath, f), True)
        Next
    End Sub

    ''' <summary>
    ''' The files laid into StartupPath. Dispose deletes exactly this set, so a file added here is
    ''' also cleaned up.
    ''' </summary>
    Private Shared ReadOnly MainProgram As String() = {"X10Receiver.NET.exe", "X10Interfaces.dll", "X10GenericRemote.dll"}

    Private Const SerialName As String = "X10Receiver.NET-Serial"

    ''' <summary>
    ''' CreateSubKey opens the key or creates it when it is absent, so setting or deleting the value
    ''' works on a fresh registry.
    ''' </summary>
    Private Shared Function SerialKey() As Microsoft.Win32.RegistryKey
        Return Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Lannozo\ValidationSystems")
    End Function

    ''' <summary>
    ''' A placeholder for the registered serial, so that the update check reaches its server: a test
    ''' that serves its own list begins behind the licence check; the stand-in server refuses it.
    ''' </summary>
    Private Shared Sub RegisterPlaceholderSerial()
        ' Written to the same value that the constructor and Dispose delete, so it lasts only for
        ' the current test.
        SerialKey().SetValue(SerialName, "placeholder")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' False tolerates an absent value. The Plugins folder is deleted recursively, together
        ' with whatever downloads put into it.
        SerialKey().DeleteValue(SerialName, False)
        IO.Directory.Delete(IO.Path.Combine(StartupPath, "Plugins"), True)
        For Each f As String In MainProgram
            IO.File.Delete(IO.Path.Combine(StartupPath, f))
        Next
    End Sub

    ''' <summary>
    ''' The GUID in "N" format keeps the folders of different tests and runs apart. Dispose does not
    ''' remove these folders.
    ''' </summary>
    Private Shared Function NewDir() As String
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath(), "x10upd_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>
    ''' Creates the parent folders first, so a test can write a nested path such as
    ''' Update\Plugins\name in one call.
    ''' </summary>
    Private Shared Sub Write(ByVal Path As String, ByVal Content As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
        IO.File.WriteAllText(Path, Content)
    End Sub

    Private Shared Function FileList(ParamArray Entries() As String) As String
        Return "<Files>" & String.Concat(Entries.Select(Function(e)
                                                           Dim p() As String = e.Split(" "c)
                                                           Dim v() As String = p(1).Split("."c)
                                                           Return String.Format("<File Filename=""{0}"" Major=""{1}"" Minor=""{2}"" Build=""{3}"" Private=""{4}"" />", p(0), v(0), v(1), v(2), v(3))
                                                       End Function)) & "</Files>"
    End Function

    ''' <summary>Runs Body with Server answering; its certificate is trusted meanwhile, as a user trusts it.</summary>
    Private Shared Sub Serving(ByVal Server As clsUpdateServer, ByVal Body As Action)
        Server.Start()
        ' Accepts only a certificate whose hash equals the server's own. It is reset in Finally,
        ' and the server is stopped even when Body throws, so neither leaks into the next test.
        Net.ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) certificate.GetCertHashString() = Server.Certificate.GetCertHashString()
        Try
            Body()
        Finally
            Net.ServicePointManager.ServerCertificateValidationCallback = Nothing
            Server.Stop()
        End Try
    End Sub

    ''' <summary>Runs the Updater with Switch; True when it started the main program with StartSwitch, which is then ended.</summary>
    Private Shared Function StartsMainProgram(ByVal Switch As String, ByVal StartSwitch As String) As Boolean
        Dim line As String = "X10Receiver.NET gestartet " & StartSwitch
        ' The started main program writes this line to the standard output it inherits.
        ' CaptureNative points descriptor 1 at a file while Main runs, then polls the file for the
        ' line, up to 100 times every 100 ms.
        Dim started As Boolean = CaptureNative(1, Sub() OnUi(Sub() modUpdater.Main({Switch})), line).Contains(line)
        ' The started program outlives Main, so every process whose /proc cmdline (NUL-separated,
        ' joined with spaces) contains the exe name and StartSwitch is killed. Entries without a
        ' readable cmdline, and processes already gone, are skipped by the empty Catch.
        For Each dir As String In IO.Directory.GetDirectories("/proc")
            Try
                If IO.File.ReadAllText(IO.Path.Combine(dir, "cmdline")).Replace(ChrW(0), " ").Contains("X10Receiver.NET.exe " & StartSwitch) Then
                    Process.GetProcessById(CInt(IO.Path.GetFileName(dir))).Kill()
                End If
            Catch
            End Try
        Next
        ' started was read before the kill loop, so the result depends on the printed line, not on
        ' whether a process was found.
        Return started
    End Function

    <Fact>
    Public Sub UpdateCheckEndsAtTheLicenceGate()
        Dim seen As New List(Of String)
        Serving(New clsUpdateServer(Port, InstallDir),
                Sub()
                    ' In each run the first window is noted and confirmed, the second is cancelled
                    ' without being noted, and the third is noted and answered No. The second run,
                    ' with a serial registered, is expected to end with the serial error instead
                    ' of the download error.
                    OnUi(Sub() Answering(Sub() modUpdater.Main({}), Noting(seen, "OK"), Sub(f) f.DialogResult = DialogResult.Cancel, Noting(seen, "No")))
                    RegisterPlaceholderSerial()
                    OnUi(Sub() Answering(Sub() modUpdater.Main({}), Noting(seen, "OK"), Sub(f) f.DialogResult = DialogResult.Cancel, Noting(seen, "No")))
                End Sub)
        Assert.Equal({"Downloadfehler beim Update", "Soll der X10Receiver jetzt gestartet werden",
                      "Fehler beim Update: ungültiger Serial", "Soll der X10Receiver jetzt gestartet werden"}, seen)
    End Sub

    <Fact>
    Public Sub UpdateDownloadsNewerPluginsBehindTheGate()
        Dim served As String = NewDir()
        ' Only X10Diverses.dll is served. Its text "neu" is a marker the assertions read back, not
        ' an assembly.
        Write(IO.Path.Combine(served, "X10Diverses.dll"), "neu")
        RegisterPlaceholderSerial()
        Dim steps As New List(Of Boolean)
        Dim server As New ListServer(served, FileList("X10Diverses.dll 2.0.0.0", "X10GRExtensions.dll 1.0.0.0"))
        Serving(server,
                Sub()
                    OnUi(Sub() Answering(Sub() modUpdater.Main({}),
                                         Sub(f)
                                             Dim u As frmUpdate = CType(f, frmUpdate)
                                             ' Takes the six progress check boxes when the update
                                             ' window is first seen as modal. The expected states
                                             ' mark every step done except the one for no update
                                             ' being available.
                                             steps.AddRange({u.chkConn.Checked, u.chkDownInfo.Checked, u.chkNoUpAviable.Checked, u.chkDownloading.Checked, u.chkFullyDownloaded.Checked, u.chkFinish.Checked})
                                             u.DialogResult = DialogResult.Cancel
                                         End Sub, Clicking("No")))
                End Sub)
        Assert.Equal({True, True, False, True, True, True}, steps)
        Assert.Equal("neu", IO.File.ReadAllText(IO.Path.Combine(StartupPath, "Plugins", "X10Diverses.dll")))
        Assert.False(IO.File.Exists(IO.Path.Combine(StartupPath, "Plugins", "X10GRExtensions.dll")))
        ' Only two requests are expected: the list over http and the single file over https.
        ' X10GRExtensions.dll is never asked for.
        Assert.Equal({"http://v1.updateserver.example/plugins/update.php", "https://v1.updateserver.example/plugins/X10Diverses.dll"}, server.Asked)
    End Sub

    <Fact>
    Public Sub NewerVersionsAreFoundByEachPart()
        ' Copies of X10Interfaces.dll under other names give Build.dll and Older.dll a version on
        ' disk to compare with the list.
        IO.File.Copy(IO.Path.Combine(ProgramDir, "X10Interfaces.dll"), IO.Path.Combine(ProgramDir, "Plugins", "Build.dll"))
        IO.File.Copy(IO.Path.Combine(ProgramDir, "X10Interfaces.dll"), IO.Path.Combine(ProgramDir, "Plugins", "Older.dll"))
        ' The expected result keeps the exe, X10Interfaces, Build.dll and X10Diverses, which raise
        ' the major, minor, build and private part in turn. It drops X10GRExtensions, Older.dll
        ' and Unknown.dll, and the last of these is not installed at all.
        Dim list As String = FileList("X10Receiver.NET.exe 2.0.0.0", "X10Interfaces.dll 1.1.0.0", "Build.dll 1.0.1.0", "X10Diverses.dll 1.0.0.1",
                                      "X10GRExtensions.dll 1.0.0.0", "Older.dll 0.9.9.9", "Unknown.dll 9.0.0.0")
        Dim found As List(Of String) = Nothing
        RegisterPlaceholderSerial()
        ' Three answers are tried in turn: the valid list, a body that is not XML, and truncated
        ' XML. found is checked for the list inside the loop, and after the loop only the
        ' truncated answer's result is checked.
        For Each answer As String In {list, "error", "<Files><File"}
            Serving(New ListServer(InstallDir, answer),
                    Sub()
                        ' The form is built on the UI thread. UpdatesAvailable returns "ok" first,
                        ' followed by the names it found.
                        OnUi(Sub() found = New frmUpdate().UpdatesAvailable())
                    End Sub)
            If answer = list Then Assert.Equal({"ok", "X10Receiver.NET.exe", "X10Interfaces.dll", "Build.dll", "X10Diverses.dll"}, found)
        Next
        Assert.Equal("parsingerror", found.Single())
    End Sub

    <Fact>
    Public Sub DoCopyReplacesTheProgramFilesAndStartsTheProgram()
        ' Staged files under Settings\Update mirror the program folder's layout. The settings file
        ' beside Update must survive the copy.
        Write(IO.Path.Combine(SettingsDir, "Update", "X10Interfaces.dll"), "neu")
        Write(IO.Path.Combine(SettingsDir, "Update", "Plugins", "X10Diverses.dll"), "neu2")
        Write(IO.Path.Combine(SettingsDir, "Wohnzimmer.x10Rec"), "liste")
        ' -docopy must copy the staged files over the program folder, remove Update and restart
        ' the main program with -autoupdated.
        Assert.True(StartsMainProgram("-docopy", "-autoupdated"))
        Assert.True(IO.File.Exists(IO.Path.Combine(SettingsDir, "Wohnzimmer.x10Rec")))
        Assert.Equal("neu", IO.File.ReadAllText(IO.Path.Combine(ProgramDir, "X10Interfaces.dll")))
        Assert.Equal("neu2", IO.File.ReadAllText(IO.Path.Combine(ProgramDir, "Plugins", "X10Diverses.dll")))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(SettingsDir, "Update")))
    End Sub

    <Fact>
    Public Sub DoCopy2AddsOnlyNewPlugins()
        Write(IO.Path.Combine(SettingsDir, "Update", "Plugins", "X10Diverses.dll"), "neu")
        Write(IO.Path.Combine(SettingsDir, "Update", "Plugins", "Extra.dll"), "extra")
        ' Run without Answering or StartsMainProgram. The assertions expect an existing plug-in to
        ' be kept, a missing one added, and Update removed either way.
        OnUi(Sub() modUpdater.Main({"-docopy2"}))
        Assert.NotEqual("neu", IO.File.ReadAllText(IO.Path.Combine(ProgramDir, "Plugins", "X10Diverses.dll")))
        Assert.Equal("extra", IO.File.ReadAllText(IO.Path.Combine(ProgramDir, "Plugins", "Extra.dll")))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(SettingsDir, "Update")))
    End Sub

    <Fact>
    Public Sub DoDeletionDeletesListedPluginsOnly()
        Write(IO.Path.Combine(ProgramDir, "outside.dll"), "x")
        ' Entries are separated by LF. The second entry climbs out of Plugins, and the assertions
        ' require that file to stay in place.
        Write(IO.Path.Combine(SettingsDir, "ToDelete.info"), "X10Diverses.dll" & vbLf & "..\outside.dll")
        Assert.True(StartsMainProgram("-dodeletion", "-pluginsdeleted"))
        Assert.False(IO.File.Exists(IO.Path.Combine(ProgramDir, "Plugins", "X10Diverses.dll")))
        Assert.True(IO.File.Exists(IO.Path.Combine(ProgramDir, "Plugins", "X10GRExtensions.dll")))
        Assert.True(IO.File.Exists(IO.Path.Combine(ProgramDir, "outside.dll")))
        Assert.False(IO.File.Exists(IO.Path.Combine(SettingsDir, "ToDelete.info")))
    End Sub

    <Fact>
    Public Sub DeleteFileAndFolder()
        Dim file As String = IO.Path.Combine(ProgramDir, "weg.txt")
        Write(file, "x")
        ' The path follows the switch as the second argument. The folder switch then removes
        ' ProgramDir with all its contents.
        modUpdater.Main({"-deletefile", file})
        Assert.False(IO.File.Exists(file))
        modUpdater.Main({"-deletefolder", ProgramDir})
        Assert.False(IO.Directory.Exists(ProgramDir))
    End Sub

    <Fact>
    Public Sub PluginManagerEndsAtTheLicenceGate()
        Dim seen As New List(Of String)
        Serving(New clsUpdateServer(Port, InstallDir),
                Sub()
                    ' The first window gets an answer that does nothing. Answering still counts it
                    ' as known, so it is not answered again while it stays visible. The two boxes
                    ' after it are noted.
                    OnUi(Sub() Answering(Sub() modUpdater.Main({"-doplugindownload"}), Sub(f)
                                                                                             End Sub, Noting(seen, "OK"), Noting(seen, "No")))
                End Sub)
        Assert.Equal({"Es sind keine neuen Plugins zum Download vorhanden", "Soll der X10Receiver wieder gestartet werden?"}, seen)
    End Sub

    <Fact>
    Public Sub PluginManagerBehindTheGate()
        ' Only Local.dll is expected in the local list; X10Interfaces.dll in the same folder is
        ' not listed. Local.dll is then deleted through cmdLöschen.
        IO.File.Copy(IO.Path.Combine(InstallDir, "X10Interfaces.dll"), IO.Path.Combine(StartupPath, "Plugins", "X10Interfaces.dll"))
        IO.File.Copy(IO.Path.Combine(InstallDir, "X10Interfaces.dll"), IO.Path.Combine(StartupPath, "Plugins", "Local.dll"))
        Dim served As String = NewDir()
        IO.File.Copy(IO.Path.Combine(InstallDir, "Plugins", "X10GRExtensions.dll"), IO.Path.Combine(served, "X10GRExtensions.dll"))
        IO.File.Copy(IO.Path.Combine(InstallDir, "X10GenericRemote.dll"), IO.Path.Combine(served, "X10GenericRemote.dll"))
        Dim seen As New List(Of String)
        Dim shown As New List(Of String)
        ' The second entry's name leaves the Plugins folder. The assertions expect its download to
        ' fail with a message and nothing written beside Plugins.
        Dim server As New ListServer(served, FileList("X10GRExtensions.dll 1.0.0.0", "..\evil.dll 1.0.0.0"))
        Serving(server,
                Sub()
                    OnUi(Sub() Answering(Sub() modUpdater.Main({"-doplugindownload"}),
                                         Sub(d)
                                             Dim f As frmPluginDownloader = CType(d, frmPluginDownloader)
                                             shown.AddRange(f.lstLocalPlugins.Items.Cast(Of String)())
                                             f.lstLocalPlugins.SelectedItem = "Local.dll"
                                             shown.Add(f.lblLocVersion.Text)
                                             ClickOn(f.cmdLöschen)
                                             f.lstRemotePlugins.SelectedItem = "X10GRExtensions.dll"
                                             ClickOn(f.cmdDownload)
                                             f.lstRemotePlugins.SelectedItem = "..\evil.dll"
                                             ClickOn(f.cmdDownload)
                                             ClickOn(f.cmdSchließen)
                                         End Sub, Clicking("Yes"), Noting(seen, "Yes"), Noting(seen, "OK"), Noting(seen, "OK"), Noting(seen, "No")))
                End Sub)
        Assert.Equal({"Local.dll", "Version: 1.0.0.0"}, shown)
        Assert.False(IO.File.Exists(IO.Path.Combine(StartupPath, "Plugins", "Local.dll")))
        Assert.Equal("Die folgenden Dateien werden von X10GRExtensions.dll benötigt: X10GenericRemote.dll. Wollen Sie sie ebenfalls herunterladen?", seen(0))
        Assert.Equal("Der Download schlug fehl", seen(2))
        Assert.True(IO.File.Exists(IO.Path.Combine(StartupPath, "Plugins", "X10GRExtensions.dll")))
        Assert.True(IO.File.Exists(IO.Path.Combine(StartupPath, "Plugins", "X10GenericRemote.dll")))
        Assert.False(IO.File.Exists(IO.Path.Combine(StartupPath, "evil.dll")))
        ' Expected order: the list, the dependency check for X10GRExtensions, the required library
        ' before the plug-in itself, then one dependency check for the climbing name, which is
        ' never downloaded.
        Assert.Equal({"http://v1.pluginserver.example/plugins/update.php", "https://v1.pluginserver.example/plugins/requireddlls.calculate.php",
                      "https://v1.pluginserver.example/plugins/X10GenericRemote.dll", "https://v1.pluginserver.example/plugins/X10GRExtensions.dll",
                      "https://v1.pluginserver.example/plugins/requireddlls.calculate.php"}, server.Asked)
    End Sub

    <Fact>
    Public Sub UpdaterGivesUpWhileTheMainProgramRuns()
        ' /bin/sleep is copied under the main program's name, so a process of that name runs for
        ' 60 s while -docopy is expected to refuse with two boxes and keep the staged file.
        Dim exe As String = IO.Path.Combine(NewDir(), "X10Receiver.NET")
        IO.File.Copy("/bin/sleep", exe)
        Process.Start("chmod", "+x " & exe).WaitForExit()
        Dim running As Process = Process.Start(New ProcessStartInfo(exe, "60") With {.UseShellExecute = False})
        Dim seen As New List(Of String)
        Write(IO.Path.Combine(SettingsDir, "Update", "X10Interfaces.dll"), "neu")
        Try
            OnUi(Sub() Answering(Sub() modUpdater.Main({"-docopy"}), Noting(seen, "OK"), Noting(seen, "OK")))
        Finally
            ' Killed in Finally, so a failing Main does not leave the process running.
            running.Kill()
        End Try
        Assert.StartsWith("Der X10Receiver.NET muss beendet werden", seen(0))
        Assert.StartsWith("Es sind immer noch Instanzen geöffnet", seen(1))
        Assert.True(IO.File.Exists(IO.Path.Combine(SettingsDir, "Update", "X10Interfaces.dll")))
    End Sub
End Class
