' Options dialog for the remote extension's number-input mode and message-box replacement, writing
' each change to Settings as soon as its control changes.
Imports X10Interfaces.modExchange

Public Class frmOptions1

    Private Sub cboNummernEingabe_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboNummernEingabe.SelectedIndexChanged
        ' The list position itself is stored, so the order of the combo box items defines the
        ' stored values.
        Settings.Setting("GRNummernEingabe") = cboNummernEingabe.SelectedIndex
    End Sub

    Private Sub chkMsgBoxErsatz_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMsgBoxErsatz.CheckedChanged
        ' Stored as "1" or "0", the form read back at load.
        Settings.Setting("GRMsgBoxErsatz") = IIf(chkMsgBoxErsatz.Checked, "1", "0")
    End Sub

    Private Sub frmOptions1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Setting the index raises SelectedIndexChanged, which writes the same value back.
        ' Read with the defaults that clsNumberMsgBoxReplacer applies at load.
        cboNummernEingabe.SelectedIndex = Settings.GetSettingWithDefault("GRNummernEingabe", "2")
        chkMsgBoxErsatz.Checked = (Settings.GetSettingWithDefault("GRMsgBoxErsatz", "1") = "1")
    End Sub

    Private Sub cmdSchließen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchließen.Click
        Me.Close()
    End Sub
End Class
