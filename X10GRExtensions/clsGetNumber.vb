' Collects a number from remote keys and shows it on the host's info display as "Title: text" with
' a blinking underscore cursor. GetNumber registers the instance as alternative remote handler and
' starts a 300 ms timer; each tick flips _IsVisible and redraws, while ButtonEvent edits
' CurrentText and restarts the blink. OK converts the text and passes the number to the delegate;
' the back keys delete the last digit or, on empty text, end the input without calling it. The
' timer thread and the button handler both lock the instance, and ending the input stops the timer
' before the display is hidden.
Imports X10Interfaces
Imports System.Timers

Public Class clsGetNumber
    Implements X10GenericRemote.IAlternativeRemoteHandler

    Private delResult As delIntegerResult
    Private CurrentText As String
    Private mTitle As String
    Private _IsVisible As Boolean
    ''' <summary>
    ''' 300 ms is one blink phase; restarting it after an edit keeps the cursor visible for a full
    ''' phase.
    ''' </summary>
    Private WithEvents tmrBlinker As New Timers.Timer(300)

    Private mMyRemote As Integer

    Public Shared Sub GetNumber(ByVal Title As String, ByVal Given As String, ByRef ResultDelegate As delIntegerResult)
        Dim mGetNumber As New clsGetNumber
        With mGetNumber
            .mMyRemote = X10GenericRemote.clsGenericRemote.AutoSetAltController(mGetNumber)
            ' -1 means no handler was registered; nothing is shown and the delegate is never
            ' called.
            If .mMyRemote = -1 Then Exit Sub
            .mTitle = Title
            .CurrentText = Given
            .delResult = ResultDelegate
            .tmrBlinker.AutoReset = True
            .tmrBlinker.Start()
            .ShowInfo()
        End With
    End Sub

    Public Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As X10GenericRemote.GRButtons, ByVal xButtonState As X10GenericRemote.ButtonState) As Boolean Implements X10GenericRemote.IAlternativeRemoteHandler.ButtonEvent
        ' Held against the blink timer's thread, which reads and draws the same text.
        SyncLock Me
            ' Hold-wait states are ignored for every key; the arrow keys below still react to
            ' other states besides Key_Down.
            If xButtonState = X10GenericRemote.ButtonState.WaitHold Then Return Not X10GenericRemote.clsGenericRemote.DefinitionsAreAlwaysActive
            Select Case xButton
                Case X10GenericRemote.GRButtons.OK, X10GenericRemote.GRButtons.Power_SelectTV
                    If xButtonState <> X10GenericRemote.ButtonState.Key_Down Then Return Not X10GenericRemote.clsGenericRemote.DefinitionsAreAlwaysActive
                    ' Unregistered before conversion, so the input ends whether or not the text is
                    ' a valid number.
                    X10GenericRemote.clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
                    Dim Number As Integer
                    Try
                        ' CInt fails on empty text and on values beyond Integer range, e.g.
                        ' "2147483648"; both end in the Catch.
                        Number = CInt(CurrentText)
                    Catch
                        ' The input has ended: its prompt is hidden before the warning is shown.
                        modInfo.Info.InfoAusblenden()
                        ' Empty text ends the input silently, without the warning and without
                        ' calling the delegate.
                        If CurrentText <> "" Then Info.Show(EnumInfowichtigkeit.Normal, "Zu lange Zahl!")
                        tmrBlinker.Stop()
                        tmrBlinker.Dispose()
                        Return True
                    End Try
                    delResult.Invoke(Number)
                    tmrBlinker.Stop()
                    tmrBlinker.Dispose()
                    ' Drawn once more without the cursor before the display is hidden.
                    Me._IsVisible = False
                    ShowInfo()
                    modInfo.Info.InfoAusblenden()
                Case X10GenericRemote.GRButtons.Info, X10GenericRemote.GRButtons.RewindStill, X10GenericRemote.GRButtons.Power_SelectDVD
                    If xButtonState <> X10GenericRemote.ButtonState.Key_Down Then Return Not X10GenericRemote.clsGenericRemote.DefinitionsAreAlwaysActive
                    If CurrentText.Length = 0 Then
                        X10GenericRemote.clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
                        tmrBlinker.Stop()
                        tmrBlinker.Dispose()
                        Me._IsVisible = False
                        ShowInfo()
                        modInfo.Info.InfoAusblenden()
                    Else
                        ' Removes the last character, e.g. "123" becomes "12"; the cursor is shown
                        ' and the blink restarted.
                        Me.CurrentText = Me.CurrentText.Substring(0, Me.CurrentText.Length - 1)
                        Me._IsVisible = True
                        tmrBlinker.Stop()
                        tmrBlinker.Start()
                        ShowInfo()
                    End If
                Case X10GenericRemote.GRButtons.Up, X10GenericRemote.GRButtons.Right
                    ' Empty text counts as 0, so Up gives "1"; the Integer 0 is converted to the
                    ' string "0".
                    If Me.CurrentText = "" Then Me.CurrentText = 0
                    If IsNumeric(Me.CurrentText) Then
                        Me.CurrentText = CStr(CDbl(Me.CurrentText) + 1)
                    End If
                    ShowInfo()
                Case X10GenericRemote.GRButtons.Down, X10GenericRemote.GRButtons.Left
                    ' Empty text starts at 2 so the step down gives "1"; values never drop below
                    ' 1, e.g. "1" stays "1".
                    If Me.CurrentText = "" Then Me.CurrentText = 2
                    If IsNumeric(Me.CurrentText) Then
                        If CDbl(Me.CurrentText) > 1 Then
                            Me.CurrentText = CStr(CDbl(Me.CurrentText) - 1)
                        End If
                    End If
                    ShowInfo()
                Case Else
                    If xButtonState <> X10GenericRemote.ButtonState.Key_Down Then Return Not X10GenericRemote.clsGenericRemote.DefinitionsAreAlwaysActive
                    Dim xNumb As Integer = X10GenericRemote.modExtraFunctions.GetNumberFromButton(xButton)
                    If xNumb > -1 Then
                        ' Digits are appended, e.g. 4 after "12" gives "124".
                        Me.CurrentText = Me.CurrentText & xNumb
                        Me._IsVisible = True
                        tmrBlinker.Stop()
                        tmrBlinker.Start()
                        ShowInfo()
                    Else
                        ' A key that is no digit is consumed unless definitions stay active.
                        If X10GenericRemote.clsGenericRemote.DefinitionsAreAlwaysActive Then Return False
                    End If
            End Select
            Return True
        End SyncLock
    End Function

    Private Sub tmrBlinker_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrBlinker.Elapsed
        ' Runs on a timer thread, not the thread that handles button events; a tick that comes
        ' after the input has ended draws nothing.
        SyncLock Me
            If Not tmrBlinker.Enabled Then Exit Sub
            _IsVisible = Not _IsVisible
            ShowInfo()
        End SyncLock
    End Sub


    Private Sub ShowInfo()
        ' In the hidden phase two spaces replace the underscore.
        Info.Show(EnumInfowichtigkeit.Schreibmaschinenartiges_Text_fuer_Ausgaben_mit_unbegrenzter_Zeit, mTitle & ": " & CurrentText & IIf(Me._IsVisible, "_", "  "), False, True)
    End Sub
End Class
