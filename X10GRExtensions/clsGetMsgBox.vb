' Shows a message box that can be answered from the generic remote as well as with the mouse.
' GetMsgBox registers a new instance as the alternative remote handler, stores the box settings
' and has the host run ExMsg through IProgramControlling.Invoke; if registration returns -1,
' nothing is shown and the delegate is never called. While the box is open, ButtonEvent maps a
' remote key to a result, sets Cancelled, presses Enter on the box window and reports that result.
' When the box is closed another way, ExMsg reports the box's own result; Cancelled keeps the
' delegate from being called twice.
Imports X10Interfaces
Imports System.Runtime.InteropServices

Public Class clsGetMsgBox
    Implements X10GenericRemote.IAlternativeRemoteHandler

    Private xMessage As String
    Private xTitle As String
    Private xButtons As MessageBoxButtons
    Private xIcon As MessageBoxIcon

    ''' <summary>
    ''' Set by ButtonEvent before it closes the box, so ExMsg, resuming after MessageBox.Show
    ''' returns, neither reports nor unregisters a second time.
    ''' </summary>
    Private Cancelled As Boolean
    Private delResult As delMsgBoxResult

    Public Shared Sub GetMsgBox(ByVal Message As String, ByVal Title As String, ByVal Buttons As MessageBoxButtons, ByVal Icon As MessageBoxIcon, ByRef ResultDelegate As delMsgBoxResult)
        Dim mGetMsgBox As New clsGetMsgBox
        With mGetMsgBox
            .mMyRemote = X10GenericRemote.clsGenericRemote.AutoSetAltController(mGetMsgBox)
            If .mMyRemote = -1 Then Exit Sub
            .delResult = ResultDelegate
            .xMessage = Message
            .xTitle = Title
            .xButtons = Buttons
            .xIcon = Icon
            DirectCast(X10GenericRemote.clsGenericRemote.TheHost.GetAdvancedController, IProgramControlling).Invoke(New SimpleDelegate(AddressOf .ExMsg))
        End With
    End Sub

    ''' <summary>
    ''' Id returned by AutoSetAltController; both closing paths pass it back to unregister this
    ''' handler.
    ''' </summary>
    Private mMyRemote As Integer

    Private Sub ExMsg()
        ' MessageBox.Show blocks until the box closes; the DialogResult is cast to MsgBoxResult,
        ' whose values match it (Yes is 6 in both).
        Dim mRes As MsgBoxResult = CType(MessageBox.Show(xMessage, xTitle, xButtons, xIcon), MsgBoxResult)
        If Not Cancelled Then
            X10GenericRemote.clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
            delResult.Invoke(mRes)
        End If
    End Sub

    <DllImport("user32.dll")> Public Shared Function FindWindow(ByVal strClassName As String, ByVal strWindowName As String) As Integer
    End Function
    <DllImport("user32.dll")> Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Integer
    End Function
    <DllImport("user32.dll")> Private Shared Sub keybd_event(ByVal bVK As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)
    End Sub
    Public Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As X10GenericRemote.GRButtons, ByVal xButtonState As X10GenericRemote.ButtonState) As Boolean Implements X10GenericRemote.IAlternativeRemoteHandler.ButtonEvent
        ' Releases and repeats are ignored, returning the inverse of DefinitionsAreAlwaysActive,
        ' the same value given for every refused key.
        If xButtonState <> X10GenericRemote.ButtonState.Key_Down Then Return Not X10GenericRemote.clsGenericRemote.DefinitionsAreAlwaysActive
        Dim mRes As MsgBoxResult
        Dim KeyAllowed As Boolean = True
        Select Case xButton
            ' OK or Power_SelectTV picks the positive button of each set, e.g. Retry for
            ' RetryCancel and Yes for YesNoCancel.
            Case X10GenericRemote.GRButtons.OK, X10GenericRemote.GRButtons.Power_SelectTV
                Select Case xButtons
                    Case MessageBoxButtons.AbortRetryIgnore, MessageBoxButtons.RetryCancel
                        mRes = MsgBoxResult.Retry
                    Case MessageBoxButtons.OK, MessageBoxButtons.OKCancel
                        mRes = MsgBoxResult.Ok
                    Case MessageBoxButtons.YesNo, MessageBoxButtons.YesNoCancel
                        mRes = MsgBoxResult.Yes
                End Select
            ' These keys pick Cancel where the box has one and No for YesNo; a plain OK box
            ' refuses them.
            Case X10GenericRemote.GRButtons.Delete, X10GenericRemote.GRButtons.RewindStill, X10GenericRemote.GRButtons.Power_SelectDVD
                Select Case xButtons
                    Case MessageBoxButtons.AbortRetryIgnore, MessageBoxButtons.RetryCancel, MessageBoxButtons.OKCancel, MessageBoxButtons.YesNoCancel
                        mRes = MsgBoxResult.Cancel
                    Case MessageBoxButtons.YesNo
                        mRes = MsgBoxResult.No
                    Case Else
                        KeyAllowed = False
                End Select
            Case Else
                KeyAllowed = False
                ' Any digit 0 to 9 stands for No, or Ignore in AbortRetryIgnore; the hints name 8,
                ' but every digit is accepted.
                If xButton >= X10GenericRemote.GRButtons.Number0 AndAlso xButton <= X10GenericRemote.GRButtons.Number9 Then
                    Select Case xButtons
                        Case MessageBoxButtons.AbortRetryIgnore
                            mRes = MsgBoxResult.Ignore
                            KeyAllowed = True
                        Case MessageBoxButtons.YesNo, MessageBoxButtons.YesNoCancel
                            mRes = MsgBoxResult.No
                            KeyAllowed = True
                    End Select
                End If
        End Select
        ' A refused key shows the valid keys for this button set and leaves the box open and
        ' registered.
        If Not KeyAllowed Then
            Select Case xButtons
                Case MessageBoxButtons.AbortRetryIgnore
                    Info.Show(EnumInfowichtigkeit.Normal, "OK=Wiederholen; Delete=Abbrechen; 8=Ignorieren")
                Case MessageBoxButtons.OK
                    Info.Show(EnumInfowichtigkeit.Normal, "Diese Taste ist nicht erlaubt, nur OK!")
                Case MessageBoxButtons.OKCancel
                    Info.Show(EnumInfowichtigkeit.Normal, "OK=OK; Delete=Abbrechen")
                Case MessageBoxButtons.RetryCancel
                    Info.Show(EnumInfowichtigkeit.Normal, "OK=Wiederholen; Delete=Abbrechen")
                Case MessageBoxButtons.YesNo
                    Info.Show(EnumInfowichtigkeit.Normal, "OK=Ja; 8=Nein")
                Case MessageBoxButtons.YesNoCancel
                    Info.Show(EnumInfowichtigkeit.Normal, "OK=Ja; 8=Nein; Delete=Abbrechen")
            End Select
            Return Not X10GenericRemote.clsGenericRemote.DefinitionsAreAlwaysActive
        End If
        ' The box is found by its title and by "#32770", the window class of dialog boxes, so that
        ' another window with the same title is not taken for it.
        Dim winX As IntPtr = CType(FindWindow("#32770", xTitle), IntPtr)
        ' If no dialog window with this title is found, the key is consumed, the box stays open
        ' and the handler stays registered.
        If winX = IntPtr.Zero Then
            Info.Show(EnumInfowichtigkeit.Fehlermeldung, "Fehler beim Schließen der Messagebox per Fernbedienung!")
            Return True
        End If
        ' Set before Enter closes the box, since closing it lets ExMsg continue.
        Cancelled = True
        SetForegroundWindow(winX)
        ' Flag 2 is KEYEVENTF_KEYUP. Enter triggers the box's default button, but the caller receives
        ' mRes.
        keybd_event(Keys.Enter, 0, 0, 0)
        keybd_event(Keys.Enter, 0, 2, 0)
        Application.DoEvents()
        delResult.Invoke(mRes)
        ' Unregistered after the callback here, whereas ExMsg unregisters before calling it.
        X10GenericRemote.clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
        Return True
    End Function
End Class
