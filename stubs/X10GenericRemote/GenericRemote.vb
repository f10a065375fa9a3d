' Stand-in for the remote-control input plug-in (plug-in 29), a device that is not here. It knows
' remotes 1 and 2; a button press comes in through ButtonPressed and goes to the handler that holds
' the sending remote.
Imports X10Interfaces

''' <summary>
''' Routes button presses to IAlternativeRemoteHandler objects kept per remote ID in the shared
''' Handlers dictionary. ButtonPressed records the sender in LastRemote and returns the handler's
''' answer, or False when no handler holds that remote. AutoSetAltController claims the last-pressed
''' remote if it is in LoadedRemotes, else remote 1, and returns -1 if that remote is already held;
''' SetAltController claims every remote in LoadedRemotes, but only while no remote is held; removal
''' drops an entry only when the same handler object holds it. Events carry their remote and button
''' as "remote;button" text, written by SetEventProperties and read back by GetButtonAndRemoteID.
''' </summary>
Public Enum GRButtons
    Number0
    Number1
    Number2
    Number3
    Number4
    Number5
    Number6
    Number7
    Number8
    Number9
    OK
    Enter
    Delete
    Clear
    Info
    Up
    Down
    Left
    Right
    ChUp
    ChDwn
    VolUp
    VolDn
    Mute
    PWR
    Play
    Rewind
    RewindStill
    Transfer
    Beamer
    Ced
    Links
    Rechts
    Bild_runter
    Bild_up_wiederholen_USB
    Gain_HD_Bildschirm
    Gain_LCD_Bildschirm
    Power_SelectTV
    Power_SelectDVD
    DISHSlash_Maximize_Ein_Aus
    Exit_Con
    Red_Minimize_Über
    DoubleSkipPlus
    Timeshift
    Pvr
    Text_4
    Slide_show
    Tv_Radio
    Tv_Video_7
    Zielfernbedienung
    Zielfernbedienung2
    Zielfernbedienung3
    Zielfernbedienung4
    Zielfernbedienung6
    Zielfernbedienung9
    Num0 = Number0
End Enum

''' <summary>A press is one event, read under four names.</summary>
Public Enum ButtonState
    Key_Down
    Pressed = Key_Down
    bDown = Key_Down
    Down = Key_Down
    WaitHold
    Repeated
End Enum

Public Interface IAlternativeRemoteHandler
    Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As GRButtons, ByVal xButtonState As ButtonState) As Boolean
End Interface

Public Structure StrucKey
    Public Button As GRButtons
    Public RemoteID As Integer
End Structure

Public Module modExtraFunctions
    ''' <summary>Number0 to Number9 give 0 to 9, every other button -1.</summary>
    Public Function GetNumberFromButton(ByVal Button As GRButtons) As Integer
        If Button >= GRButtons.Number0 AndAlso Button <= GRButtons.Number9 Then Return Button - GRButtons.Number0
        Return -1
    End Function
End Module

Public Class clsGenericRemote
    Implements IPlugin

    Public Shared TheHost As IHost
    Public Shared DefinitionsAreAlwaysActive As Boolean
    Public Shared LoadedRemotes As New Dictionary(Of Integer, String) From {{1, "Fernbedienung 1"}, {2, "Fernbedienung 2"}}
    Public Shared NeededEvents As New List(Of Integer)
    Private Shared Handlers As New Dictionary(Of Integer, IAlternativeRemoteHandler)
    Private Shared LastRemote As Integer = 1

    ''' <summary>The device side: a press of Button on remote RemoteID, answered by the handler that holds that remote.</summary>
    Public Shared Function ButtonPressed(ByVal RemoteID As Integer, ByVal Button As GRButtons, ByVal State As ButtonState) As Boolean
        LastRemote = RemoteID
        Dim handler As IAlternativeRemoteHandler = Nothing
        If Not Handlers.TryGetValue(RemoteID, handler) Then Return False
        Return handler.ButtonEvent(RemoteID, Button, State)
    End Function

    Public Shared Function AutoSetAltController(ByVal Handler As IAlternativeRemoteHandler) As Integer
        Dim id As Integer = If(LoadedRemotes.ContainsKey(LastRemote), LastRemote, 1)
        If Handlers.ContainsKey(id) Then Return -1
        Handlers(id) = Handler
        Return id
    End Function

    Public Shared Sub AutoRemoveAltController(ByVal Handler As IAlternativeRemoteHandler, ByVal RemoteID As Integer)
        If Handlers.ContainsKey(RemoteID) AndAlso Handlers(RemoteID) Is Handler Then Handlers.Remove(RemoteID)
    End Sub

    Public Shared Function SetAltController(ByVal Handler As IAlternativeRemoteHandler) As Boolean
        If Handlers.Count > 0 Then Return False
        For Each id As Integer In LoadedRemotes.Keys
            Handlers(id) = Handler
        Next
        Return True
    End Function

    Public Shared Sub RemoveAltController(ByVal Handler As IAlternativeRemoteHandler)
        For Each id As Integer In LoadedRemotes.Keys
            AutoRemoveAltController(Handler, id)
        Next
    End Sub

    ''' <summary>Reads the remote and button that SetEventProperties stored as "remote;button".</summary>
    Public Shared Function GetButtonAndRemoteID(ByVal TheEvent As StrucEvent) As StrucKey
        Dim parts() As String = TheEvent.AdditionalInformation.Split(";"c)
        Return New StrucKey With {.RemoteID = CInt(parts(0)), .Button = CType(CInt(parts(1)), GRButtons)}
    End Function

    Public Shared Sub SetEventProperties(ByVal TheEvent As StrucEvent, ByVal RemoteID As Integer, ByVal Button As GRButtons)
        TheEvent.AdditionalInformation = RemoteID & ";" & CInt(Button)
        TheEvent.Description = If(RemoteID = 0, "Alle Fernbedienungen", LoadedRemotes(RemoteID)) & ": " & Button.ToString() & " (" & TheEvent.EventID & ")"
    End Sub

    Public Shared Sub SetEventNeeded(ByVal EventID As Integer)
        If Not NeededEvents.Contains(EventID) Then NeededEvents.Add(EventID)
    End Sub

    Public ReadOnly Property PluginID() As Integer Implements IPlugin.PluginID
        Get
            Return 29
        End Get
    End Property

    Public ReadOnly Property PluginName() As String Implements IPlugin.PluginName
        Get
            Return "GenericRemote"
        End Get
    End Property

    Public ReadOnly Property PluginType() As EnumPluginType Implements IPlugin.PluginType
        Get
            Return EnumPluginType.InputPlugin
        End Get
    End Property

    Public ReadOnly Property HasOptionWindow() As Boolean Implements IPlugin.HasOptionWindow
        Get
            Return False
        End Get
    End Property

    Public Sub ShowOptions() Implements IPlugin.ShowOptions
    End Sub

    Public Sub LoadPlugin(ByRef mHost As IHost) Implements IPlugin.LoadPlugin
        TheHost = mHost
    End Sub

    Public Sub UnloadPlugin() Implements IPlugin.UnloadPlugin
        TheHost = Nothing
    End Sub
End Class

''' <summary>Asks for a target remote: "Alle Fernbedienungen" (0) or one loaded remote.</summary>
Public Class dlgChooseRemote
    Inherits Form

    Public WithEvents lstRemotes As New ListBox With {.Dock = DockStyle.Fill}
    Private ReadOnly IDs As New List(Of Integer)

    Public Sub New()
        Text = "Fernbedienung wählen"
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Dim cancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}
        Controls.AddRange(New Control() {lstRemotes, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
        IDs.Add(0)
        lstRemotes.Items.Add("Alle Fernbedienungen")
        For Each remote As KeyValuePair(Of Integer, String) In clsGenericRemote.LoadedRemotes
            IDs.Add(remote.Key)
            lstRemotes.Items.Add(remote.Value)
        Next
        lstRemotes.SelectedIndex = 0
    End Sub

    ''' <summary>The chosen remote's ID, or -1 on cancel.</summary>
    Public Function GetRemoteID() As Integer
        If ShowDialog() <> DialogResult.OK OrElse lstRemotes.SelectedIndex < 0 Then Return -1
        Return IDs(lstRemotes.SelectedIndex)
    End Function
End Class
