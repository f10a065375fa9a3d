Imports Xunit
Imports X10GenericRemote
Imports X10Interfaces
Imports X10GRExtensions

''' <summary>The jobs of X10GRExtensions, through the host and simulated remote presses.</summary>
Public Class GRExtensionsTests
    Private Shared Sub Press(ByVal Button As GRButtons, Optional ByVal State As ButtonState = ButtonState.Pressed)
        Console.WriteLine("Antwort: " & clsGenericRemote.ButtonPressed(1, Button, State))
    End Sub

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
                 Run("handler 223", Typing("Wirklich ausführen?"))
                 Dim yes As String = Run("handle", Pressing(GRButtons.Up, GRButtons.OK))
                 Assert.Contains("OK=Ja; 8=Nein", yes)
                 Assert.Contains("Aktion: Nichts unternehmen", yes)
                 Dim no As String = Run("handle", Pressing(GRButtons.Delete))
                 Assert.DoesNotContain("Aktion:", no)
                 Assert.Equal(0, Application.OpenForms.Count)
             End Sub)
    End Sub

    <Fact>
    Public Sub MessageBoxKeysMapToTheBoxAnswers()
        OnUi(Sub()
                 Host()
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
                     Assert.Equal(c.Item3, results.Single())
                 Next
                 Dim refused As String = Capture(Sub() Answering(Sub() clsGetMsgBox.GetMsgBox("Frage", "Testbox", MessageBoxButtons.OK, MessageBoxIcon.None, Sub(r)
                                                                                                                                                            End Sub), Pressing(GRButtons.Delete, GRButtons.OK)))
                 Assert.Contains("Diese Taste ist nicht erlaubt, nur OK!", refused)
             End Sub)
    End Sub
End Class
