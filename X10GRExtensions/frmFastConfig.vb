#Region "Imports"
Imports X10GenericRemote
Imports X10Interfaces
#End Region

Public Class frmFastConfig
    Implements IAlternativeRemoteHandler

#Region "Private fields"
    Private TheAdvancedController As IAdvancedControlling
    Private OutputPlugins As OutputPluginCollection
    Private PluginIDs() As Integer
    Private ActPluginIndex As Integer
    Private ActPluginID As Integer
    Private ActActionID As Integer
    Private ActActions() As String
    Private ActPluginName As String
    Private Unloading As Boolean
    Private First As Boolean = True
    Private OutHandlerToUse As StrucOutputHandler = Nothing
#End Region

#Region "Public properties"
    ''' <summary>
    ''' Is called when the OK Button clicked
    ''' </summary>
    ''' <remarks>Unloads the form</remarks>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        UnloadMe()
    End Sub

    ''' <summary>
    ''' Called when user tries to close the form (e.g. X in Title window)
    ''' </summary>
    ''' <remarks>Does not close the form, just raises the client button</remarks>
    Private Sub frmFastConfig_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Every close is routed through UnloadMe so the alternative controller is always removed.
        ' UnloadMe sets Unloading before calling Close, so that second pass is let through.
        If Unloading = False Then
            e.Cancel = True 'Cancel this unload-call
            UnloadMe()
        End If
    End Sub

    ''' <summary>
    ''' Only for internal usage
    ''' </summary>
    Private Sub frmFastConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If clsGenericRemote.SetAltController(Me) = False Then
            MessageBox.Show("Zur Zeit nicht möglich!")
            Me.Close()
            Exit Sub
        End If
        LoadAdvancedControlling()
        GoToFirst()
    End Sub
#End Region

#Region "Service routines"
    ''' <summary>
    ''' Skips to the next action
    ''' </summary>
    ''' <remarks>Sets label up number++</remarks>
    Private Sub SkipToNextAktion()
        ActActionID += 1
        ' Past the last action of a plugin, the wizard moves on to action 0 of the next plugin.
        If ActActionID > ActActions.GetUpperBound(0) Then
            SkipToNextPlugin()
            Exit Sub
        End If
        lblAct.Text = ActPluginName & "/" & ActActions(ActActionID)
    End Sub

    ''' <summary>
    ''' Skips to the next plugin
    ''' </summary>
    ''' <remarks>Sets label to the next available plugin</remarks>
    Private Sub SkipToNextPlugin()
        ActPluginIndex += 1
        ' After the last plugin the dialog closes itself.
        If ActPluginIndex > PluginIDs.GetUpperBound(0) Then
            MessageBox.Show("Alle Actions erfolgreich definiert.")
            UnloadMe()
            Exit Sub
        End If
        ActPluginID = PluginIDs(ActPluginIndex)
        ActPluginName = OutputPlugins.Item(ActPluginID).PluginName
        ActActions = OutputPlugins.Item(ActPluginID).GetActionList()
        ActActionID = 0
        ' Each plugin reached here must return at least one action, or index 0 throws.
        lblAct.Text = ActPluginName & "/" & ActActions(ActActionID)
    End Sub

    ''' <summary>
    ''' Initializes the dialog
    ''' </summary>
    ''' <remarks>Sets up plugin and actionlists</remarks>
    Private Sub GoToFirst()
        ActPluginIndex = 0
        ' With no output plugin there is nothing to define, and the dialog closes at once.
        If PluginIDs.Length = 0 Then
            UnloadMe()
            Exit Sub
        End If
        ActPluginID = PluginIDs(0)
        ActPluginName = OutputPlugins.Item(ActPluginID).PluginName
        ActActions = OutputPlugins.Item(ActPluginID).GetActionList()
        ActActionID = 0
        ' Needs a non-empty action list from the first plugin.
        lblAct.Text = ActPluginName & "/" & ActActions(0)
    End Sub

    ''' <summary>
    ''' Loads and configures the advanced controller
    ''' </summary>
    Private Sub LoadAdvancedControlling()
        TheAdvancedController = clsGRExtensions.Host.GetAdvancedController()
        OutputPlugins = TheAdvancedController.GetOutputPluginList
        ' One slot per plugin, for example Count 3 gives indices 0 to 2. With no plugins the array
        ' is empty.
        ReDim PluginIDs(OutputPlugins.Count - 1)
        Dim Index As Integer
        For Each PI As X10Interfaces.IOutput In OutputPlugins
            PluginIDs(Index) = PI.PluginID
            Index += 1
        Next
    End Sub

    ''' <summary>
    ''' Is called when the Skip Button was clicked
    ''' </summary>
    ''' <param name="sender">win32-stuff</param>
    ''' <param name="e">win32-stuff</param>
    ''' <remarks>Skips the current action and goes to the next one</remarks>
    Private Sub cmdSkip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSkip.Click
        SkipToNextAktion()
    End Sub

    ''' <summary>
    ''' Is called when the Skip plugin button is clicked
    ''' </summary>
    ''' <param name="sender">win32-stuff</param>
    ''' <param name="e">win32-stuff</param>
    ''' <remarks>Skips to the next plugin</remarks>
    Private Sub cmdSkipPlugin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSkipPlugin.Click
        SkipToNextPlugin()
    End Sub

    ''' <summary>
    ''' Unloads this Window
    ''' </summary>
    Private Sub UnloadMe()
        ' This must be set before Close, or FormClosing would cancel again and call UnloadMe once
        ' more.
        Unloading = True
        TheAdvancedController = Nothing
        OutputPlugins = Nothing
        clsGenericRemote.RemoveAltController(Me)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Is clled ehen back button was clicked
    ''' </summary>
    ''' <param name="sender">win32-stuff</param>
    ''' <param name="e">win32-stuff</param>
    ''' <remarks>Goes to the previous action</remarks>
    Private Sub cmdZurück_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZurück.Click
        ' Back only moves within the current plugin and stops at its first action.
        If ActActionID <= 0 Then Exit Sub
        ActActionID -= 1
        lblAct.Text = ActPluginName & "/" & ActActions(ActActionID)
    End Sub
#End Region

#Region "Handler for incoming events"
    ''' <summary>
    ''' Is raised when a remote button was clicked
    ''' </summary>
    ''' <param name="xRemoteID">The remote, where the button came from</param>
    ''' <param name="xButton">The button which was clicked</param>
    ''' <param name="xButtonState">The button-state</param>
    ''' <returns>True for success</returns>
    ''' <remarks>Adds the definition in the advanced controller and goes to the next action</remarks>
    Public Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As GRButtons, ByVal xButtonState As ButtonState) As Boolean Implements IAlternativeRemoteHandler.ButtonEvent
        ' Only button-down presses create bindings. Hold and release events are ignored here, and
        ' the chosen state comes from the option buttons instead.
        If xButtonState <> ButtonState.bDown Then Exit Function
        ' The first button-down after the dialog opens is swallowed and binds nothing. First is
        ' never set back, so this happens once per form instance.
        If First = True Then
            First = False
            Exit Function
        End If
        Dim tmpDefinition As New StrucDefinition
        Dim tmpAction As New StrucAction

        ' The same handler is reused for every binding until it is changed.
        tmpDefinition.OutputHandler = OutHandlerToUse
        tmpDefinition.Input = New StrucEvent
        With tmpDefinition.Input
            .PluginID = 29 'Generic Remote Input plugin
            ' Mapping of option to EventID: Drücken=0, Halten=1, Loslassen=2, Drücken+Halten=3,
            ' Drücken+Loslassen=4. The first checked option wins.
            Select Case True
                Case optDrücken.Checked
                    .EventID = 0
                Case optHalten.Checked
                    .EventID = 1
                Case optLoslassen.Checked
                    .EventID = 2
                Case optDrückenHalten.Checked
                    .EventID = 3
                Case optDrückenLoslassen.Checked
                    .EventID = 4
            End Select
            ' When the box is checked, remote ID 0 is passed in place of the sending remote.
            clsGenericRemote.SetEventProperties(tmpDefinition.Input, If(chkForAllFBs.Checked, 0, xRemoteID), xButton)
        End With
        With tmpAction
            .ActionID = ActActionID
            .PluginID = ActPluginID
            ' If the plugin declines the extra info, nothing is added and the wizard stays on the
            ' same action.
            If OutputPlugins.Item(ActPluginID).CatchAddinfo(tmpAction, False) = False Then Exit Function
        End With
        tmpDefinition.Output = New clsActionCollection
        tmpDefinition.Output.Add(tmpAction)
        CType(clsGRExtensions.Host.GetAdvancedController, IDefinitionControlling).AddDefinition(tmpDefinition, True)
        SkipToNextAktion()
        Return True
    End Function

    ''' <summary>
    ''' Is called when the OutHandler button is clicked
    ''' </summary>
    ''' <param name="sender">win32-stuff</param>
    ''' <param name="e">win32-stuff</param>
    ''' <remarks>Gets an outputhandler or an information wich outputhandler is used at the time</remarks>
    Private Sub cmdOutHandler_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOutHandler.Click
        Dim tmpDefinition As StrucDefinition
        If OutHandlerToUse Is Nothing Then
            tmpDefinition = CType(clsGRExtensions.Host.GetAdvancedController, IDefinitionControlling).GetOutputHandlerOnly
        Else
            tmpDefinition = CType(clsGRExtensions.Host.GetAdvancedController, IDefinitionControlling).GetOutputHandlerOnly(OutHandlerToUse.Clone())
        End If
        ' A Nothing result leaves the stored handler and the button text unchanged.
        If tmpDefinition IsNot Nothing Then
            If tmpDefinition.OutputHandler Is Nothing Then
                cmdOutHandler.Text = "Outputhandler einstellen (keiner eingestellt)"
            Else
                cmdOutHandler.Text = "Outputhandler einstellen (aktuell: ID" & tmpDefinition.OutputHandler.PluginID & ")"
            End If
            ' This may store Nothing, which clears the handler for later bindings.
            OutHandlerToUse = tmpDefinition.OutputHandler
        End If
    End Sub
#End Region

End Class
