' Collects a non-negative integer in a non-modal dialog that can be driven both by mouse and by a
' remote control. GetNumber registers the form as the alternative remote handler, and remote
' presses then reach ButtonEvent, which edits the text box or clicks OK or Cancel. OK checks the
' text, releases the remote and passes the number to the stored delegate. Cancel and any other
' close only release the remote, so the delegate is never called.
Imports X10GenericRemote
Imports X10Interfaces

Public Class frmGetNumber
    Implements IAlternativeRemoteHandler
    Private delResult As delIntegerResult
    Private mMyRemote As Integer
    Public Shared Sub GetNumber(ByVal Title As String, ByVal Given As String, ByRef ResultDelegate As delIntegerResult)
        Dim frm As New frmGetNumber
        With frm
            ' A result of -1 means no remote slot was granted, so the form is never shown and the
            ' delegate is never called.
            .mMyRemote = clsGenericRemote.AutoSetAltController(frm)
            If .mMyRemote = -1 Then Exit Sub
            .Text = Title
            .txtNumber.Text = Given
            .delResult = ResultDelegate
            .Show()
            .Activate()
            .BringToFront()
        End With
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' OrElse keeps non-numeric text from reaching the comparison with 0. A negative entry such
        ' as "-3" shows the message and clears the box.
        If Not IsNumeric(txtNumber.Text) OrElse txtNumber.Text < 0 Then
            Info.Show(EnumInfowichtigkeit.Wichtig, "Bitte eine Zahl eingeben oder Delete drücken")
            txtNumber.Text = ""
        Else
            Dim Number As Integer
            ' CInt throws above Integer range; for example "3000000000" exceeds 2147483647, so a
            ' message is shown, the delegate is not called and the remote stays with the dialog.
            Try
                Number = CInt(txtNumber.Text)
            Catch
                MessageBox.Show("Zu lange Zahl!")
                Exit Sub
            End Try
            ' The remote is released before the delegate runs. The closing handler repeats the
            ' release.
            clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
            delResult(Number)
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmGetNumber_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' However the dialog closes, the remote is freed.
        clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
    End Sub

    Public Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As X10GenericRemote.GRButtons, ByVal xButtonState As X10GenericRemote.ButtonState) As Boolean Implements IAlternativeRemoteHandler.ButtonEvent
        ' Only Down presses edit the text. For any other state the result is the inverse of
        ' DefinitionsAreAlwaysActive.
        If xButtonState <> X10GenericRemote.ButtonState.Down Then Return Not clsGenericRemote.DefinitionsAreAlwaysActive
        Select Case xButton
            Case GRButtons.Beamer, GRButtons.Play
                OK_Button.PerformClick()

            Case GRButtons.Ced, GRButtons.Bild_runter, GRButtons.Rewind
                ' The back buttons cancel on an empty box and otherwise drop the last character,
                ' so "123" becomes "12".
                If txtNumber.TextLength = 0 Then
                    Cancel_Button.PerformClick()
                Else
                    txtNumber.Text = txtNumber.Text.Substring(0, txtNumber.TextLength - 1)
                End If

            Case GRButtons.Gain_HD_Bildschirm, GRButtons.Links
                ' VB converts the text and adds numerically, so "5" becomes "6". An empty box is
                ' first set to 1, so it ends at "2".
                If txtNumber.Text = "" Then txtNumber.Text = 1
                If IsNumeric(txtNumber.Text) Then txtNumber.Text += 1
            Case GRButtons.Gain_LCD_Bildschirm, GRButtons.Rechts
                ' Decrementing stops at 1. "5" becomes "4", while empty or "1" stays "1".
                If txtNumber.Text = "" Then txtNumber.Text = 1
                If IsNumeric(txtNumber.Text) AndAlso txtNumber.Text > 1 Then txtNumber.Text -= 1
            Case Else
                Dim num As Integer
                num = GetNumberFromButton(xButton)
                ' Buttons that map to a digit append it, so "12" plus 3 gives "123". Unmapped
                ' buttons return False.
                If num <> -1 Then
                    txtNumber.Text &= num
                Else
                    Return False
                End If
        End Select
        Return True
    End Function
End Class
