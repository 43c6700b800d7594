''' <summary>
''' Maintains the policy's list of actions on top of ListPanel. Add, remove and clear-all each edit
''' Policy.Actions and then call Changed, which tells the dispatcher that actions changed. The list
''' rebinds when actions or the whole policy change.
''' </summary>
Public Class ActionsPanel
    Inherits ListPanel

    Protected Overrides Sub Changed()
        NotificationDispatcher.OnChange(PolicyObjectChanged.Actions)
    End Sub

    Private Sub ActionsPanel_ClickAdd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickAdd
        Policy.Actions.AddNew(NewValue)
        Changed()
    End Sub

    Private Sub ActionsPanel_ClickRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickRemove
        ' Removal is keyed by the selected item's Id, not by its position in the list.
        Policy.Actions.RemoveAt(SelectedItem.Id)
        Changed()
    End Sub

    Private Sub ListPanel_PolicyChanged(ByVal objectChanged As QuabeTro.Constable.WinExplorerVB.PolicyObjectChanged) Handles Me.PolicyChanged
        If objectChanged = PolicyObjectChanged.Actions _
            Or objectChanged = PolicyObjectChanged.PolicyBase Then DataBind()
    End Sub

    Protected Overrides ReadOnly Property AuthorizationObjects() As QuabeTro.Constable.Model.NamedObjectCollectionBase
        Get
            ' Before a policy is loaded this returns Nothing.
            If Policy Is Nothing Then Return Nothing
            Return Policy.Actions
        End Get
    End Property

    Private Sub ActionsPanel_ClickClearAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickClearAll
        Policy.Actions.Clear()
        Changed()
    End Sub
End Class
