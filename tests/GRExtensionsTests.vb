Imports Xunit
Imports X10GenericRemote
Imports X10Interfaces
Imports X10GRExtensions

''' <summary>The jobs of X10GRExtensions, through the host and simulated remote presses.</summary>
Public Class GRExtensionsTests
    ''' <summary>
    ''' Native entry points from libx10winapi.so, used only to bring the test form to the front;
    ''' FindWindow returns an Integer handle that is wrapped into an IntPtr at the call.
    ''' </summary>
    <Runtime.InteropServices.DllImport("libx10winapi.so")>
    Private Shared Function FindWindow(ByVal ClassName As String, ByVal Title As String) As Integer
    End Function
    <Runtime.InteropServices.DllImport("libx10winapi.so")>
    Private Shared Function SetForegroundWindow(ByVal Window As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so ResolvePluginsFromInstall runs
    ''' before every test.
    ''' </summary>
    Public Sub New()
        ResolvePluginsFromInstall()
    End Sub

    ''' <summary>
    ''' Simulates remote number 1 and prints the returned Boolean after "Antwort: "; tests drop
    ''' these lines from their output, or assert False on the return after a window closes to show
    ''' the remote is free again.
    ''' </summary>
    Private Shared Sub Press(ByVal Button As GRButtons, Optional ByVal State As ButtonState = ButtonState.Pressed)
        Console.WriteLine("Antwort: " & clsGenericRemote.ButtonPressed(1, Button, State))
    End Sub

    ''' <summary>
    ''' Gives a form handler that ignores the form itself and presses the buttons in order, for
    ''' windows that react to the remote rather than to clicks.
    ''' </summary>
    Private Shared Function Pressing(ParamArray Buttons() As GRButtons) As Action(Of Form)
        Return Sub(f)
                   For Each b As GRButtons In Buttons
                       Press(b)
                   Next
               End Sub
    End Function

    <Fact>
    Public Sub YesNoHandlerAsksThroughTheRemoteMessageBox()
        OnUi(Sub()
                 Host.Command("clear")
                 Run("new 17 0")
                 ' Handler 223 asks its question through a message box answered with the remote,
                 ' and its prompt names the keys.
                 Run("handler 223", Typing("Wirklich ausführen?"))
                 ' Up then OK answers yes and the action runs; Delete answers no and nothing runs.
                 Dim yes As String = Run("handle", Pressing(GRButtons.Up, GRButtons.OK))
                 Assert.Contains("OK=Ja; 8=Nein", yes)
                 Assert.Contains("Aktion: Nichts unternehmen", yes)
                 Dim no As String = Run("handle", Pressing(GRButtons.Delete))
                 Assert.DoesNotContain("Aktion:", no)
                 ' No form may stay open after either answer.
                 Assert.Equal(0, Application.OpenForms.Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub MessageBoxKeysMapToTheBoxAnswers()
        OnUi(Sub()
                 Host()
                 ' Each row holds the box's buttons, the remote key pressed and the result it must
                 ' give; in the rows shown, OK picks the first button of its set (Ok, Retry, Yes).
                 Dim cases As New List(Of Tuple(Of MessageBoxButtons, GRButtons, MsgBoxResult)) From {
                     Tuple.Create(MessageBoxButtons.OK, GRButtons.OK, MsgBoxResult.Ok),
                     Tuple.Create(MessageBoxButtons.RetryCancel, GRButtons.OK, MsgBoxResult.Retry),
                     Tuple.Create(MessageBoxButtons.YesNoCancel, GRButtons.OK, MsgBoxResult.Yes),
                     Tuple.Create(MessageBoxButtons.OKCancel, GRButtons.Delete, MsgBoxResult.Cancel),
                     Tuple.Create(MessageBoxButtons.YesNo, GRButtons.RewindStill, MsgBoxResult.No),
                     Tuple.Create(MessageBoxButtons.AbortRetryIgnore, GRButtons.Number8, MsgBoxResult.Ignore),
                     Tuple.Create(MessageBoxButtons.YesNoCancel, GRButtons.Number3, MsgBoxResult.No)}
                 For Each c In cases
                     Dim results As New List(Of MsgBoxResult)
                     Answering(Sub() clsGetMsgBox.GetMsgBox("Frage", "Testbox", c.Item1, MessageBoxIcon.None, Sub(r) results.Add(r)), Pressing(c.Item2))
                     ' Single also proves the result callback ran exactly once per box.
                     Assert.Equal(c.Item3, results.Single())
                 Next
                 ' With an OK-only box, Delete is refused with a notice and the OK that follows
                 ' closes the box; the callback does nothing here.
                 Dim refused As String = Capture(Sub() Answering(Sub() clsGetMsgBox.GetMsgBox("Frage", "Testbox", MessageBoxButtons.OK, MessageBoxIcon.None, Sub(r)
                                                                                                                                                            End Sub), Pressing(GRButtons.Delete, GRButtons.OK)))
                 Assert.Contains("Diese Taste ist nicht erlaubt, nur OK!", refused)
             End Sub)
    End Sub

    ''' <summary>
    ''' The same folder clsHost.GetSettingsFolder returns; the plug-in's list window reads
    ''' definition lists from it, as the deletions in the tests below show.
    ''' </summary>
    Private Shared ReadOnly SettingsDir As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "X10Receiver.NET")

    ''' <summary>Exactly the definition lists a.x10Rec and b.x10Rec in the settings folder.</summary>
    Private Shared Sub TwoDefinitionLists()
        ' All existing *.x10Rec files are deleted first so exactly these two are listed; they stay
        ' empty because the host's OpenDefinitionList only records and prints the name.
        IO.Directory.CreateDirectory(SettingsDir)
        For Each f As String In IO.Directory.GetFiles(SettingsDir, "*.x10Rec")
            IO.File.Delete(f)
        Next
        IO.File.WriteAllText(IO.Path.Combine(SettingsDir, "a.x10Rec"), "")
        IO.File.WriteAllText(IO.Path.Combine(SettingsDir, "b.x10Rec"), "")
    End Sub

    ''' <summary>
    ''' Takes the last form of that type in Application.OpenForms; Last throws when none is open.
    ''' </summary>
    Private Shared Function Open(Of T As Form)() As T
        Return Application.OpenForms.OfType(Of T)().Last()
    End Function

    <Fact>
    Public Sub DefinitionListWindowOpensTheChosenList()
        OnUi(Sub()
                 TwoDefinitionLists()
                 Host.Command("clear")
                 ' Action 0 of plug-in 73 shows the definition list window, driven by the remote.
                 Run("new 73 0")
                 Run("run")
                 Dim output As String = Capture(Sub()
                                                    ' Two ChDwn presses and Enter open b.x10Rec, which
                                                    ' the host reports.
                                                    Press(GRButtons.ChDwn)
                                                    Press(GRButtons.ChDwn)
                                                    Press(GRButtons.Enter)
                                                End Sub)
                 Assert.Contains("Definitionsliste geöffnet: b.x10Rec", output)
                 Run("run")
                 ' PWR closes the window without opening a list.
                 Capture(Sub() Press(GRButtons.PWR))
                 Assert.Empty(Application.OpenForms.OfType(Of frmDefListÖffnen)().Where(Function(f) f.Visible))
                 Run("run")
                 ' After the close box the remote is released, so the ChDwn press is no longer
                 ' taken and returns False.
                 Open(Of frmDefListÖffnen)().Close()                   ' the window's close box
                 Assert.False(clsGenericRemote.ButtonPressed(1, GRButtons.ChDwn, ButtonState.Pressed))
                 ' With no lists left, the action only reports that it cannot read them, and does
                 ' so again on a second run.
                 For Each f As String In IO.Directory.GetFiles(SettingsDir, "*.x10Rec")
                     IO.File.Delete(f)
                 Next
                 Assert.Contains("Konnte vorhandene DefListen nicht einlesen", Run("run"))
                 Assert.Contains("Konnte vorhandene DefListen nicht einlesen", Run("run"))
             End Sub)
    End Sub

    <Fact>
    Public Sub OnScreenMenuOpensThePickedList()
        OnUi(Sub()
                 TwoDefinitionLists()
                 Host.Command("clear")
                 ' Action 1 shows the lists as an on-screen menu instead.
                 Run("new 73 1")
                 Run("run")
                 ' Number2 picks the second entry directly.
                 Assert.Contains("Definitionsliste geöffnet: b.x10Rec", Capture(Sub() Press(GRButtons.Number2)))
                 Run("run")
                 ' Up from the first entry wraps to the last, which with two lists is b again.
                 Assert.Contains("Definitionsliste geöffnet: b.x10Rec", Capture(Sub()
                                                                                 Press(GRButtons.Up)
                                                                                 Press(GRButtons.Enter)
                                                                             End Sub))
                 ' Lets the menu fade out before the test ends.
                 Pump(600)
             End Sub)
    End Sub

    <Fact>
    Public Sub OnScreenMenuSelectionWrapsAndIgnoresEntriesPastTheEnd()
        OnUi(Sub()
                 Host()
                 Dim chosen As New List(Of Integer)
                 ' Three entries, two colours, a callback that receives the chosen index, and
                 ' Nothing as the last argument.
                 Dim menu As New frmOSMenu({"eins", "zwei", "drei"}, Color.Red, Color.Yellow, Sub(i) chosen.Add(i), Nothing)
                 ' SelPrev gives 2 and SelNext from there gives 0, so the selection wraps at both
                 ' ends.
                 menu.SelPrev()
                 Assert.Equal(2, menu.SelInd)
                 menu.SelNext()
                 Assert.Equal(0, menu.SelInd)
                 menu.SetSelInd(1)
                 ' After Num0 the callback has run once, with 1, the index set by SetSelInd.
                 Press(GRButtons.Num0)
                 Assert.Equal({1}, chosen)
                 Pump(600)
             End Sub)
    End Sub

    <Fact>
    Public Sub SmsKeyboardCyclesLettersAndCaseModes()
        OnUi(Sub()
                 Host.Command("clear")
                 ' Yes to the set-up question stores 1 as the action's information, the
                 ' auto-deactivating variant its run line names.
                 Run("new 73 2", Clicking("Yes"))
                 Assert.Equal("1", Host.Actions(0).AdditionalInformation)
                 Dim shown As String = Run("run") & Capture(Sub()
                                                                Answering(Sub() Press(GRButtons.Play)) ' no digit: passed on, no message box
                                                                Press(GRButtons.Pvr)          ' Abc: the next letter only is upper case
                                                                Press(GRButtons.Number2)
                                                                Press(GRButtons.Number2)
                                                                Press(GRButtons.Number3)      ' commits "B", starts "d"
                                                                Press(GRButtons.Number4)
                                                                For i As Integer = 1 To 4
                                                                    Press(GRButtons.Number4)  ' "ghi4" wraps to "g"
                                                                Next
                                                                Press(GRButtons.Pvr)          ' the pending letter alone changes case
                                                                Pump(1500)
                                                                Press(GRButtons.Pvr)
                                                                Press(GRButtons.Pvr)          ' ABC
                                                                Press(GRButtons.Number5)
                                                                Pump(1500)
                                                                Press(GRButtons.DoubleSkipPlus) ' Enter ends it
                                                            End Sub)
                 ' Output is split into lines without CR, and the Antwort lines from Press are
                 ' dropped, leaving only what the keyboard itself printed.
                 Dim lines As String() = shown.Replace(vbCr, "").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) Not l.StartsWith("Antwort")).ToArray()
                 ' Trace: Pvr turns abc into Abc; 2 twice shows A then B as the pending letter
                 ' cycles within key 2; 3 commits B and starts lower-case d; 4 and four more 4s
                 ' run g, h, i, 4, g; Pvr turns only the pending g into G; after the pause two Pvr
                 ' presses go abc to Abc to ABC, so 5 gives J; Enter then deactivates.
                 Assert.Equal({"Aktion: SMSTastatur mit Autodeaktivieren", "SMSTastatur aktiviert", "abc ==> Abc", "A", "B", "d", "g", "h", "i", "4", "g", "g ==> G", " ",
                               "abc ==> Abc", "Abc ==> ABC", "J", " ", "SMSTastatur deaktiviert"}, lines)
                 ' Once the keyboard is deactivated it no longer takes number keys.
                 Assert.False(clsGenericRemote.ButtonPressed(1, GRButtons.Number2, ButtonState.Pressed))
             End Sub)
    End Sub

    <Fact>
    Public Sub SmsKeyboardKeysReachTheFocusedWindow()
        OnUi(Sub()
                 Host.Command("clear")
                 ' No to the question turns auto-deactivation off, so Enter only types a line
                 ' break.
                 Run("new 73 2", Clicking("No"))
                 Dim f As New Form With {.Text = "SMS-Ziel"}
                 Dim box As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .Text = "xyz"}
                 f.Controls.Add(box)
                 f.Show()
                 Pump(300)
                 ' The form is raised by its title and the box focused with the caret after xyz,
                 ' since the keyboard's keys go to the focused window.
                 SetForegroundWindow(New IntPtr(FindWindow(Nothing, "SMS-Ziel")))
                 box.Focus()
                 box.SelectionStart = 3
                 Run("run")
                 Dim typed As New List(Of String)
                 Capture(Sub()
                             For Each b As GRButtons In {GRButtons.Ok, GRButtons.Zielfernbedienung2, GRButtons.DoubleSkipPlus, GRButtons.Number2}
                                 Press(b)                                    ' Löschen, left, Enter (not the end here), "a"
                                 Pump(1200)
                                 ' CR is removed because the multi-line TextBox stores line breaks
                                 ' as CR LF, while the expected strings use LF only.
                                 typed.Add(box.Text.Replace(vbCr, ""))
                             Next
                             Press(GRButtons.Number3)
                             Press(GRButtons.DoubleSkipPlus)                 ' "d" is still pending: typed before Enter
                             Pump(1200)
                             typed.Add(box.Text.Replace(vbCr, ""))
                             Press(GRButtons.Zielfernbedienung)
                         End Sub)
                 f.Close()
                 ' Each entry is the box text after one step: z deleted, caret moved left (no
                 ' change), line break before y, a inserted, then d and a second line break, both
                 ' at the caret.
                 Assert.Equal({"xy", "xy", "x" & vbLf & "y", "x" & vbLf & "ay", "x" & vbLf & "ad" & vbLf & "y"}, typed)
             End Sub)
    End Sub

    <Fact>
    Public Sub ReplacerSwapsNumberAndMessageServicesBySettingsAndStoresItsOptions()
        OnUi(Sub()
                 Dim replacer As IPlugin = Host.FindPlugin(401)
                 ' Both settings are saved so the Finally block can restore them; a missing one
                 ' falls back to 2 and 1.
                 Dim old As String() = {Settings.Setting("GRNummernEingabe"), Settings.Setting("GRMsgBoxErsatz")}
                 Try
                     Settings.Setting("GRNummernEingabe") = "1"
                     replacer.LoadPlugin(Host)
                     ' With setting 1, reloading plug-in 401 makes modExchange.GetNumber a method
                     ' of frmGetNumber; the DeclaringType of the delegate's method shows which
                     ' class now supplies it.
                     Assert.Equal(GetType(frmGetNumber), modExchange.GetNumber.Method.DeclaringType)
                     Run("options 401", Sub(f)
                                            ' The options window shows the stored setting as its
                                            ' index (1 for "1") and the message-box replacement
                                            ' checked.
                                            Assert.Equal(1, CType(f, frmOptions1).cboNummernEingabe.SelectedIndex)
                                            Assert.True(CType(f, frmOptions1).chkMsgBoxErsatz.Checked)
                                            CType(f, frmOptions1).cboNummernEingabe.SelectedIndex = 2
                                            CType(f, frmOptions1).chkMsgBoxErsatz.Checked = False
                                            f.Close()
                                        End Sub)
                     ' Changing the controls and closing the window stored 2 and 0; after another
                     ' LoadPlugin, number entry moves to clsGetNumber.
                     Assert.Equal("2", Settings.Setting("GRNummernEingabe"))
                     Assert.Equal("0", Settings.Setting("GRMsgBoxErsatz"))
                     replacer.LoadPlugin(Host)
                     Assert.Equal(GetType(clsGetNumber), modExchange.GetNumber.Method.DeclaringType)
                 Finally
                     Settings.Setting("GRNummernEingabe") = If(old(0), "2")
                     Settings.Setting("GRMsgBoxErsatz") = If(old(1), "1")
                     ' Reloading after the restore lets later tests get the services the restored
                     ' settings select.
                     replacer.LoadPlugin(Host)
                 End Try
             End Sub)
    End Sub

    ''' <summary>The numbers the host's number command printed.</summary>
    Private Shared Function Numbers(ByVal Shown As String) As IEnumerable(Of String)
        ' Splits at LF and keeps only the lines the number command printed with a result.
        Return Shown.Split(ChrW(10)).Where(Function(l) l.StartsWith("Nummer: "))
    End Function

    <Fact>
    Public Sub NumberEntryOnTheInfoDisplay()
        OnUi(Sub()
                 Dim shown As String = Capture(Sub()
                                                   ' First entry: 1 and 2 show 12_, the two Up presses
                                                   ' lead to 14_, then Down, Info and OK end it.
                                                   Host.Command("number Kanal")
                                                   For Each b As GRButtons In {GRButtons.Number1, GRButtons.Number2, GRButtons.Up, GRButtons.Up, GRButtons.Down, GRButtons.Info, GRButtons.OK}
                                                       Press(b)
                                                   Next
                                                   Host.Command("number Kanal")
                                                   ' Eleven nines are too long and give the notice Zu
                                                   ' lange Zahl!.
                                                   For i As Integer = 1 To 11
                                                       Press(GRButtons.Number9)
                                                   Next
                                                   Press(GRButtons.OK)
                                                   Host.Command("number Kanal")
                                                   ' RewindStill ends the third entry without a number.
                                                   Press(GRButtons.RewindStill)
                                                   Host.Command("number Kanal")
                                                   Press(GRButtons.OK)                 ' nothing typed: the prompt is hidden
                                                   Pump(700)
                                               End Sub)
                 ' Across all four entries only one number, 1, is delivered, and afterwards
                 ' nothing is left on the info display.
                 Assert.Null(Info.Current)
                 Assert.Equal({"Nummer: 1"}, Numbers(shown))
                 Assert.Contains("Kanal: 12_", shown)
                 Assert.Contains("Kanal: 14_", shown)
                 Assert.Contains("Zu lange Zahl!", shown)
                 ' OK is no longer taken once the last prompt is gone.
                 Assert.False(clsGenericRemote.ButtonPressed(1, GRButtons.OK, ButtonState.Pressed))
             End Sub)
    End Sub

    <Fact>
    Public Sub NumberEntryInTheWindow()
        OnUi(Sub()
                 Dim old As String = Settings.Setting("GRNummernEingabe")
                 ' Setting 1 selects the window form; LoadPlugin of 401 applies it, as in the test
                 ' above.
                 Settings.Setting("GRNummernEingabe") = "1"
                 Host.FindPlugin(401).LoadPlugin(Host)
                 Try
                     Dim shown As String = Capture(Sub()
                                                       Host.Command("number Kanal")
                                                       Dim f As frmGetNumber = Open(Of frmGetNumber)()
                                                       Assert.Equal("Kanal", f.Text)
                                                       f.txtNumber.Text = "abc"
                                                       ' Play with non-numeric text clears the box and
                                                       ' shows a notice instead of delivering a number.
                                                       Press(GRButtons.Play)
                                                       Assert.Equal("", f.txtNumber.Text)
                                                       ' 7 and 2 give 72; Links and two Rechts bring the
                                                       ' caret back to the end; Ced removes the 2 and 5 is
                                                       ' added, giving 75.
                                                       For Each b As GRButtons In {GRButtons.Number7, GRButtons.Number2, GRButtons.Links, GRButtons.Rechts, GRButtons.Rechts, GRButtons.Ced, GRButtons.Number5}
                                                           Press(b)
                                                       Next
                                                       Assert.Equal("75", f.txtNumber.Text)
                                                       ' Play delivers 75; the second window is left with
                                                       ' Rewind and the third by its close box, so 75 is
                                                       ' the only number.
                                                       Press(GRButtons.Play)
                                                       Host.Command("number Kanal")
                                                       Press(GRButtons.Rewind)
                                                       Host.Command("number Kanal")
                                                       Open(Of frmGetNumber)().Close()  ' the window's close box frees the remote too
                                                   End Sub)
                     Assert.Contains("Bitte eine Zahl eingeben oder Delete drücken", shown)
                     Assert.Equal({"Nummer: 75"}, Numbers(shown))
                 Finally
                     Settings.Setting("GRNummernEingabe") = If(old, "2")
                     Host.FindPlugin(401).LoadPlugin(Host)
                 End Try
                 Assert.False(clsGenericRemote.ButtonPressed(1, GRButtons.Play, ButtonState.Pressed))
             End Sub)
    End Sub

    <Fact>
    Public Sub OnScreenMenuHandlerExecutesTheChosenAction()
        OnUi(Sub()
                 Host.Command("clear")
                 Run("new 17 0")
                 Run("new 17 8")
                 ' The colours as the set-up stores them (Mono's colour dialog does not close on its OK).
                 Host.Handler = New StrucOutputHandler With {.PluginID = 222, .AdditionalInformation = Color.Black.ToArgb() & "&" & Color.Yellow.ToArgb()}
                 Run("handle")
                 Dim menu As frmOSMenu = Open(Of frmOSMenu)()
                 ' One label per action, in order, showing its description.
                 Assert.Equal({"Nichts unternehmen", "Prozess 50 ms anhalten (Kurz warten)"}, menu.Controls.OfType(Of Label)().Select(Function(l) l.Text))
                 ' The first stored colour is the fore colour of the menu's first control.
                 Assert.Equal(Color.Black.ToArgb(), menu.Controls(0).ForeColor.ToArgb())
                 ' Number2 runs only the second action; the first is not run.
                 Dim output As String = Capture(Sub() Press(GRButtons.Number2))
                 Assert.Contains("Aktion: Prozess 50 ms anhalten (Kurz warten)", output)
                 Assert.DoesNotContain("Aktion: Nichts", output)
                 ' Enter while the menu fades out chooses nothing more.
                 Assert.Empty(Capture(Sub() GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(menu, {New KeyEventArgs(Keys.Enter)})))
                 Pump(600)
             End Sub)
    End Sub
    <Fact>
    Public Sub OptionsWindowStoresTheReleaseTimeAndOpensItsTools()
        OnUi(Sub()
                 Dim old As String = Settings.Setting("SMSTastaturReleaseTime")
                 Dim seen As New List(Of String)
                 Try
                     ' Opens the options of plug-in 73.
                     Run("options 73")
                     Dim f As frmOptions = Open(Of frmOptions)()
                     ' Changing the value stores it at once, with the window still open.
                     f.numSMSTastaturReleaseTime.Value = 900
                     Assert.Equal("900", Settings.Setting("SMSTastaturReleaseTime"))
                     ' This button only shows a message about plug-in 402, answered with OK.
                     Answering(Sub() ClickOn(f.cmdOldFBPluginImport), Noting(seen, "OK"))
                     Assert.StartsWith("Das Plugin ""402""", seen.Single())
                     Dim replacerOptions As Boolean
                     ' This button opens the replacer's options window frmOptions1, which is
                     ' closed right away.
                     Answering(Sub() ClickOn(f.cmdGNMBConfig), Sub(o)
                                                                   replacerOptions = TypeOf o Is frmOptions1
                                                                   o.Close()
                                                               End Sub)
                     Assert.True(replacerOptions)
                     f.Close()
                     Run("options 73")
                     ' The reopened window reads 900 back from the settings.
                     Assert.Equal(900D, Open(Of frmOptions)().numSMSTastaturReleaseTime.Value)
                     ' Fast configuration opens its own window and hides the options window.
                     ClickOn(Open(Of frmOptions)().cmdFastConfig)
                     Dim fast As frmFastConfig = Open(Of frmFastConfig)()
                     Assert.True(fast.Visible)
                     Assert.Empty(Application.OpenForms.OfType(Of frmOptions)().Where(Function(o) o.Visible))
                     ClickOn(fast.OK_Button)
                 Finally
                     ' Restores the release time, falling back to 750 when none was stored.
                     Settings.Setting("SMSTastaturReleaseTime") = If(old, "750")
                 End Try
             End Sub)
    End Sub

    <Fact>
    Public Sub FastConfigurationBindsEachActionToAPressedButton()
        OnUi(Sub()
                 ' Cleared so the Definition indexes printed below start at 0.
                 Host.Definitions.Clear()
                 Dim fast As New frmFastConfig
                 fast.Show()
                 Assert.Equal("GRExtensions/Andere Definitionsliste öffnen (Fenster)", fast.lblAct.Text)
                 Dim defs As String = Capture(Sub()
                                                  Press(GRButtons.Number1)        ' swallowed
                                                  Press(GRButtons.Number2)
                                                  fast.chkForAllFBs.Checked = True
                                                  fast.optHalten.Checked = True
                                                  ' Number2 binds the shown action to remote 1 with
                                                  ' (0); with For-all and Hold checked, Number3 binds
                                                  ' the next action for all remotes with (1), so each
                                                  ' binding advances to the next action.
                                                  Press(GRButtons.Number3)
                                              End Sub)
                 ' Two definitions: the swallowed Number1 added none.
                 Assert.Equal(2, Host.Definitions.Count)
                 Assert.Contains("Definition 0: Fernbedienung 1: Number2 (0) ==> Andere Definitionsliste öffnen (Fenster)", defs)
                 Assert.Contains("Definition 1: Alle Fernbedienungen: Number3 (1) ==> Andere Definitionsliste öffnen (OSMenu)", defs)
                 ' Skip plugin jumps to the first action of the next plug-in, and Back from there
                 ' stays on it.
                 ClickOn(fast.cmdSkipPlugin)
                 Assert.Equal("Diverses/Nichts unternehmen", fast.lblAct.Text)
                 ClickOn(fast.cmdZurück)
                 Assert.Equal("Diverses/Nichts unternehmen", fast.lblAct.Text)
                 ' The output handler dialog asks for handler ID 207 and then for its question.
                 Answering(Sub() ClickOn(fast.cmdOutHandler), Typing("207"), Typing("Sicher?"))
                 Assert.Equal("Outputhandler einstellen (aktuell: ID207)", fast.cmdOutHandler.Text)
                 ' The next binding carries the handler, which PrintDefinitions shows in brackets.
                 Assert.Contains("[Ausgabehandler 207]", Capture(Sub() Press(GRButtons.Number4)))
                 ' After binding Nichts unternehmen the dialog stands on Sound abspielen; Skip
                 ' moves past it to the Loop variant and Back returns.
                 ClickOn(fast.cmdSkip)
                 Assert.Equal("Diverses/Sound abspielen (Loop)", fast.lblAct.Text)
                 ClickOn(fast.cmdZurück)
                 Assert.Equal("Diverses/Sound abspielen", fast.lblAct.Text)
                 ClickOn(fast.OK_Button)
                 ' OK closes the dialog, and the remote is free again.
                 Assert.False(clsGenericRemote.ButtonPressed(1, GRButtons.Number5, ButtonState.Pressed))
                 ' With no output plug-in the dialog closes at once and frees the remote.
                 Dim outputs As List(Of IPlugin) = Host.Plugins.Where(Function(p) TypeOf p Is IOutput).ToList()
                 ' Output plug-ins are removed from Host.Plugins, so GetOutputPluginList, built
                 ' from that list, returns none; Finally puts them back.
                 Host.Plugins.RemoveAll(Function(p) TypeOf p Is IOutput)
                 Dim empty As New frmFastConfig
                 Dim thrown As New List(Of Exception)
                 Dim noting As New Threading.ThreadExceptionEventHandler(Sub(sender, e) thrown.Add(e.Exception))
                 ' Exceptions thrown while showing the form on the UI thread reach
                 ' Application.ThreadException and are collected here.
                 AddHandler Application.ThreadException, noting        ' as the program's own handler would
                 Try
                     empty.Show()
                     Assert.Empty(thrown)
                     Assert.False(empty.Visible)
                 Finally
                     RemoveHandler Application.ThreadException, noting
                     Host.Plugins.AddRange(outputs)
                     empty.Dispose()                                    ' Mono keeps a form closed in its Load
                 End Try
                 ' The number command still prompts, so the emptied dialog holds the remote no
                 ' longer.
                 Assert.Contains("Kanal:", Capture(Sub() Host.Command("number Kanal")))
                 Press(GRButtons.Info)
             End Sub)
    End Sub

    <Fact>
    Public Sub DefinitionTransformerMovesCheckedDefinitionsToTheChosenRemote()
        OnUi(Sub()
                 Host.Definitions.Clear()
                 ' Two definitions on remote 1 with key Number5, one with input plug-in 29 and one
                 ' with 5.
                 For Each plugin As Integer In {29, 5}
                     Dim d As New StrucDefinition With {.Input = New StrucEvent With {.PluginID = plugin}, .Output = New clsActionCollection}
                     ' SetEventProperties fills the event for remote 1 and Number5, which prints
                     ' as "Fernbedienung 1: Number5 (0)".
                     clsGenericRemote.SetEventProperties(d.Input, 1, GRButtons.Number5)
                     d.Output.Add(New StrucAction With {.PluginID = 17, .Description = "Nichts unternehmen"})
                     Host.Definitions.Add(d)
                 Next
                 Run("options 73")
                 Dim listed As New List(Of String)
                 Dim output As String = Capture(Sub() Answering(Sub() ClickOn(Open(Of frmOptions)().cmdManipulateDefinitions),
                    Sub(f)
                        Dim t As frmDefinitionTransformer = CType(f, frmDefinitionTransformer)
                        ' The target remote is chosen in dlgChooseRemote, answered by the second
                        ' handler, where index 2 is remote 2.
                        ClickOn(t.cmdZielfernbedienung)
                        listed.Add(t.lblFB.Text)
                        ' Checks all listed definitions and confirms.
                        ClickOn(t.cmdAll)
                        ClickOn(t.OK_Button)
                        listed.AddRange(t.lstDefinitions.Items.Cast(Of Object)().Select(Function(i) i.ToString()))
                        ClickOn(t.Cancel_Button)
                    End Sub,
                    Sub(d)
                        CType(d, dlgChooseRemote).lstRemotes.SelectedIndex = 2
                        ClickButton(d, "OK")
                    End Sub))
                 Open(Of frmOptions)().Close()
                 ' Only the definition with input plug-in 29 is listed and moved to remote 2; the
                 ' one with plug-in 5 stays on remote 1.
                 Assert.Equal({"Fernbedienung 2", "Fernbedienung 2: Number5 (0) ==> Nichts unternehmen"}, listed)
                 Assert.Contains("Definition 0: Fernbedienung 2: Number5 (0) ==> Nichts unternehmen", output)
                 Assert.Contains("Definition 1: Fernbedienung 1: Number5 (0) ==> Nichts unternehmen", output)
             End Sub)
    End Sub
End Class
