Imports X10Interfaces

''' <summary>
''' Ausgabehandler mit zwei Fällen: Fall A führt die Aktionen aus, Fall B verwirft sie.
''' </summary>
Public MustInherit Class clsABOutputHandler
    Implements IOutputHandling

    ''' <summary>
    ''' Set by LoadPlugin and cleared by UnloadPlugin; DoHandlingForActions uses it in case A, so
    ''' that call must come between the two.
    ''' </summary>
    Protected Host As IHost

    Public MustOverride ReadOnly Property PluginID() As Integer Implements IOutputHandling.PluginID
    Public MustOverride ReadOnly Property PluginName() As String Implements IOutputHandling.PluginName

    ''' <summary>False für Fall A, True für Fall B.</summary>
    Protected MustOverride Function GetABValue(ByRef ForAddInfo As String) As Boolean
    Protected MustOverride Function GetEventDescA() As String
    Protected MustOverride Function GetEventDescB() As String
    ''' <summary>
    ''' Receives the stored value when editing and an empty string for a new handler.
    ''' </summary>
    Protected MustOverride Function GetAddInfo(ByVal DefaultValue As String) As String

    Public ReadOnly Property PluginType() As EnumPluginType Implements IOutputHandling.PluginType
        Get
            Return EnumPluginType.IOutputHandler
        End Get
    End Property

    Public ReadOnly Property HasOptionWindow() As Boolean Implements IOutputHandling.HasOptionWindow
        Get
            Return False
        End Get
    End Property

    Public Sub ShowOptions() Implements IOutputHandling.ShowOptions
    End Sub

    Public Sub LoadPlugin(ByRef mHost As IHost) Implements IOutputHandling.LoadPlugin
        Host = mHost
    End Sub

    Public Sub UnloadPlugin() Implements IOutputHandling.UnloadPlugin
        Host = Nothing
    End Sub

    ''' <summary>
    ''' The subclass's result is written back into the caller's structure, and an empty result makes
    ''' the call return False.
    ''' </summary>
    Public Function CatchAddinfo(ByRef TheOutputHandler As StrucOutputHandler, ByVal IsEdit As Boolean) As Boolean Implements IOutputHandling.CatchAddinfo
        TheOutputHandler.AdditionalInformation = GetAddInfo(If(IsEdit, TheOutputHandler.AdditionalInformation, ""))
        Return TheOutputHandler.AdditionalInformation <> ""
    End Function

    ''' <summary>
    ''' AdditionalInformation goes ByRef into GetABValue, so a subclass can change the caller's
    ''' stored value. Both cases show their description and return True, and only case A passes the
    ''' list to the host.
    ''' </summary>
    Public Function DoHandlingForActions(ByRef ActionList As clsActionCollection, ByRef AdditionalInformation As String) As Boolean Implements IOutputHandling.DoHandlingForActions
        If GetABValue(AdditionalInformation) Then
            modInfo.Info.Show(EnumInfowichtigkeit.Auskunft, GetEventDescB())
        Else
            modInfo.Info.Show(EnumInfowichtigkeit.Auskunft, GetEventDescA())
            Host.RaiseActionCollection(ActionList)
        End If
        Return True
    End Function
End Class
