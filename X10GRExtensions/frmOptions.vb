' Options window for the remote extensions that opens related plugin settings by plugin number
' through the host's advanced controller, opens other configuration forms and stores one numeric
' setting. The SMS keyboard release time is loaded once when the form loads and written back on
' each later change.
Imports X10Interfaces

Public Class frmOptions

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub

    Private Sub cmdGNMBConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGNMBConfig.Click
        ' When the options cannot be opened, a message explains where the plugin comes from.
        If Not clsGRExtensions.Host.GetAdvancedController.OpenPluginOptions(401) Then _
            MessageBox.Show("Das Plugin 401, das in der Datei X10GRExtensions.dll enthalten ist, ist nicht installiert oder aktiviert, enthält aber die Funktionen für den GetNumber- und MsgBox-Ersatz.")
    End Sub

    Private Sub cmdFastConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFastConfig.Click
        Dim frm As New frmFastConfig
        frm.Show()
        ' The fast configuration form stays open non-modally after this window closes.
        Me.Close()
    End Sub

    Private Sub cmdManipulateDefinitions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdManipulateDefinitions.Click
        Dim frm As New frmDefinitionTransformer
        frm.ShowDialog()
    End Sub

    Private Sub cmdOldFBPluginImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOldFBPluginImport.Click
        ' The plugin's existence is checked before its options are opened.
        If Not clsGRExtensions.Host.GetAdvancedController.PluginExists(402) Then
            MessageBox.Show("Das Plugin ""402"", das diese Funktion enthält, ist entweder nicht installiert oder nicht aktiviert. Bitte aktivieren Sie es oder installieren Sie es (GRX10Fernbedienung.gr.dll)")
        Else
            clsGRExtensions.Host.GetAdvancedController.OpenPluginOptions(402)
        End If

    End Sub
    ''' <summary>
    ''' Load sets the control value, which raises ValueChanged. This flag stops that initial value
    ''' from being written back as a change.
    ''' </summary>
    Private Loaded As Boolean
    Private Sub frmOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' 750 is used when no value has been stored.
        numSMSTastaturReleaseTime.Value = CInt(Settings.GetSettingWithDefault("SMSTastaturReleaseTime", "750"))
        Loaded = True
    End Sub

    Private Sub numSMSTastaturReleaseTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numSMSTastaturReleaseTime.ValueChanged
        If Loaded Then Settings.Setting("SMSTastaturReleaseTime") = numSMSTastaturReleaseTime.Value
    End Sub
End Class
