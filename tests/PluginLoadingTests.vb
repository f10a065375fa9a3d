Imports X10Interfaces
Imports Xunit

Public Class PluginLoadingTests
    <Fact>
    Public Sub HostFindsEveryPluginInTheInstalledPluginsFolder()
        ' Keyed by PluginID, so a later plug-in that reports the same ID replaces an earlier one.
        ' An ID that no plug-in reports makes its lookup below throw KeyNotFoundException, which
        ' fails the test.
        Dim names As New Dictionary(Of Integer, String)
        ' Host() builds the shared host and loads the plug-ins the first time it is called.
        For Each p As IPlugin In Host().Plugins
            names(p.PluginID) = p.PluginName
        Next
        Assert.Equal("Diverses", names(17))
        Assert.Equal("Sicherheitsabfrage", names(207))
        Assert.Equal("Läuft Prozess?", names(210))
        Assert.Equal("GRExtensions", names(73))
        Assert.Equal("Msgbox- + Getnumber-Ersatz", names(401))
        Assert.Equal("GenericRemote - OnScreen Menu", names(222))
        Assert.Equal("GR Sicherheitsabfrage", names(223))
    End Sub
End Class
