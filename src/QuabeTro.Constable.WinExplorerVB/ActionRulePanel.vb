''' <summary>
''' Edits the policy's action rules. Adding builds a rule from the action and target-state combo
''' texts plus the panel's role, state, visibility and enabled values. Removing deletes the rule at
''' the selected index. Each edit calls Changed so the dispatcher announces an ActionRules change.
''' When actions, states or the whole policy change, the matching combo boxes are refilled from the
''' current policy.
''' </summary>
Public Class ActionRulePanel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ReadOnly Property ActionId() As String
        Get
            Return ctlAction.Text
        End Get
    End Property

    ReadOnly Property TargetStateId() As String
        Get
            Return ctlTargetState.Text
        End Get
    End Property

#Region "Private"

    Protected Overrides ReadOnly Property Rules() As QuabeTro.Constable.Model.RuleCollectionBase
        Get
            ' Returns Nothing while no policy is loaded, so callers must allow for a missing
            ' collection.
            If Policy Is Nothing Then Return Nothing
            Return Policy.ActionRules
        End Get
    End Property

    Protected Overrides Sub Changed()
        NotificationDispatcher.OnChange(PolicyObjectChanged.ActionRules)
    End Sub

    Private Sub ActionRulePanel_ClickAdd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickAdd
        Policy.ActionRules.AddNew(ActionId, RoleId, StateId, TargetStateId, IsVisible, IsEnabled)
        Changed()
    End Sub

    Private Sub ActionRulePanel_ClickRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickRemove
        Policy.ActionRules.RemoveAt(SelectedIndex)
        Changed()
    End Sub

    Private Sub ActionRulePanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles Me.PolicyChanged
        ' A PolicyBase change rebinds both combos. ActionRules changes, including those this panel
        ' raises, match no case and rebind nothing.
        Select Case objectChanged
            Case PolicyObjectChanged.Actions
                DataBindAction()
            Case PolicyObjectChanged.States
                DataBindTargetState()
            Case PolicyObjectChanged.PolicyBase
                DataBindAction()
                DataBindTargetState()
        End Select
    End Sub

    Private Sub DataBindAction()
        ' Before a policy is loaded there is nothing to list, so the combo is left as is.
        If Policy Is Nothing Then Exit Sub
        WinExplorerHelper.FillCombobox(ctlAction, Policy.Actions)
    End Sub

    Private Sub DataBindTargetState()
        If Policy Is Nothing Then Exit Sub
        WinExplorerHelper.FillCombobox(ctlTargetState, Policy.States)
    End Sub

#End Region
End Class
