' Turns number-button presses on a remote into typed text, the way a phone keypad does: each digit
' button cycles through a group of characters. The pending character is typed when a timer runs
' out or when another digit is pressed. Start registers the object as the alternative handler for
' a remote, and ButtonEvent then receives its presses. The exit button, or Enter when CloseAtEnter
' is set, removes the handler again. ButtonEvent, AktKeysSenden and the timer handler share
' AktTaste, AktIndex, AktBuchstaben and the capitalization mode, while other buttons send
' Backspace, Enter and arrow keys through keybd_event.
Imports X10GenericRemote
Imports X10Interfaces
Imports System.Timers

Public Class clsSMSTastatur
    Implements IAlternativeRemoteHandler

    Private Enum EnumGroßschreibMode
        Aus
        EinmalAn
        ImmerAn
    End Enum

    ''' <summary>
    ''' Character groups indexed by digit: entry n is cycled by digit n, so digit 2 gives a, b, c,
    ''' ä, 2, ² and then wraps back to a.
    ''' </summary>
    Private Buchstaben() As String = {".!?0,;:-_*/\", " 1""'´`^§$#°<>|", "abcä2²", "def3³", "ghi4", "jkl5", "mnoö6", "pqrsß7", "tuvü8", "wxyz9"}
    Private BuchstabenIndexFinder As New Dictionary(Of GRButtons, Integer)(10)
    ''' <summary>
    ''' Digit whose character is being chosen, or -1 when nothing is pending; AktKeysSenden sets it
    ''' back to -1 after typing.
    ''' </summary>
    Private AktTaste As Integer = -1
    ''' <summary>
    ''' Position in AktBuchstaben of the character currently shown as pending.
    ''' </summary>
    Private AktIndex As Integer
    Private AktBuchstaben As String
    ''' <summary>
    ''' One-shot timeout: Start sets AutoReset to False and each digit press restarts it, so Elapsed
    ''' fires once after the last press and commits the character.
    ''' </summary>
    Private WithEvents tmrTimeOut As System.Timers.Timer
    Private MyKeyboard As New Devices.Keyboard
    Private Großschreibung As EnumGroßschreibMode
    ''' <summary>
    ''' Each key is sent with two calls, once with no flags for the press and once with
    ''' KEYEVENTF_KEYUP for the release.
    ''' </summary>
    Private Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    Private Const KEYEVENTF_KEYUP As Integer = &H2
    Private CloseAtEnter As Boolean
    Private mMyRemote As Integer

    Public Sub New(ByVal mCloseAtEnter As Boolean)
        '' Konstruktor...
        CloseAtEnter = mCloseAtEnter
        ' Interval in milliseconds from the setting, 750 by default; CInt throws if the stored
        ' text is not a number.
        tmrTimeOut = New System.Timers.Timer(CInt(Settings.GetSettingWithDefault("SMSTastaturReleaseTime", "750")))
    End Sub

    Public Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As GRButtons, ByVal xButtonState As ButtonState) As Boolean Implements IAlternativeRemoteHandler.ButtonEvent
        ' Only presses are handled; for any other state the function leaves with its default
        ' result, False.
        If xButtonState <> ButtonState.Pressed Then Exit Function
        '' 1.) Navigation...
        Select Case xButton
            '' Aus SMSTastatur aussteigen...
            Case GRButtons.Zielfernbedienung
                Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, "SMSTastatur deaktiviert", False, True)
                Info.InfoAusblenden()
                ' Uses the remote number that Start received when it registered the handler.
                clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
            '' Beendet...

            '' Backspace, Löschen...
            Case GRButtons.Ok, GRButtons.Tv_Video_7, GRButtons.Clear, GRButtons.Delete
                Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, "Löschen", False, True)
                '' Backspace ausführen...
                keybd_event(Windows.Forms.Keys.Back, 0, 0, 0) : keybd_event(Windows.Forms.Keys.Back, 0, KEYEVENTF_KEYUP, 0)
            '' Beendet...

            '' Enter ausführen...
            Case GRButtons.DoubleSkipPlus, GRButtons.Zielfernbedienung9
                ' A pending letter is typed first, so that Enter ends the whole text. Enter is sent
                ' before the keyboard is removed, so it reaches the focused window either way.
                If AktTaste <> -1 Then tmrTimeOut.Stop() : AktKeysSenden()
                keybd_event(Windows.Forms.Keys.Enter, 0, 0, 0) : keybd_event(Windows.Forms.Keys.Enter, 0, KEYEVENTF_KEYUP, 0)
                If CloseAtEnter Then
                    Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, "SMSTastatur deaktiviert", False, True)
                    Info.InfoAusblenden()
                    clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
                End If
            '' Beendet...

            '' Großschreibung am / ausschalten...
            Case GRButtons.Bild_up_wiederholen_USB, GRButtons.Timeshift, GRButtons.Pvr, GRButtons.Text_4, GRButtons.Slide_show, GRButtons.Tv_Radio
                ' With nothing pending, the button steps through the modes Aus, EinmalAn, ImmerAn
                ' and back to Aus, and it consumes the press.
                If AktTaste = -1 Then
                    '' Umschalten der Großschreibung...
                    Select Case Großschreibung
                        Case EnumGroßschreibMode.Aus
                            Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, "abc ==> Abc", False, True)
                            Großschreibung = EnumGroßschreibMode.EinmalAn
                        Case EnumGroßschreibMode.EinmalAn
                            Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, "Abc ==> ABC", False, True)
                            Großschreibung = EnumGroßschreibMode.ImmerAn
                        Case EnumGroßschreibMode.ImmerAn
                            Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, "ABC ==> abc", False, True)
                            Großschreibung = EnumGroßschreibMode.Aus
                    End Select
                    '' Beendet...

                    Return True
                End If
                ' With a character pending, the button only toggles that character's case: Aus
                ' becomes EinmalAn, and either capital mode becomes Aus, so ImmerAn is dropped
                ' here. The preview shows the change, for example "b ==> B", and the timeout
                ' restarts so the user gets the full time again.
                If Großschreibung = EnumGroßschreibMode.Aus Then
                    Info.Show(EnumInfowichtigkeit.Zwischeninformation, AktBuchstaben.Chars(AktIndex) & " ==> " & UCase(AktBuchstaben.Chars(AktIndex)), False, True)
                    Großschreibung = EnumGroßschreibMode.EinmalAn
                Else
                    Info.Show(EnumInfowichtigkeit.Zwischeninformation, UCase(AktBuchstaben.Chars(AktIndex)) & " ==> " & AktBuchstaben.Chars(AktIndex), False, True)
                    Großschreibung = EnumGroßschreibMode.Aus
                End If

                tmrTimeOut.Stop()
                tmrTimeOut.Start()

            '' Cursor nach rechts...
            Case GRButtons.Zielfernbedienung6
                keybd_event(Windows.Forms.Keys.Right, 0, 0, 0) : keybd_event(Windows.Forms.Keys.Right, 0, KEYEVENTF_KEYUP, 0)

            '' Cursor nach links...
            Case GRButtons.Zielfernbedienung2
                keybd_event(Windows.Forms.Keys.Left, 0, 0, 0) : keybd_event(Windows.Forms.Keys.Left, 0, KEYEVENTF_KEYUP, 0)

            '' Cursor nach oben...
            Case GRButtons.Zielfernbedienung3
                keybd_event(Windows.Forms.Keys.Up, 0, 0, 0) : keybd_event(Windows.Forms.Keys.Up, 0, KEYEVENTF_KEYUP, 0)

            '' Cursor nach unten...
            Case GRButtons.Zielfernbedienung4
                keybd_event(Windows.Forms.Keys.Down, 0, 0, 0) : keybd_event(Windows.Forms.Keys.Down, 0, KEYEVENTF_KEYUP, 0)

            Case Else
                ' Digit is used as an index into Buchstaben, so it must be -1 or a value from 0 to
                ' 9.
                Dim Digit As Integer = GetNumberFromButton(xButton)
                ' Buttons with no digit are not typed but passed on silently. The return value then
                ' follows DefinitionsAreAlwaysActive instead of being True.
                If Digit = -1 Then
                    Return Not clsGenericRemote.DefinitionsAreAlwaysActive
                End If
                If AktTaste = -1 Then
                    AktTaste = Digit
                    AktBuchstaben = Buchstaben(AktTaste)
                    AktIndex = 0
                    ' The enum is tested as a Boolean: Aus is 0 and therefore false, while
                    ' EinmalAn and ImmerAn are nonzero and both show a capital.
                    If Großschreibung Then
                        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, UCase(AktBuchstaben.Chars(AktIndex)), False, True)
                    Else
                        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, AktBuchstaben.Chars(AktIndex), False, True)
                    End If
                    tmrTimeOut.Start()
                ElseIf AktTaste = Digit Then
                    ' Same digit again moves to the next character. For example, with "ghi4"
                    ' (length 4), presses one to four show g, h, i and 4; the fifth press sets
                    ' AktIndex to 4, which wraps to 0 and shows g again.
                    AktIndex += 1
                    If AktIndex >= AktBuchstaben.Length Then AktIndex = 0
                    If Großschreibung Then
                        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, UCase(AktBuchstaben.Chars(AktIndex)), False, True)
                    Else
                        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, AktBuchstaben.Chars(AktIndex), False, True)
                    End If
                    tmrTimeOut.Stop()
                    tmrTimeOut.Start()
                Else
                    ' Different digit: the timer is stopped first so it does not also fire for the
                    ' old character. The old character is then typed, and the new group starts at
                    ' its first character.
                    tmrTimeOut.Stop()
                    AktKeysSenden()

                    AktTaste = Digit
                    AktBuchstaben = Buchstaben(AktTaste)
                    AktIndex = 0
                    '' Große Buchstaben überprüfen...
                    If Großschreibung Then
                        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, UCase(AktBuchstaben.Chars(AktIndex)), False, True)
                    Else
                        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, AktBuchstaben.Chars(AktIndex), False, True)
                    End If
                    tmrTimeOut.Start()
                End If
        End Select
        '' Beendet...
        Return True
    End Function
    ''' <summary>
    ''' Types the pending character with SendKeys and waits until it is processed, using a capital
    ''' in either capital mode. EinmalAn falls back to Aus after this one character, while ImmerAn
    ''' stays. It must only run while AktTaste is not -1, because AktBuchstaben and AktIndex are
    ''' read without a check.
    ''' </summary>
    Private Sub AktKeysSenden()
        '' Große Buchstaben überprüfen...
        If Großschreibung Then MyKeyboard.SendKeys(UCase(AktBuchstaben.Chars(AktIndex)), True) Else MyKeyboard.SendKeys(AktBuchstaben.Chars(AktIndex), True)
        If Großschreibung = EnumGroßschreibMode.EinmalAn Then Großschreibung = EnumGroßschreibMode.Aus
        AktTaste = -1
    End Sub

    Public Sub Start()
        tmrTimeOut.AutoReset = False
        ' The returned remote number is kept for the later removal; -1 means registration failed,
        ' and then only an error is shown.
        mMyRemote = clsGenericRemote.AutoSetAltController(Me)
        If mMyRemote = -1 Then
            Info.Show(EnumInfowichtigkeit.Kritischer_Fehler, "Zur Zeit nicht möglich!", False, True)
            Exit Sub
        End If
        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, "SMSTastatur aktiviert", False, False)
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread when the timeout ends: it types the pending character and
    ''' clears the display with a single space.
    ''' </summary>
    Private Sub tmrTimeOut_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrTimeOut.Elapsed
        AktKeysSenden()
        Info.Show(EnumInfowichtigkeit.Hinweis_nicht_ablesbar, " ", False, True)
    End Sub
End Class
