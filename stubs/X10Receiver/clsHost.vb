' Stand-in for the main program's host object: it implements the contract that the plug-ins call
' and the typed commands of the stand-in program.
Imports X10Interfaces
Imports X10GenericRemote
Imports System.Collections.ObjectModel

Public Class clsHost
    Implements IHost, IAdvancedControlling, IDefinitionListControlling, IDefinitionControlling, IProgramControlling

    Public ReadOnly AppPath As String
    Public ReadOnly Plugins As New List(Of IPlugin)
    Public ReadOnly Definitions As New Collection(Of StrucDefinition)
    Public Actions As New clsActionCollection
    Public Handler As StrucOutputHandler
    Public CurrentDefinitionList As String
    ''' <summary>The control on the UI thread through which other threads run code there.</summary>
    Public ReadOnly UI As New Control
    Private Cancelled As Boolean

    Public Sub New(ByVal ProgramFolder As String)
        AppPath = ProgramFolder
        UI.CreateControl()
        Dim handle As IntPtr = UI.Handle
    End Sub

    ''' <summary>Creates the remote plug-in and every public IPlugin class in Plugins/*.dll and loads them.</summary>
    Public Sub LoadPlugins()
        Plugins.Add(New clsGenericRemote)
        Dim folder As String = IO.Path.Combine(AppPath, "Plugins")
        If IO.Directory.Exists(folder) Then
            For Each file As String In IO.Directory.GetFiles(folder, "*.dll")
                For Each t As Type In Reflection.Assembly.LoadFrom(file).GetExportedTypes()
                    If t.IsClass AndAlso Not t.IsAbstract AndAlso GetType(IPlugin).IsAssignableFrom(t) Then
                        Plugins.Add(CType(Activator.CreateInstance(t), IPlugin))
                    End If
                Next
            Next
        End If
        For Each p As IPlugin In Plugins
            p.LoadPlugin(Me)
        Next
    End Sub

    Public Function FindPlugin(ByVal PluginID As Integer) As IPlugin
        Return Plugins.Find(Function(p) p.PluginID = PluginID)
    End Function

    ''' <summary>Carries out one typed command and prints its result.</summary>
    Public Sub Command(ByVal Line As String)
        Dim w() As String = Line.Trim().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If w.Length = 0 Then Return
        Try
            Select Case w(0).ToLowerInvariant()
                Case "plugins"
                    For Each p As IPlugin In Plugins
                        Console.WriteLine(p.PluginID & " " & p.PluginName & " (" & p.PluginType.ToString() & ")")
                    Next
                Case "actions"
                    Dim list() As String = CType(FindPlugin(CInt(w(1))), IOutput).GetActionList()
                    For i As Integer = 0 To list.Length - 1
                        Console.WriteLine(i & ": " & list(i))
                    Next
                Case "new"
                    Dim a As New StrucAction With {.PluginID = CInt(w(1)), .ActionID = CInt(w(2))}
                    If CType(FindPlugin(a.PluginID), IOutput).CatchAddinfo(a, False) Then
                        Actions.Add(a)
                        PrintAction(Actions.Count - 1)
                    Else
                        Console.WriteLine("abgelehnt")
                    End If
                Case "edit"
                    Dim a As StrucAction = Actions(CInt(w(1)))
                    If CType(FindPlugin(a.PluginID), IOutput).CatchAddinfo(a, True) Then
                        PrintAction(CInt(w(1)))
                    Else
                        Console.WriteLine("abgelehnt")
                    End If
                Case "run"
                    RaiseActionCollection(Actions)
                Case "clear"
                    Actions = New clsActionCollection
                Case "handler"
                    Dim h As New StrucOutputHandler With {.PluginID = CInt(w(1))}
                    If CType(FindPlugin(h.PluginID), IOutputHandling).CatchAddinfo(h, False) Then
                        Handler = h
                        Console.WriteLine("Ausgabehandler " & h.PluginID & ": " & h.AdditionalInformation)
                    Else
                        Console.WriteLine("abgelehnt")
                    End If
                Case "handle"
                    Console.WriteLine("Ergebnis: " & CType(FindPlugin(Handler.PluginID), IOutputHandling).DoHandlingForActions(Actions, Handler.AdditionalInformation))
                Case "options"
                    FindPlugin(CInt(w(1))).ShowOptions()
                Case "key"
                    Dim button As GRButtons = CType([Enum].Parse(GetType(GRButtons), w(2), True), GRButtons)
                    Dim state As ButtonState = If(w.Length > 3, CType([Enum].Parse(GetType(ButtonState), w(3), True), ButtonState), ButtonState.Pressed)
                    Console.WriteLine("Antwort: " & clsGenericRemote.ButtonPressed(CInt(w(1)), button, state))
                Case "number"
                    modExchange.GetNumber(w(1), "", Sub(n) Console.WriteLine("Nummer: " & n))
                Case "defs"
                    PrintDefinitions()
                Case "quit"
                    For Each p As IPlugin In Plugins
                        p.UnloadPlugin()
                    Next
                    Application.Exit()
                Case Else
                    Console.WriteLine("Unbekannter Befehl: " & w(0))
            End Select
        Catch ex As Exception
            Console.WriteLine("Fehler: " & ex.GetType().Name & ": " & ex.Message)
        End Try
    End Sub

    Private Sub PrintAction(ByVal Index As Integer)
        Console.WriteLine(Index & ": " & Actions(Index).Description & " | " & Actions(Index).AdditionalInformation)
    End Sub

    Private Sub PrintDefinitions()
        For i As Integer = 0 To Definitions.Count - 1
            Dim d As StrucDefinition = Definitions(i)
            Dim outputs As New List(Of String)
            For Each a As StrucAction In d.Output
                outputs.Add(a.Description)
            Next
            Console.WriteLine("Definition " & i & ": " & d.Input.Description & " ==> " & String.Join(", ", outputs) &
                              If(d.OutputHandler Is Nothing, "", " [Ausgabehandler " & d.OutputHandler.PluginID & "]"))
        Next
    End Sub

    ' IHost
    Public Function GetAdvancedController() As IAdvancedControlling Implements IHost.GetAdvancedController
        Return Me
    End Function

    Public Sub RaiseActionCollection(ByRef TheActions As clsActionCollection) Implements IHost.RaiseActionCollection
        Cancelled = False
        For Each a As StrucAction In TheActions.ToArray()
            If Cancelled Then Exit For
            ExecuteSingleAction(a)
        Next
    End Sub

    Public Sub ExecuteSingleAction(ByVal TheAction As StrucAction) Implements IHost.ExecuteSingleAction
        Console.WriteLine("Aktion: " & TheAction.Description)
        CType(FindPlugin(TheAction.PluginID), IOutput).ExecuteAction(TheAction.ActionID, TheAction.AdditionalInformation)
    End Sub

    ' IAdvancedControlling
    Public Function GetOutputPluginList() As OutputPluginCollection Implements IAdvancedControlling.GetOutputPluginList
        Dim list As New OutputPluginCollection
        For Each p As IPlugin In Plugins
            If TypeOf p Is IOutput Then list.Add(CType(p, IOutput))
        Next
        Return list
    End Function

    Public Function OpenPluginOptions(ByVal PluginID As Integer) As Boolean Implements IAdvancedControlling.OpenPluginOptions
        Dim p As IPlugin = FindPlugin(PluginID)
        If p Is Nothing Then Return False
        p.ShowOptions()
        Return True
    End Function

    Public Function PluginExists(ByVal PluginID As Integer) As Boolean Implements IAdvancedControlling.PluginExists
        Return FindPlugin(PluginID) IsNot Nothing
    End Function

    ' IDefinitionListControlling
    Public Function GetAppPath() As String Implements IDefinitionListControlling.GetAppPath
        Return AppPath
    End Function

    Public Function GetSettingsFolder() As String Implements IDefinitionListControlling.GetSettingsFolder
        Dim folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "X10Receiver.NET")
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function

    Public Sub OpenDefinitionList(ByVal FileName As String) Implements IDefinitionListControlling.OpenDefinitionList
        CurrentDefinitionList = FileName
        Console.WriteLine("Definitionsliste geöffnet: " & IO.Path.GetFileName(FileName))
    End Sub

    Public Sub ActionAusführungAbbrechen() Implements IDefinitionListControlling.ActionAusführungAbbrechen
        Cancelled = True
    End Sub

    ' IDefinitionControlling
    Public Function GetDefinitionList() As Collection(Of StrucDefinition) Implements IDefinitionControlling.GetDefinitionList
        Return Definitions
    End Function

    Public Function GetDefinition(ByVal Index As Integer) As StrucDefinition Implements IDefinitionControlling.GetDefinition
        Return Definitions(Index)
    End Function

    Public Sub AddDefinition(ByVal Definition As StrucDefinition, ByVal Refresh As Boolean) Implements IDefinitionControlling.AddDefinition
        Definitions.Add(Definition)
        PrintDefinitions()
    End Sub

    Public Sub UpdateDefinitionList() Implements IDefinitionControlling.UpdateDefinitionList
        PrintDefinitions()
    End Sub

    Public Sub CheckDefinitionListHasChanged() Implements IDefinitionControlling.CheckDefinitionListHasChanged
        PrintDefinitions()
    End Sub

    Public Function GetOutputHandlerOnly(Optional ByVal Current As StrucOutputHandler = Nothing) As StrucDefinition Implements IDefinitionControlling.GetOutputHandlerOnly
        Dim answer As String = InputBox("ID des Ausgabehandlers (leer: keiner)", "Ausgabehandler", If(Current Is Nothing, "", CStr(Current.PluginID)))
        If answer = "" Then Return New StrucDefinition
        Dim p As IOutputHandling = TryCast(FindPlugin(CInt(answer)), IOutputHandling)
        If p Is Nothing Then Return Nothing
        Dim h As StrucOutputHandler = If(Current IsNot Nothing AndAlso Current.PluginID = p.PluginID, Current, New StrucOutputHandler With {.PluginID = p.PluginID})
        If Not p.CatchAddinfo(h, h Is Current) Then Return Nothing
        Return New StrucDefinition With {.OutputHandler = h}
    End Function

    ' IProgramControlling
    Public Sub Invoke(ByVal Method As SimpleDelegate) Implements IProgramControlling.Invoke
        If UI.InvokeRequired Then UI.Invoke(Method) Else Method.Invoke()
    End Sub
End Class
