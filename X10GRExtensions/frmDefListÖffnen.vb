' Lets the user pick a definition-list file (*.x10Rec) from the controller's settings folder, by
' mouse or remote, and opens it. Start registers the form as alternative remote handler, fills the
' list and shows the form. OK, Cancel and closing each call AutoRemoveAltController with the
' stored handle. Dateien and the list items share indices.
Imports X10GenericRemote
Imports X10Interfaces

Public Class frmDefListÖffnen
  Inherits System.Windows.Forms.Form
  Implements IAlternativeRemoteHandler
  Private DefCtrl As IDefinitionListControlling = clsGRExtensions.Host.GetAdvancedController
  Private Dateien() As IO.FileInfo
  ''' <summary>
  ''' Handle returned by AutoSetAltController; -1 means registration failed.
  ''' </summary>
  Private mMyRemote As Integer

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
        ' Items were added in Dateien's order, so the selected index picks the matching file.
        DefCtrl.OpenDefinitionList(Dateien(lstDefinitionLists.SelectedIndex).FullName)
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
        Close()
    End Sub

    Private Sub frmDefListÖffnen_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Also when the window's close box closes it.
        clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
    End Sub

    Public Function ButtonEvent(ByVal xRemoteID As Integer, ByVal xButton As X10GenericRemote.GRButtons, ByVal xButtonState As X10GenericRemote.ButtonState) As Boolean Implements X10GenericRemote.IAlternativeRemoteHandler.ButtonEvent
        ' Non-pressed states are not acted on and return the same value as unhandled buttons.
        If xButtonState <> X10GenericRemote.ButtonState.Pressed Then Return Not clsGenericRemote.DefinitionsAreAlwaysActive
        Select Case xButton
            Case GRButtons.ChDwn
                ' Keeps the selection within 0..Count-1; with 3 items at index 2, ChDwn does
                ' nothing.
                If lstDefinitionLists.SelectedIndex < (lstDefinitionLists.Items.Count - 1) Then
                    lstDefinitionLists.SelectedIndex += 1
                End If
            Case GRButtons.ChUp
                If lstDefinitionLists.SelectedIndex > 0 Then
                    lstDefinitionLists.SelectedIndex -= 1
                End If
            Case GRButtons.Enter, GRButtons.Transfer
                OK_Button.PerformClick()
                ' Runs after the OK click has opened the chosen list.
                DefCtrl.ActionAusführungAbbrechen()
            Case GRButtons.PWR, GRButtons.Mute, GRButtons.INFO
                Cancel_Button.PerformClick()
            Case Else
                Return Not clsGenericRemote.DefinitionsAreAlwaysActive
        End Select
        Return True
    End Function

    Sub Start()
        mMyRemote = clsGenericRemote.AutoSetAltController(Me)
        ' On -1 nothing was registered, so it returns without calling AutoRemoveAltController.
        If mMyRemote = -1 Then
            Info.Show(EnumInfowichtigkeit.Hinweis, "Zur Zeit nicht möglich")
            Exit Sub
        End If
        Dim dir As New IO.DirectoryInfo(DefCtrl.GetSettingsFolder)
        If Not dir.Exists Then
            Info.Show(EnumInfowichtigkeit.Fehler, "Konnte vorhandene DefListen nicht einlesen")
            clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
            Me.Close()
            Exit Sub
        End If
        Dateien = dir.GetFiles("*.x10Rec")
        ' With no matching files there is nothing to choose, so the handler is removed and the
        ' form closes.
        If Dateien.Length = 0 Then
            Info.Show(EnumInfowichtigkeit.Fehler, "Konnte vorhandene DefListen nicht einlesen")
            clsGenericRemote.AutoRemoveAltController(Me, mMyRemote)
            Me.Close()
            Exit Sub
        End If
        For Each f As IO.FileInfo In Dateien
            lstDefinitionLists.Items.Add(f.Name)
        Next
        ' The list is non-empty here, so OK always has a valid index into Dateien.
        lstDefinitionLists.SelectedIndex = 0
        Me.Show()
    End Sub

    Private Sub lstDefinitionLists_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDefinitionLists.DoubleClick
        ' A double-click takes the same path as OK.
        OK_Button.PerformClick()
    End Sub
End Class
