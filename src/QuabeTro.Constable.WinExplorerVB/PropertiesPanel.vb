' Binds the ListPanel editor to the policy's Properties collection. Add, remove and clear-all edit
' that collection and then report Properties through the NotificationDispatcher. The list rebinds
' whenever Properties or the whole policy change.
Imports QuabeTro.Constable.Model
Public Class PropertiesPanel
    Inherits ListPanel

    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Sub Changed()
        ' NotificationDispatcher must be assigned before any edit, since every handler here ends
        ' by calling this.
        NotificationDispatcher.OnChange(PolicyObjectChanged.Properties)
    End Sub
    Private Sub PropertiesPanel_ClickAdd(ByVal sender As Object, _
           ByVal e As System.EventArgs) Handles MyBase.ClickAdd
        Policy.Properties.AddNew(NewValue)
        Changed()
    End Sub
    Private Sub PropertiesPanel_ClickRemove(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles MyBase.ClickRemove
        ' Removal is keyed by the selected object's Id, not by its list position.
        Policy.Properties.RemoveAt(SelectedItem.Id)
        Changed()
    End Sub

    Private Sub ListPanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles MyBase.PolicyChanged
        If objectChanged = PolicyObjectChanged.Properties Or _
            objectChanged = PolicyObjectChanged.PolicyBase Then DataBind()
    End Sub
    Protected Overrides ReadOnly Property AuthorizationObjects() As QuabeTro.Constable.Model.NamedObjectCollectionBase
        Get
            If Policy Is Nothing Then Return Nothing
            Return Policy.Properties
        End Get
    End Property

    Private Sub PropertiesPanel_ClickClearAll(ByVal sender As Object, _
            ByVal e As System.EventArgs) Handles MyBase.ClickClearAll
        Policy.Properties.Clear()
        Changed()
    End Sub

End Class
