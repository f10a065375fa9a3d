' Shows a borderless, topmost on-screen menu of action descriptions, lets the user pick one with
' the keyboard or a remote, and then runs the picked action. clsOSMenu turns a stored color pair
' and an action list into a frmOSMenu. It passes EntryChosen as the result callback and Deact as
' the cancel callback. While open, the form registers itself as the alternative remote handler and
' moves the selection on arrow keys or remote buttons. On a choice or a cancel it calls the
' matching callback, unregisters itself and fades out, disposing itself when the fade ends.
Imports X10GenericRemote
Imports X10Interfaces

Public Class frmOSMenu
    Inherits System.Windows.Forms.Form
    Implements IAlternativeRemoteHandler

    ''' <summary>
    ''' Labels in the order given, so an index into this collection is the index passed to the
    ''' result callback.
    ''' </summary>
    Private Entries As New Collections.ObjectModel.Collection(Of System.Windows.Forms.Label)
    ''' <summary>
    ''' Index of the highlighted entry; it starts at 0, so the first entry is selected when the menu
    ''' opens.
    ''' </summary>
    Public SelInd As Integer
    Private HighlightColor As System.Drawing.Color
    ''' <summary>
    ''' Drives both fades: each tick changes Opacity by 0.05 every 20 ms, so a full fade takes about
    ''' 19 to 20 ticks, roughly 0.4 seconds.
    ''' </summary>
    Private WithEvents tmr As New System.Windows.Forms.Timer

    ''' <summary>
    ''' True while fading in, false while fading out; FadeIn and FadeOut set it before enabling the
    ''' timer.
    ''' </summary>
    Private FadeModeIn As Boolean
    Private Sub tmr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmr.Tick
        If FadeModeIn Then
            ' The highlight is painted only once the fade-in ends, so the first entry appears
            ' unhighlighted until the menu is fully opaque.
            If Me.Opacity >= 1 Then
                tmr.Enabled = False
                HoverSel()
            Else
                Me.Opacity += 0.05
            End If
        Else
            If Me.Opacity <= 0.01 Then
                tmr.Enabled = False
                ' Dispose ends the form's life, so a closed menu is never shown again; each
                ' opening builds a new frmOSMenu.
                Me.Hide()
                Me.Dispose()
            Else
                Me.Opacity -= 0.05
            End If
        End If
    End Sub

    Public Sub FadeIn()
        Me.Opacity = 0.05
        FadeModeIn = True
        tmr.Interval = 20
        Me.Show()
        tmr.Enabled = True
    End Sub

    Public Sub FadeOut()
        ' The menu has ended: a key pressed while it fades out chooses nothing more.
        RemoveHandler Me.KeyDown, AddressOf frmOSMenu_KeyDown
        tmr.Interval = 20
        FadeModeIn = False
        tmr.Enabled = True
    End Sub

    ''' <summary>
    ''' delResult receives the chosen index; delCancel is optional and may be Nothing.
    ''' </summary>
    Private delResult As Action(Of Integer)
    Private delCancel As SimpleDelegate
    ''' <summary>
    ''' Id returned by AutoSetAltController; -1 makes the constructor stop before building anything.
    ''' </summary>
    Private mRemoteID As Integer
    Public Sub CloseMe(ByVal Result As Integer)
        ' The callback runs before the remote handler is removed and before the fade starts.
        delResult.Invoke(Result)
        clsGenericRemote.AutoRemoveAltController(Me, mRemoteID)
        FadeOut()
    End Sub

    Public Sub CancelMe()
        If Not delCancel Is Nothing Then
            delCancel.Invoke()
        End If
        clsGenericRemote.AutoRemoveAltController(Me, mRemoteID)
        FadeOut()
    End Sub

    Public Sub New(ByVal EntryList() As String, ByVal xColor As System.Drawing.Color, ByVal xHighlightColor As System.Drawing.Color, ByVal xCallback As Action(Of Integer), ByVal xCancelCallback As SimpleDelegate)
        ' Registering first lets the form receive remote buttons; on -1 nothing is built or shown.
        mRemoteID = clsGenericRemote.AutoSetAltController(Me)

        If mRemoteID = -1 Then
            Exit Sub
        End If
        ' The background is the text color shifted by one in red, so it differs from the text
        ' color; it then becomes the TransparencyKey, leaving only the text and the highlighted
        ' label visible. For example, text (255, 0, 0) gives background (254, 0, 0) and text (10,
        ' 20, 30) gives (11, 20, 30).
        If xColor.R = 255 Then
            Me.BackColor = Drawing.Color.FromArgb(xColor.A, 254, xColor.G, xColor.B)
        Else
            Me.BackColor = Drawing.Color.FromArgb(xColor.A, xColor.R + 1, xColor.G, xColor.B)
        End If
        HighlightColor = xHighlightColor
        Me.TransparencyKey = Me.BackColor
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.ShowInTaskbar = False
        Me.TopMost = True

        Dim cWidth As Integer
        For Each cEntry As String In EntryList
            Dim newlabel As New System.Windows.Forms.Label
            With newlabel
                .AutoSize = True
                .ForeColor = xColor
                ' Labels share the form's background so they are transparent too until HoverSel
                ' paints one.
                .BackColor = Me.BackColor
                .Font = New Drawing.Font("Microsoft Sans Serif", 36, Drawing.FontStyle.Bold)
                .Text = cEntry
                .TextAlign = Drawing.ContentAlignment.MiddleCenter
                .Width = .PreferredWidth
                If .Width > cWidth Then
                    cWidth = .Width
                End If
                Me.Controls.Add(newlabel)
                Entries.Add(newlabel)
            End With
        Next
        ' The form is as wide as the widest label; each label is then centered horizontally in it.
        Me.Width = cWidth
        Me.StartPosition = Windows.Forms.FormStartPosition.CenterScreen
        ' Labels are stacked with 30 pixels between them, and the trailing gap is removed from the
        ' height. With two labels 55 high, tops are 0 and 85, cHeight ends at 170 and the form is
        ' 140 high.
        Dim cHeight As Integer = 0
        For Each cEntry As System.Windows.Forms.Label In Entries
            With cEntry
                .Top = cHeight
                .Left = (Me.Width - cEntry.Width) / 2
                .Visible = True
                cHeight += .Height + 30
            End With
        Next
        Me.Height = cHeight - 30
        Me.FadeIn()
        ' Puts the selected entry's top edge at the vertical middle of the screen, so the list
        ' slides past a fixed point as the selection moves. With a screen bottom of 1080 and an
        ' entry top of 85, the form's Top is 455.
        Me.Top = (System.Windows.Forms.Screen.FromControl(Me).Bounds.Bottom / 2 - Entries(SelInd).Top)
        delResult = xCallback
        delCancel = xCancelCallback
    End Sub

    Private Sub UnHoverSel()
        Entries(SelInd).BackColor = Me.BackColor
    End Sub

    Private Sub HoverSel()
        Entries(SelInd).BackColor = HighlightColor
    End Sub

    Public Sub SelNext()
        UnHoverSel()
        SelInd += 1
        ' Wraps around: moving past the last entry returns to the first, and SelPrev wraps from
        ' the first to the last.
        If SelInd > Entries.Count - 1 Then
            SelInd = 0
        End If
        HoverSel()
        Me.Top = (System.Windows.Forms.Screen.FromControl(Me).Bounds.Bottom / 2 - Entries(SelInd).Top)
    End Sub

    Public Sub SelPrev()
        UnHoverSel()
        SelInd -= 1
        If SelInd < 0 Then
            SelInd = Entries.Count - 1
        End If
        HoverSel()
        Me.Top = (System.Windows.Forms.Screen.FromControl(Me).Bounds.Bottom / 2 - Entries(SelInd).Top)
    End Sub

    Public Sub SetSelInd(ByVal NewInd As Integer)
        ' Indexes beyond the last entry leave the selection as it was, so a caller that then calls
        ' CloseMe chooses the current entry.
        If NewInd > Entries.Count - 1 Then
            Exit Sub
        End If
        UnHoverSel()
        SelInd = NewInd
        HoverSel()
        Me.Top = (System.Windows.Forms.Screen.FromControl(Me).Bounds.Bottom / 2 - Entries(SelInd).Top)
    End Sub

    Private Sub frmOSMenu_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Windows.Forms.Keys.Down, Windows.Forms.Keys.Right
                SelNext()
            Case Windows.Forms.Keys.Up, Windows.Forms.Keys.Left
                SelPrev()
            ' Digits 1 to 9 map to indexes 0 to 8, and 0 maps to index 9, the tenth entry.
            Case Windows.Forms.Keys.D0, Windows.Forms.Keys.NumPad0
                SetSelInd(9)
                CloseMe(SelInd)
            Case Windows.Forms.Keys.D1 To Windows.Forms.Keys.D9
                SetSelInd(e.KeyCode - Windows.Forms.Keys.D1)
                CloseMe(SelInd)
            Case Windows.Forms.Keys.NumPad1 To Windows.Forms.Keys.NumPad9
                SetSelInd(e.KeyCode - Windows.Forms.Keys.NumPad1)
                CloseMe(SelInd)
            Case Windows.Forms.Keys.Enter
                CloseMe(SelInd)
            Case Windows.Forms.Keys.Back
                CancelMe()
        End Select
    End Sub

    Public Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As GRButtons, ByVal xButtonState As X10GenericRemote.ButtonState) As Boolean Implements IAlternativeRemoteHandler.ButtonEvent
        ' Held buttons are not acted on; for them, as for unmapped buttons, the return value
        ' follows DefinitionsAreAlwaysActive, while handled buttons return True.
        If xButtonState = X10GenericRemote.ButtonState.Repeated Then
            Return Not clsGenericRemote.DefinitionsAreAlwaysActive
        End If
        Select Case xButton
            Case GRButtons.Enter, GRButtons.DISHSlash_Maximize_Ein_Aus ' Auswählen
                CloseMe(SelInd)
            Case GRButtons.Clear, GRButtons.Exit_Con, GRButtons.Red_Minimize_Über
                CancelMe()
            ' VolUp and Up move to the next entry, lower in the list; VolDn and Down move back.
            Case GRButtons.VolUp, GRButtons.Up
                SelNext()
            Case GRButtons.VolDn, GRButtons.Down
                SelPrev()
            Case GRButtons.Num0
                SetSelInd(9)
                CloseMe(SelInd)
            Case Else
                ' GetNumberFromButton yields -1 for buttons that are not digits; digit N selects
                ' index N - 1, so 1 picks the first entry.
                Dim ButtonNumber As Integer = modExtraFunctions.GetNumberFromButton(xButton)
                If ButtonNumber <> -1 Then
                    SetSelInd(ButtonNumber - 1)
                    CloseMe(SelInd)
                Else
                    Return Not clsGenericRemote.DefinitionsAreAlwaysActive
                End If
        End Select
        Return True
    End Function


End Class

Public Class clsOSMenu : Implements IOutputHandling
    ''' <summary>
    ''' Actions of the menu currently open; set when the menu opens and cleared when an entry is
    ''' chosen or the menu is cancelled.
    ''' </summary>
    Private TheActions As clsActionCollection
    Private MyHost As IHost

    ''' <summary>
    ''' Asks for two colors and stores them as their ARGB integers joined by "&amp;", text color
    ''' first; opaque blue then opaque yellow is stored as "-16776961&amp;-256". Cancelling either
    ''' dialog returns False.
    ''' </summary>
    Public Function CatchAddinfo(ByRef TheOutputHandler As StrucOutputHandler, ByVal IsEdit As Boolean) As Boolean Implements IOutputHandling.CatchAddinfo
        System.Windows.Forms.MessageBox.Show("Bitte wählen Sie im ersten Dialog die Schriftfarbe und im zweiten die Farbe eines hervorgehobenen Elements.")
        Dim cdialog As New System.Windows.Forms.ColorDialog
        If cdialog.ShowDialog <> Windows.Forms.DialogResult.OK Then
            Return False
        End If
        TheOutputHandler.AdditionalInformation = cdialog.Color.ToArgb()
        If cdialog.ShowDialog <> Windows.Forms.DialogResult.OK Then
            Return False
        End If
        TheOutputHandler.AdditionalInformation &= "&" & cdialog.Color.ToArgb()
        Return True
    End Function

    Public Function DoHandlingForActions(ByRef ActionList As clsActionCollection, ByRef AdditionalInformation As String) As Boolean Implements IOutputHandling.DoHandlingForActions
        ' A menu already tracked is dropped first, so EntryChosen uses only the latest action
        ' list.
        If Not TheActions Is Nothing Then
            Me.Deact()
        End If
        Dim EntryList(ActionList.Count - 1) As String
        For i As Integer = 0 To ActionList.Count - 1
            EntryList(i) = ActionList(i).Description
        Next
        TheActions = ActionList
        ' Splits the stored color pair at "&"; each half is converted to an Integer and read as
        ' ARGB, the first for text and the second for the highlight. ARGB values contain only "-"
        ' and digits, so the first "&" is the separator.
        Dim SepPos As Integer = AdditionalInformation.IndexOf("&")
        ' The form is not kept; it shows itself from its constructor and disposes itself after
        ' fading out.
        Dim TheMenu As New frmOSMenu(EntryList, System.Drawing.Color.FromArgb(AdditionalInformation.Substring(0, SepPos)), System.Drawing.Color.FromArgb(AdditionalInformation.Substring(SepPos + 1)), AddressOf Me.EntryChosen, AddressOf Deact)
        Return True
    End Function

    Public ReadOnly Property HasOptionWindow() As Boolean Implements IOutputHandling.HasOptionWindow
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property PluginID() As Integer Implements IOutputHandling.PluginID
        Get
            Return 222
        End Get
    End Property

    Public ReadOnly Property PluginName() As String Implements IOutputHandling.PluginName
        Get
            Return "GenericRemote - OnScreen Menu"
        End Get
    End Property

    Public ReadOnly Property PluginType() As EnumPluginType Implements IOutputHandling.PluginType
        Get
            Return EnumPluginType.IOutputHandler
        End Get
    End Property

    Public Sub LoadPlugin(ByRef mHost As IHost) Implements IOutputHandling.LoadPlugin
        MyHost = mHost
    End Sub

    Public Sub ShowOptions() Implements IOutputHandling.ShowOptions

    End Sub

    Public Sub UnloadPlugin() Implements IOutputHandling.UnloadPlugin
        MyHost = Nothing
    End Sub

    Public Sub EntryChosen(ByVal Index As Integer)
        ' Reads the action before clearing the list, then runs it through the host.
        Dim ThisAction As StrucAction = TheActions(Index)
        TheActions = Nothing
        MyHost.ExecuteSingleAction(ThisAction)
    End Sub

    Public Sub Deact()
        TheActions = Nothing
    End Sub
End Class
