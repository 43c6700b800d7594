' Lets a user try out a loaded policy by choosing roles and a state, then seeing which action and
' property rules apply and running actions with a running log. A policy change rebinds the role
' list and state combo and then refreshes the rules. A view request and action execution both go
' through ExecuteAction. It pushes the selected state and a principal built from the current
' Windows identity and the selected role ids into Policy, optionally runs an action, then reads
' the state back and rebinds both rule views.
Option Compare Text
Option Strict On
Option Explicit On

Imports QuabeTro.Constable.Model

Public Class TestPanel
    Inherits PanelBase

#Region "constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region "EventHandlers"
    Private Sub ctlView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlView.Click
        Try

            ' ViewAvailableRules also requires a selected role and state, so a click with either
            ' missing does nothing.
            If Not Policy Is Nothing Then ViewAvailableRules()

        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub TestPanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles Me.PolicyChanged
        Try

            If Not Policy Is Nothing Then
                DataBind(objectChanged)
                ' Rebinding roles clears the list and its selection, so after a Roles or
                ' PolicyBase change this refresh returns early until the user selects a role
                ' again.
                ViewAvailableRules()
            End If

        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlCurrentActionRules_Execute(ByVal id As String) Handles ctlCurrentActionRules.Execute
        ' The action id comes from the rules control and goes straight to execution, without the
        ' selection check that ViewAvailableRules makes.
        ExecuteAction(id)
    End Sub

#End Region

#Region "Support Functions"
    Private Sub DataBind(ByVal objectChanged As PolicyObjectChanged)

        ' Databind controls according to changes in policy object
        Select Case objectChanged
            Case PolicyObjectChanged.PolicyBase
                DataBindRoles()
                DataBindStates()

            Case PolicyObjectChanged.States
                DataBindStates()

            Case PolicyObjectChanged.Roles
                DataBindRoles()

        End Select

    End Sub

    Private Sub DataBindRoles()

        Dim currentRole As Role

        ' Configure Role listbox to display the role id
        ctlCurrentRoles.DisplayMember = "Id"

        ' Clear previous selection and data
        ctlCurrentRoles.ClearSelected()
        ctlCurrentRoles.Items.Clear()

        ' The Role objects themselves are stored, so GetSelectedRoles and the log entry can cast
        ' selections back to read their ids.
        For Each currentRole In Policy.Roles
            ctlCurrentRoles.Items.Add(currentRole)
        Next

    End Sub

    Private Sub DataBindStates()
        WinExplorerHelper.FillCombobox(ctlCurrentState, Policy.States)
    End Sub

    Private Sub ViewAvailableRules()

        ' Update available actions
        If ctlCurrentRoles.SelectedItems.Count < 1 Or ctlCurrentState.SelectedIndex < 0 Then
            Return
        Else
            ExecuteAction()
        End If

    End Sub

    Private Function GetSelectedRoles() As String()

        Dim item As Object
        Dim roles As New ArrayList

        For Each item In ctlCurrentRoles.SelectedItems
            ' Each selected item must derive from NamedObjectBase, or the cast throws.
            roles.Add(CType(item, NamedObjectBase).Id)
        Next

        Return CType(roles.ToArray(GetType(String)), String())

    End Function

    Private Function GetExecutedActionsLogEntry(ByVal actionId As String) As String

        ' Built before execution, so the text reflects the rules that matched the state in effect
        ' when the action was chosen.
        Dim rules As ActionRuleCollection
        Dim selectedRole As Role
        Dim roleAsObject As Object
        Dim str As New System.Text.StringBuilder

        rules = Policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled)
        For Each roleAsObject In ctlCurrentRoles.SelectedItems
            selectedRole = CType(roleAsObject, Model.Role)
            Dim roleRule As ActionRule = rules.Lookup(actionId, selectedRole.Id, CType(ctlCurrentState.SelectedItem, NamedObjectBase).Id)
            ' A selected role with no rule for this action and state adds nothing. If no role
            ' matches, the entry is just "Execute:".
            If Not roleRule Is Nothing Then
                str.Append(roleRule.ToString)
            End If

        Next

        Return String.Format("Execute:{0}", str.ToString)

    End Function

    Private Sub WriteExecutedActionsLogEntry(ByVal message As String)
        ctlExecutedActionsLog.Text &= String.Format("{0}{1}", message, Environment.NewLine)
    End Sub

    Private Sub ExecuteAction()

        ' An empty id makes the overload skip execution and only refresh the rule views.
        ExecuteAction(String.Empty)

    End Sub

    ''' <summary>
    '''Execute the Action identified by actionId argument
    ''' </summary>
    Private Sub ExecuteAction(ByVal actionId As String)

        If Policy Is Nothing Then Return
        If Policy.States.Count = 0 Then Return
        If Policy.Roles.Count = 0 Then Return

        ' Set Policy's current state
        Policy.CurrentState = CType(ctlCurrentState.SelectedItem, State)

        ' Set Policy's current principal
        Policy.CurrentPrincipal = New System.Security.Principal.GenericPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent, GetSelectedRoles)

        If actionId.Length > 0 Then
            Dim logEntry As String = GetExecutedActionsLogEntry(actionId)
            Try
                Policy.ExecuteAction(actionId)
            Catch ex As Exception
                WinExplorerHelper.ThrowError(ex)
                ' A failed action is reported, and an empty line is logged in place of the rule
                ' text.
                logEntry = String.Empty
            End Try

            WriteExecutedActionsLogEntry(logEntry)
        End If

        ' Executing may move the policy to another state, so the combo is synced back to it.
        ctlCurrentState.SelectedItem = Policy.CurrentState

        ctlCurrentActionRules.DataSource = Policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled)
        ctlCurrentPropertyRules.DataSource = Policy.GetDefinedPropertyRules(VisibleOption.Visible, EnabledOption.Enabled)

    End Sub
#End Region
End Class
