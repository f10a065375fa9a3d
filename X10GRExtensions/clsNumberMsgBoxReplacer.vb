' Replaces the host's number input and message box with remote-driven versions when loaded,
' according to two settings. LoadPlugin assigns the GetNumber and GetMsgBox delegates, so later
' calls through them reach the chosen implementation; with no stored settings, the number input
' uses clsGetNumber and the message box uses clsGetMsgBox.
Imports X10Interfaces

Public Class clsNumberMsgBoxReplacer
    Implements IPlugin
    ReadOnly Property HasOptionWindow() As Boolean Implements X10Interfaces.IPlugin.HasOptionWindow
        Get
            Return True
        End Get
    End Property

    Public Sub LoadPlugin(ByRef mHost As X10Interfaces.IHost) Implements X10Interfaces.IPlugin.LoadPlugin
        ' The setting string is compared with Integer cases, so "1" selects the form and "2" the
        ' on-screen variant; other numbers leave GetNumber unchanged.
        Select Case Settings.GetSettingWithDefault("GRNummernEingabe", "2")
            Case 1
                GetNumber = AddressOf frmGetNumber.GetNumber
            Case 2
                GetNumber = AddressOf clsGetNumber.GetNumber
        End Select
        ' Any value other than "1" keeps the existing GetMsgBox.
        If Settings.GetSettingWithDefault("GRMsgBoxErsatz", "1") = "1" Then GetMsgBox = AddressOf clsGetMsgBox.GetMsgBox
    End Sub

    ReadOnly Property PluginID() As Integer Implements X10Interfaces.IPlugin.PluginID
        Get
            Return 401
        End Get
    End Property

    ReadOnly Property PluginName() As String Implements X10Interfaces.IPlugin.PluginName
        Get
            Return "Msgbox- + Getnumber-Ersatz"
        End Get
    End Property

    ReadOnly Property [PluginType]() As X10Interfaces.EnumPluginType Implements X10Interfaces.IPlugin.PluginType
        Get
            Return EnumPluginType.GenericPlugin
        End Get
    End Property

    Public Sub ShowOptions() Implements X10Interfaces.IPlugin.ShowOptions
        Dim f As New frmOptions1
        f.ShowDialog()
    End Sub

    Public Sub UnloadPlugin() Implements X10Interfaces.IPlugin.UnloadPlugin

    End Sub
End Class
