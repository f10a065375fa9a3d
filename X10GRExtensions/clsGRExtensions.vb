' Supplies the host with three actions and carries them out: opening a definition list through a
' form, choosing one of the settings folder's .x10Rec files from an on-screen menu, or starting
' the SMS keyboard. LoadPlugin must run first, because the menu and OpenDefList both reach the
' settings folder and controller through the shared Host, which UnloadPlugin clears again.
' CatchAddinfo sets the description when an action is configured, taking it from GetActionList by
' index, except for action 2, where a yes/no question decides both AdditionalInformation and the
' description. ExecuteAction later reads that same AdditionalInformation string back.
Imports X10Interfaces
Imports System.IO

Public Class clsGRExtensions
    Implements IOutput
    ''' <summary>
    ''' Shared, so OpenDefList, called back from the menu, and other classes of the assembly use the
    ''' same host.
    ''' </summary>
    Friend Shared Host As IHost

    Public Function CatchAddinfo(ByRef TheAction As StrucAction, ByVal IsEdit As Boolean) As Boolean Implements IOutput.CatchAddinfo
        ' Only action 2 stores a setting; "1" tells ExecuteAction to switch the keyboard off again
        ' on Enter/OK.
        If TheAction.ActionID = 2 Then
            If MessageBox.Show("Soll die SMSTastatur beim Drücken von Enter/OK wieder deaktiviert werden? Ansonsten wird sie mit der Power-Taste deaktiviert und Enter springt in die nächste Zeile.", "AutoDeakvieren?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                TheAction.AdditionalInformation = "1"
                TheAction.Description = "SMSTastatur mit Autodeaktivieren"
            Else
                TheAction.AdditionalInformation = "0"
                TheAction.Description = "SMSTastatur aktivieren"
            End If
            Return True
        End If
        ' ActionID indexes GetActionList directly, e.g. ID 1 gives the OSMenu text; an ID above 2
        ' raises IndexOutOfRangeException.
        TheAction.Description = GetActionList()(TheAction.ActionID)
        Return True
    End Function

    Public Sub ExecuteAction(ByRef ActionID As Integer, ByRef AdditionalInformation As String) Implements IOutput.ExecuteAction
        Select Case ActionID
            Case 0
                Dim Form As New frmDefListÖffnen
                Form.Start()
            Case 1
                Dim defs As String() = Directory.GetFiles(CType(Host.GetAdvancedController, IDefinitionListControlling).GetSettingsFolder(), "*.x10Rec")
                If defs.Length = 0 Then
                    Info.Show(EnumInfowichtigkeit.Normal, "Keine Definitionslisten vorhanden")
                    Exit Sub
                End If
                ' The menu shows bare file names only; the picked position comes back to
                ' OpenDefList, which maps it to a path by listing the folder again.
                Dim Names(defs.Length - 1) As String
                For i As Integer = 0 To defs.Length - 1
                    Names(i) = Path.GetFileName(defs(i))
                Next
                ' The menu is given OpenDefList as callback, which receives the index of the
                ' chosen entry.
                Dim xForm As New frmOSMenu(Names, Color.Green, Color.LightGreen, AddressOf OpenDefList, Nothing)
            Case 2
                ' True only for the exact string "1" that CatchAddinfo stores.
                Dim Tastatur As New clsSMSTastatur(AdditionalInformation = "1")
                Tastatur.Start()
        End Select
    End Sub

    Public Sub OpenDefList(ByVal Index As Integer)
        Dim defs As String() = Directory.GetFiles(CType(Host.GetAdvancedController, IDefinitionListControlling).GetSettingsFolder(), "*.x10Rec")
        ' The folder is read again at selection time; an index beyond the current file count is
        ' ignored.
        If Index >= defs.Length Then Exit Sub
        CType(Host.GetAdvancedController, IDefinitionListControlling).OpenDefinitionList(defs(Index))
    End Sub


    Public Function GetActionList() As String() Implements IOutput.GetActionList
        ' Array positions are the action IDs 0 to 2 used by ExecuteAction and CatchAddinfo.
        Dim retList(2) As String
        retList(0) = "Andere Definitionsliste öffnen (Fenster)"
        retList(1) = "Andere Definitionsliste öffnen (OSMenu)"
        retList(2) = "SMSTastatur aktivieren"
        Return retList
    End Function

    ReadOnly Property HasOptionWindow() As Boolean Implements IOutput.HasOptionWindow
        Get
            Return True
        End Get
    End Property

    Public Sub LoadPlugin(ByRef mHost As IHost) Implements IOutput.LoadPlugin
        Host = mHost
    End Sub

    ReadOnly Property PluginID() As Integer Implements IOutput.PluginID
        Get
            Return 73
        End Get
    End Property

    ReadOnly Property PluginName() As String Implements IOutput.PluginName
        Get
            Return "GRExtensions"
        End Get
    End Property

    ReadOnly Property [PluginType]() As EnumPluginType Implements IOutput.PluginType
        Get
            Return EnumPluginType.Interpreter 'The type of the plugin (Interpreter)
        End Get
    End Property

    Public Sub ShowOptions() Implements IOutput.ShowOptions
        Dim myForm As New frmOptions
        myForm.Show()
    End Sub

    Public Sub UnloadPlugin() Implements IOutput.UnloadPlugin
        Host = Nothing
    End Sub
End Class
