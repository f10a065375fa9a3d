' Lets the user pick definitions whose input has plugin ID 29 and move them to another target
' remote in one step. On load, the host's definition list is read, and each matching definition is
' added to the checked list together with its position in that list. The target is chosen through
' dlgChooseRemote, where 0 stands for all remotes. OK rewrites the input of each checked
' definition to the target remote while keeping its button, then has the host refresh and check
' its definition list.
Imports X10Interfaces
Imports X10GenericRemote

Public Class frmDefinitionTransformer
    ''' <summary>
    ''' Target remote used by OK; 0 means all remotes and is also the value when no choice has been
    ''' made.
    ''' </summary>
    Private ZielFernbedienung As Integer = 0


    Private Sub cmdZielfernbedienung_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdZielfernbedienung.Click
        Dim frmChooseRemote As New dlgChooseRemote()
        Dim mTMPGerät As Integer = frmChooseRemote.GetRemoteID()
        ' -1 from the dialog means nothing was chosen, so the previous target stays.
        If mTMPGerät = -1 Then Exit Sub
        '' Gerät wurde gewählt...
        ZielFernbedienung = mTMPGerät
        If ZielFernbedienung = 0 Then
            lblFB.Text = "Alle Fernbedienungen"
        Else
            lblFB.Text = clsGenericRemote.LoadedRemotes(ZielFernbedienung).ToString
        End If
    End Sub

    Private Sub frmDefinitionTransformer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim mDefinitions As System.Collections.ObjectModel.Collection(Of StrucDefinition) = CType(clsGRExtensions.Host.GetAdvancedController(), IDefinitionControlling).GetDefinitionList()
        Dim mDefinition As StrucDefinition
        For mCount As Integer = 0 To mDefinitions.Count - 1
            mDefinition = mDefinitions(mCount)
            If mDefinition.Input.PluginID = 29 Then
                ' The label reads Output(0) whenever there is at most one output, so each listed
                ' definition needs at least one. mCount is stored so OK can fetch the same
                ' definition by position.
                lstDefinitions.Items.Add(New DefInList(mDefinition.Input.Description & " ==> " & If(mDefinition.Output.Count > 1, "Mehrere Aktionen", mDefinition.Output(0).Description), mCount))
            End If
        Next
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

    Private Sub cmdNone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNone.Click
        Dim mCheckedIndex As Integer
        For Each mCheckedIndex In lstDefinitions.CheckedIndices
            lstDefinitions.SetItemChecked(mCheckedIndex, False)
        Next
    End Sub

    Private Sub cmdAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAll.Click
        For mCount As Integer = 0 To lstDefinitions.Items.Count - 1
            lstDefinitions.SetItemChecked(mCount, True)
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim mCheckedIndex As Integer
        Dim mIndex As Integer
        Dim mDefinition As StrucDefinition
        Dim myButtonAndRemoteID As StrucKey
        ' A copy of the checked indexes: the loop unchecks each entry it has moved.
        For Each mCheckedIndex In lstDefinitions.CheckedIndices.Cast(Of Integer)().ToArray()
            mIndex = CType(lstDefinitions.Items(mCheckedIndex), DefInList).Index
            mDefinition = CType(clsGRExtensions.Host.GetAdvancedController(), IDefinitionControlling).GetDefinition(mIndex)
            myButtonAndRemoteID = clsGenericRemote.GetButtonAndRemoteID(mDefinition.Input)
            ' Only the remote changes: the button read from the current input is written back
            ' together with the new target.
            clsGenericRemote.SetEventProperties(mDefinition.Input, ZielFernbedienung, myButtonAndRemoteID.Button)
            CType(lstDefinitions.Items(mCheckedIndex), DefInList).Desc = mDefinition.Input.Description & " ==> " & If(mDefinition.Output.Count > 1, "Mehrere Aktionen", mDefinition.Output(0).Description)
            clsGenericRemote.SetEventNeeded(mDefinition.Input.EventID)
            lstDefinitions.SetItemChecked(mCheckedIndex, False)
        Next
        ' The host list is refreshed once after all checked entries have been changed, not once
        ' per entry.
        CType(clsGRExtensions.Host.GetAdvancedController(), IDefinitionControlling).UpdateDefinitionList()
        CType(clsGRExtensions.Host.GetAdvancedController(), IDefinitionControlling).CheckDefinitionListHasChanged()
    End Sub

    ''' <summary>
    ''' List entry: ToString returns Desc, so the checked list shows the description, and Index
    ''' holds the position in the host's definition list that GetDefinition expects.
    ''' </summary>
    Private Class DefInList
        Public Desc As String
        Public Index As Integer
        Public Sub New(ByVal xDesc As String, ByVal xIndex As Integer)
            Desc = xDesc
            Index = xIndex
        End Sub
        Public Overrides Function ToString() As String
            Return Desc
        End Function
    End Class
End Class
