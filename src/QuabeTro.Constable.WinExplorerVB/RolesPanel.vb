' Binds the ListPanel editor to the policy's Roles collection. Add, remove and clear-all edit
' Roles and then report Roles through the NotificationDispatcher, and the list rebinds when Roles
' or the whole policy change.
Imports QuabeTro.Constable.Model
Public Class RolesPanel
    Inherits ListPanel
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub Changed()
        NotificationDispatcher.OnChange(PolicyObjectChanged.Roles)
    End Sub
    Private Sub RolesPanel_ClickAdd(ByVal sender As Object, _
                ByVal e As System.EventArgs) Handles MyBase.ClickAdd
        Policy.Roles.AddNew(NewValue)
        Changed()
    End Sub
    Private Sub RolesPanel_ClickRemove(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MyBase.ClickRemove
        ' Roles are removed by the selected object's Id; a Policy must be set, as the handlers
        ' dereference it without a check.
        Policy.Roles.RemoveAt(SelectedItem.Id)
        Changed()
    End Sub
    Private Sub ListPanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles MyBase.PolicyChanged
        ' Changes to other collections are ignored, so edits elsewhere do not reset this list or
        ' its selection.
        If objectChanged = PolicyObjectChanged.Roles Or _
              objectChanged = PolicyObjectChanged.PolicyBase Then DataBind()
    End Sub
    Protected Overrides ReadOnly Property AuthorizationObjects() As QuabeTro.Constable.Model.NamedObjectCollectionBase
        Get
            If Policy Is Nothing Then Return Nothing
            Return Policy.Roles
        End Get
    End Property

    Private Sub RolesPanel_ClickClearAll(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MyBase.ClickClearAll
        Policy.Roles.Clear()
        Changed()
    End Sub

End Class
