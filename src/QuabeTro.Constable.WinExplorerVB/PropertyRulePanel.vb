' Edits the policy's PropertyRules. Add builds a rule from the chosen property and the RoleId,
' StateId, IsVisible and IsEnabled values read from the base panel, remove deletes by list
' position, and each edit reports PropertyRules through the NotificationDispatcher. It also keeps
' the property drop-down filled from Policy.Properties.
Imports QuabeTro.Constable.Model

Public Class PropertyRulePanel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public ReadOnly Property PropertyId() As String
        Get
            Return ctlProperty.Text
        End Get
    End Property
    Protected Overrides ReadOnly Property Rules() As RuleCollectionBase
        Get
            If Policy Is Nothing Then Return Nothing
            Return Policy.PropertyRules
        End Get
    End Property
    Protected Overrides Sub Changed()
        NotificationDispatcher.OnChange(PolicyObjectChanged.PropertyRules)
    End Sub

    Private Sub PropertyRulePanel_ClickAdd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ClickAdd
        Policy.PropertyRules.AddNew(PropertyId, RoleId, StateId, IsVisible, IsEnabled)
        Changed()
    End Sub
    Private Sub PropertyRulePanel_ClickRemove(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ClickRemove
        ' Unlike the named-object panels, this panel removes rules by selected index rather than
        ' by Id.
        Policy.PropertyRules.RemoveAt(SelectedIndex)
        Changed()
    End Sub

    Private Sub PropertyRulePanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles MyBase.PolicyChanged
        ' Reacts to Properties rather than PropertyRules, so edits in the properties list update
        ' the choices offered here.
        If objectChanged = PolicyObjectChanged.Properties Or _
            objectChanged = PolicyObjectChanged.PolicyBase Then DataBindProperties()
    End Sub

    Private Sub DataBindProperties()
        If Policy Is Nothing Then Exit Sub
        WinExplorerHelper.FillCombobox(ctlProperty, Policy.Properties)
    End Sub
End Class
