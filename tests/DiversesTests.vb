Imports Xunit

''' <summary>Every job of plug-in 17 and the handlers 207 and 210, through the host as the program joins them.</summary>
Public Class DiversesTests
    ''' <summary>
    ''' Each call makes a new folder named x10test_ plus a GUID in "N" form (32 hex digits, no
    ''' dashes), so tests never share output files; the folder is not removed afterwards.
    ''' </summary>
    Private Shared Function TempDir() As String
        Dim d As String = IO.Path.Combine(IO.Path.GetTempPath(), "x10test_" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    ''' <summary>A shell script that writes its first argument (or "ok") into Target.</summary>
    Private Shared Function Script(ByVal Folder As String, ByVal Target As String) As String
        ' The fixed file name matters: ProgramPickedInTheDialogRuns compares the action
        ' description with exactly this name.
        Dim path As String = IO.Path.Combine(Folder, "x10_shell_command_test_script.sh")
        ' Lines are joined with vbLf because /bin/sh would read a trailing CR as part of the
        ' command; ${1:-ok} expands to the first argument, or to ok when it is missing or empty,
        ' so a run without parameter writes ok and one with parameter a&b writes a&b into Target.
        IO.File.WriteAllText(path, "#!/bin/sh" & vbLf & "echo ""${1:-ok}"" > " & Target & vbLf)
        ' chmod +x makes the script runnable as a program of its own, and WaitForExit ensures the
        ' mode is set before any action starts it.
        Process.Start("chmod", "+x " & path).WaitForExit()
        Return path
    End Function

    ''' <summary>What the script wrote, once the started process had time to run.</summary>
    Private Shared Function ScriptOutput(ByVal Folder As String) As String
        Pump(1000)
        ' Trim drops the newline that echo appends, so the assertions compare with the bare word.
        Return IO.File.ReadAllText(IO.Path.Combine(Folder, "out")).Trim()
    End Function

    ''' <summary>Starts a process under a name of its own and returns it.</summary>
    Private Shared Function StartNamed(ByVal Name As String) As Process
        ' The copy of /bin/sleep is named Name, so the started process carries that name wherever
        ' processes are looked up by name; the copy is made once per temp folder and reused by
        ' later calls.
        Dim exe As String = IO.Path.Combine(IO.Path.GetTempPath(), Name)
        If Not IO.File.Exists(exe) Then IO.File.Copy("/bin/sleep", exe) : Process.Start("chmod", "+x " & exe).WaitForExit()
        ' Argument 60 keeps the process alive for a minute; UseShellExecute = False starts the
        ' file directly and gives a Process object to wait on or kill.
        Return Process.Start(New ProcessStartInfo(exe, "60") With {.UseShellExecute = False})
    End Function

    Private Shared Function Picking(ByVal File As String) As Action(Of Form)
        Return Sub(f)
                   ' The editable ComboBox of exact type ComboBox (GetType Is excludes derived
                   ' classes) receives the path; First throws if the form has none, failing the
                   ' test, and the AcceptButton then confirms the form.
                   FindControls(Of ComboBox)(f).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox)).Text = File
                   CType(f.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    Private Shared Function LastAction() As X10Interfaces.StrucAction
        ' Throws when no action exists; the tests call it right after a new command, so it is the
        ' action just added.
        Return Host.Actions(Host.Actions.Count - 1)
    End Function

    <Fact>
    Public Sub NothingAndWaitingActionsRun()
        OnUi(Sub()
                 ' clear replaces the host's whole action collection, so actions from earlier
                 ' tests are not run again.
                 Host.Command("clear")
                 Run("new 17 0") : Run("new 17 7") : Run("new 17 8")
                 ' Action 9 asks for its wait time in milliseconds; 120 is typed into that prompt.
                 Run("new 17 9", Typing("120"))
                 Assert.Equal("Prozess 120 ms anhalten", LastAction.Description)
                 Dim sw As Stopwatch = Stopwatch.StartNew()
                 Dim output As String = Run("run")
                 ' The lower bound is 170 = 120 ms from action 9 plus 50 ms from action 8, whose
                 ' description elsewhere reads "Prozess 50 ms anhalten (Kurz warten)".
                 Assert.True(sw.ElapsedMilliseconds >= 170)
                 Assert.Contains("Aktion: Nichts unternehmen", output)
                 Assert.Contains("Aktion: Andere Pr. weiterarbeiten lassen (Doevents)", output)
                 Assert.Contains("Aktion: Prozess 120 ms anhalten", output)
             End Sub)
    End Sub

    <Fact>
    Public Sub WaitTimeMustLieBetween1And9000()
        OnUi(Sub()
                 Host.Command("clear")
                 ' 9001 is one past the upper bound and 0.6 is not a whole number; both are
                 ' refused, as is the non-numeric abc.
                 Assert.Contains("abgelehnt", Run("new 17 9", Typing("9001"), Clicking("OK")))
                 Assert.Contains("abgelehnt", Run("new 17 9", Typing("0.6"), Clicking("OK")))
                 Assert.Contains("abgelehnt", Run("new 17 9", Typing("abc")))
                 ' 9000, the largest accepted value, is stored exactly as typed.
                 Run("new 17 9", Typing("9000"))
                 Assert.Equal("9000", LastAction.AdditionalInformation)
             End Sub)
    End Sub

    <Fact>
    Public Sub DateAndTimeAreShownWithTheMask()
        OnUi(Sub()
                 Host.Command("clear")
                 ' The typed text is a .NET date format string, and running the action must print
                 ' the current date formatted with it.
                 Run("new 17 4", Typing("yyyy-MM-dd"))
                 Assert.Contains(Now.ToString("yyyy-MM-dd"), Run("run"))
             End Sub)
    End Sub

    <Fact>
    Public Sub DateMaskIsCheckedAndKeptOnCancel()
        OnUi(Sub()
                 Host.Command("clear")
                 ' An unclosed quote and an empty mask are both refused when the action is
                 ' created.
                 Assert.Contains("abgelehnt", Run("new 17 4", Typing("'unclosed")))
                 Assert.Contains("abgelehnt", Run("new 17 4", Typing("")))
                 Run("new 17 4", Typing("HH:mm"))
                 ' Cancelling the edit or entering an invalid mask makes CatchAddinfo return
                 ' False, so the host prints abgelehnt and the stored mask stays HH:mm; a valid
                 ' mask replaces it.
                 Assert.Contains("abgelehnt", Run("edit 0", Clicking("Cancel")))
                 Assert.Contains("abgelehnt", Run("edit 0", Typing("'bad")))
                 Assert.Equal("HH:mm", LastAction.AdditionalInformation)
                 Run("edit 0", Typing("dd"))
                 Assert.Equal("dd", LastAction.AdditionalInformation)
             End Sub)
    End Sub

    <Fact>
    Public Sub ProgramPickedInTheDialogRuns()
        OnUi(Sub()
                 Dim d As String = TempDir()
                 Dim program As String = Script(d, IO.Path.Combine(d, "out"))
                 Host.Command("clear")
                 ' Action 5 takes the program through a form where the path is picked; the
                 ' description shows only the file name, not the folder.
                 Run("new 17 5", Picking(program))
                 Assert.Equal("Anwendung ausführen: x10_shell_command_test_script.sh", LastAction.Description)
                 Run("run")
                 ' No parameter was set, so the script writes its default ok.
                 Assert.Equal("ok", ScriptOutput(d))
             End Sub)
    End Sub

    <Fact>
    Public Sub ShellCommandRunsAndItsDescriptionIsCutAt40()
        OnUi(Sub()
                 Dim d As String = TempDir()
                 Dim command As String = Script(d, IO.Path.Combine(d, "out"))
                 Host.Command("clear")
                 ' Action 6 takes the whole command line as typed.
                 Run("new 17 6", Typing(command))
                 ' The description keeps the first 40 characters of the command; the folder name
                 ' alone (8 + 32 characters) plus the script name exceed 40, so Substring never
                 ' runs past the end.
                 Assert.Equal("Shellbefehl: " & command.Substring(0, 40), LastAction.Description)
                 Run("run")
                 Assert.Equal("ok", ScriptOutput(d))
             End Sub)
    End Sub

    <Fact>
    Public Sub CommandWithParameterIsSplitAtTheFirstAmpersand()
        OnUi(Sub()
                 Dim d As String = TempDir()
                 Dim command As String = Script(d, IO.Path.Combine(d, "out"))
                 Host.Command("clear")
                 ' Action 10 prompts twice: first for the command, then for its parameter.
                 Run("new 17 10", Typing(command), Typing("a&b"))
                 ' Stored as the command, one ampersand, then the parameter; with parameter a&b
                 ' this is command&a&b.
                 Assert.Equal(command & "&a&b", LastAction.AdditionalInformation)
                 Run("run")
                 ' On run the text is split at the first ampersand only, so the script receives
                 ' a&b whole as its argument.
                 Assert.Equal("a&b", ScriptOutput(d))
             End Sub)
    End Sub

    <Fact>
    Public Sub EveryProcessOfTheNameIsEnded()
        OnUi(Sub()
                 ' Two processes share one name; action 11 must end both, each given up to 5 s to
                 ' exit.
                 Dim p1 As Process = StartNamed("x10killtest"), p2 As Process = StartNamed("x10killtest")
                 Host.Command("clear")
                 Run("new 17 11", Typing("x10killtest"))
                 Run("run")
                 Assert.True(p1.WaitForExit(5000) AndAlso p2.WaitForExit(5000))
             End Sub)
    End Sub

    <Fact>
    Public Sub AccessTestMovesTheUpdaterBack()
        OnUi(Sub()
                 ' Updater.exe is read before the action so it can be compared byte for byte
                 ' afterwards.
                 Dim updater As String = IO.Path.Combine(InstallDir, "Updater.exe")
                 Dim before As Byte() = IO.File.ReadAllBytes(updater)
                 Host.Command("clear")
                 ' Action 12 takes a keyword; this one selects the directory access test.
                 Run("new 17 12", Typing("accesstest"))
                 Assert.Equal("Verzeichniszugriffstest", LastAction.Description)
                 Run("run")
                 ' After the run the updater must be back with identical bytes, and no
                 ' Updater2.exe may remain.
                 Assert.Equal(before, IO.File.ReadAllBytes(updater))
                 Assert.False(IO.File.Exists(IO.Path.Combine(InstallDir, "Updater2.exe")))
             End Sub)
    End Sub

    <Fact>
    Public Sub InternalFunctionsNeedAPassword()
        OnUi(Sub()
                 Host.Command("clear")
                 ' Two accepted keywords each yield an internal function with its own description;
                 ' any other word is refused.
                 Run("new 17 12", Typing("publicx10"))
                 Assert.Equal("Lannozo Manager: Auf Ereignisse prüfen", LastAction.Description)
                 Run("new 17 12", Typing("antilinux"))
                 Assert.Equal("Jonas sein ZENRATEC-Event-Checker", LastAction.Description)
                 Assert.Contains("abgelehnt", Run("new 17 12", Typing("wrong")))
                 ' With this keyword the plug-in throws while the action is being set up;
                 ' clsHost.Command catches it and prints Fehler with the exception's type name,
                 ' which the assertion finds.
                 Assert.Contains("ApplicationException", Run("new 17 12", Typing("throwerror")))
             End Sub)
    End Sub

    <Fact>
    Public Sub SoundActionsSendTheirMciCommands()
        OnUi(Sub()
                 ' Only the path of the empty file matters here: it appears in the captured MCI
                 ' commands.
                 Dim wav As String = IO.Path.Combine(TempDir(), "klang.wav")
                 IO.File.WriteAllText(wav, "")
                 Host.Command("clear")
                 Run("new 17 1", Picking(wav))
                 Assert.Equal("Sound Abspielen: klang.wav", LastAction.Description)
                 Run("new 17 2", Picking(wav))
                 ' Action 1 plays once, action 2 loops (repeat) and action 3 only closes the alias
                 ' X10RecNet.
                 Run("new 17 3")
                 Dim mci As String = CaptureNative(2, Sub() Run("run"))
                 ' Each play action first closes the alias, then opens the file as MPEGVideo under
                 ' it and plays from 0, so the three actions send seven commands in all.
                 Assert.Equal("MCI: close X10RecNet" & vbLf & "MCI: open " & wav & " type MPEGVideo alias X10RecNet" & vbLf & "MCI: play X10RecNet from 0" & vbLf &
                              "MCI: close X10RecNet" & vbLf & "MCI: open " & wav & " type MPEGVideo alias X10RecNet" & vbLf & "MCI: play X10RecNet repeat from 0" & vbLf &
                              "MCI: close X10RecNet" & vbLf, mci)
                 Dim diverses As X10Interfaces.IPlugin = Host.FindPlugin(17)
                 ' Unloading the plug-in closes the alias as well; LoadPlugin then loads it again
                 ' so later tests on the same host still find plug-in 17 working.
                 Assert.Equal("MCI: close X10RecNet" & vbLf, CaptureNative(2, Sub() diverses.UnloadPlugin()))
                 diverses.LoadPlugin(Host)
             End Sub)
    End Sub

    <Fact>
    Public Sub QuestionHandlerRunsTheActionsOnYesOnly()
        OnUi(Sub()
                 Host.Command("clear")
                 Run("new 17 0")
                 ' Handler 207 is given the question text; handle asks it before running the
                 ' actions.
                 Run("handler 207", Typing("Wirklich?"))
                 Dim yes As String = Run("handle", Clicking("Yes"))
                 ' Yes logs the answer and runs the action; No logs it and runs no action at all.
                 Assert.Contains("Abfrage mit Ja beantwortet", yes)
                 Assert.Contains("Aktion: Nichts unternehmen", yes)
                 Dim no As String = Run("handle", Clicking("No"))
                 Assert.Contains("Abfrage mit Nein beantwortet", no)
                 Assert.DoesNotContain("Aktion:", no)
             End Sub)
    End Sub

    <Fact>
    Public Sub ProcessHandlerRunsTheActionsOnlyWhileTheProcessRuns()
        OnUi(Sub()
                 Dim p As Process = StartNamed("x10runtest")
                 Host.Command("clear")
                 Run("new 17 0")
                 ' Handler 210 takes a process name and runs the actions only while a process of
                 ' that name exists.
                 Run("handler 210", Typing("x10runtest"))
                 Assert.Contains("Aktion: Nichts unternehmen", Run("handle"))
                 ' WaitForExit after Kill makes sure the process is gone before handle looks for
                 ' it again.
                 p.Kill() : p.WaitForExit()
                 Dim dropped As String = Run("handle")
                 Assert.Contains("Prozess wird nicht ausgeführt", dropped)
                 Assert.DoesNotContain("Aktion:", dropped)
             End Sub)
    End Sub
End Class
