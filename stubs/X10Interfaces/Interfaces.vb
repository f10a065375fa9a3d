' Stand-in for the main program's plug-in contract: the interfaces that the plug-ins implement
' and that the host implements for them, with only the members that the plug-ins call.

Public Enum EnumPluginType
    InputPlugin
    OutputPlugin
    Interpreter
    GenericPlugin
    Interaction
    IOutputHandler
End Enum

Public Delegate Sub SimpleDelegate()

Public Interface IPlugin
    ReadOnly Property PluginID() As Integer
    ReadOnly Property PluginName() As String
    ReadOnly Property PluginType() As EnumPluginType
    ReadOnly Property HasOptionWindow() As Boolean
    Sub ShowOptions()
    Sub LoadPlugin(ByRef mHost As IHost)
    Sub UnloadPlugin()
End Interface

Public Interface IOutput
    Inherits IPlugin
    Function GetActionList() As String()
    Function CatchAddinfo(ByRef TheAction As StrucAction, ByVal IsEdit As Boolean) As Boolean
    Sub ExecuteAction(ByRef ActionID As Integer, ByRef AdditionalInformation As String)
End Interface

Public Interface IOutputHandling
    Inherits IPlugin
    Function CatchAddinfo(ByRef TheOutputHandler As StrucOutputHandler, ByVal IsEdit As Boolean) As Boolean
    Function DoHandlingForActions(ByRef ActionList As clsActionCollection, ByRef AdditionalInformation As String) As Boolean
End Interface

Public Interface IHost
    Function GetAdvancedController() As IAdvancedControlling
    Sub RaiseActionCollection(ByRef Actions As clsActionCollection)
    Sub ExecuteSingleAction(ByVal TheAction As StrucAction)
End Interface

Public Interface IAdvancedControlling
    Function GetOutputPluginList() As OutputPluginCollection
    Function OpenPluginOptions(ByVal PluginID As Integer) As Boolean
    Function PluginExists(ByVal PluginID As Integer) As Boolean
End Interface

Public Interface IDefinitionListControlling
    Function GetAppPath() As String
    Function GetSettingsFolder() As String
    Sub OpenDefinitionList(ByVal FileName As String)
    Sub ActionAusführungAbbrechen()
End Interface

Public Interface IDefinitionControlling
    Function GetDefinitionList() As Collections.ObjectModel.Collection(Of StrucDefinition)
    Function GetDefinition(ByVal Index As Integer) As StrucDefinition
    Sub AddDefinition(ByVal Definition As StrucDefinition, ByVal Refresh As Boolean)
    Sub UpdateDefinitionList()
    Sub CheckDefinitionListHasChanged()
    Function GetOutputHandlerOnly(Optional ByVal Current As StrucOutputHandler = Nothing) As StrucDefinition
End Interface

Public Interface IProgramControlling
    Sub Invoke(ByVal Method As SimpleDelegate)
End Interface
