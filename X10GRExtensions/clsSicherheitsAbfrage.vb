' Asks for confirmation before a set of actions is run. CatchAddinfo stores the question text as
' AdditionalInformation; DoHandlingForActions keeps the actions in CurrentActions and shows that
' text through modExchange.GetMsgBox with Yes and No, and MyCallBack raises the actions only on
' Yes. Because the actions wait in one field until the answer arrives, a second call before the
' callback replaces the pending set.
Imports X10Interfaces

Public Class clsSicherheitsAbfrage
    Implements IOutputHandling

    Private Host As IHost
    Private CurrentActions As clsActionCollection

    ReadOnly Property HasOptionWindow() As Boolean Implements IOutputHandling.HasOptionWindow
        Get
            Return False
        End Get
    End Property

    Public Sub LoadPlugin(ByRef mHost As IHost) Implements IOutputHandling.LoadPlugin
        Host = mHost
    End Sub

    ReadOnly Property PluginID() As Integer Implements IOutputHandling.PluginID
        Get
            Return 223
        End Get
    End Property

    ReadOnly Property PluginName() As String Implements IOutputHandling.PluginName
        Get
            Return "GR Sicherheitsabfrage"
        End Get
    End Property

    ReadOnly Property [PluginType]() As EnumPluginType Implements IOutputHandling.PluginType
        Get
            Return EnumPluginType.Interaction
        End Get
    End Property

    Public Sub ShowOptions() Implements IOutputHandling.ShowOptions

    End Sub

    Public Sub UnloadPlugin() Implements IOutputHandling.UnloadPlugin
        Host = Nothing
    End Sub

    Public Function CatchAddinfo(ByRef TheOutputHandler As StrucOutputHandler, ByVal IsEdit As Boolean) As Boolean Implements IOutputHandling.CatchAddinfo
        ' When editing, the stored question is offered; otherwise a default question is prefilled.
        TheOutputHandler.AdditionalInformation = InputBox("Bitte geben Sie die Meldung ein, die beim Ausführen angezeigt werden soll", "Meldung", IIf(IsEdit, TheOutputHandler.AdditionalInformation, "Wollen Sie die gewählten Actions wirklich ausführen?"))
        ' An empty entry, which InputBox also returns on Cancel, rejects the configuration.
        If TheOutputHandler.AdditionalInformation = "" Then Return False
        Return True
    End Function

    Public Function DoHandlingForActions(ByRef ActionList As clsActionCollection, ByRef AdditionalInformation As String) As Boolean Implements IOutputHandling.DoHandlingForActions
        CurrentActions = ActionList
        modExchange.GetMsgBox(AdditionalInformation, "Sicherheitsabfrage", MessageBoxButtons.YesNo, MessageBoxIcon.Question, AddressOf MyCallBack)
        ' Returns before the answer is given; the actions run later from MyCallBack, if at all.
        Return True
    End Function

    Public Sub MyCallBack(ByVal Result As MsgBoxResult)
        If Result = MsgBoxResult.Yes Then
            Host.RaiseActionCollection(CurrentActions)
        End If
        ' Cleared after any answer so the same set is not raised again.
        CurrentActions = Nothing
    End Sub
End Class
