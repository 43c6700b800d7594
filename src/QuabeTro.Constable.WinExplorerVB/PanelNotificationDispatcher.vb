' Walks a form's control tree to give every PanelBase the shared policy and a reference back to
' this dispatcher, then relays change notifications to those panels. Replacing the policy, either
' from XML or as an object, repeats that walk before announcing a PolicyBase change, so each panel
' already holds the new policy when notified. Both walks visit a control's children before the
' control itself.
Option Compare Text

Imports QuabeTro.Constable.Abstract
Imports QuabeTro.Constable.Model

Imports System.Windows.Forms

Public Class PanelNotificationDispatcher
    Public Sub New(ByVal panelsForm As Form, ByRef policy As AuthorizationPolicy)
        _Policy = policy
        _Form = panelsForm

        ' Panels are wired only here and when the policy is replaced, so a PanelBase added to the
        ' form afterwards is neither given the policy nor notified.
        InitializePanels(_Form.Controls)
    End Sub

#Region " Private properties and methods "

    Private Sub InitializePanels(ByVal controls As System.Windows.Forms.Control.ControlCollection)

        For Each ctl As Control In controls
            ' Recursion runs before the type check, so panels nested inside a panel are set up
            ' before their container.
            If ctl.Controls.Count > 0 Then
                InitializePanels(ctl.Controls)
            End If

            If TypeOf ctl Is PanelBase Then
                CType(ctl, PanelBase).Policy = _Policy
                CType(ctl, PanelBase).NotificationDispatcher = Me
            End If
        Next

    End Sub

    Private _Form As Form
    Private _Policy As AuthorizationPolicy

#End Region

#Region " Public properties and methods "

    Public Sub OnChange(ByVal objectChanged As PolicyObjectChanged)
        ChangePanels(_Form.Controls, objectChanged)
    End Sub

    Public Sub OnChange(ByVal xml As String)
        ' If parsing throws, the assignment never happens and the panels keep the previous policy.
        _Policy = AuthorizationPolicyLoader.LoadFromXml(xml)
        InitializePanels(_Form.Controls)

        OnChange(PolicyObjectChanged.PolicyBase)
    End Sub

    Public Sub OnChange(ByVal policy As AuthorizationPolicy)
        _Policy = policy
        ' The walk is repeated because each panel holds its own Policy reference rather than
        ' reading it from the dispatcher.
        InitializePanels(_Form.Controls)

        OnChange(PolicyObjectChanged.PolicyBase)
    End Sub

    Private Sub ChangePanels(ByVal controls As System.Windows.Forms.Control.ControlCollection, ByVal objectChanged As PolicyObjectChanged)

        For Each ctl As Control In controls
            If ctl.Controls.Count > 0 Then
                ChangePanels(ctl.Controls, objectChanged)
            End If

            If TypeOf ctl Is PanelBase Then
                CType(ctl, PanelBase).OnChange(objectChanged)
            End If
        Next

    End Sub


#End Region

End Class
