' A list panel for the policy's states that adds, removes and clears entries in Policy.States as
' its buttons are pressed. Each edit calls Changed, which sends a States change notification. The
' list is rebound only on States or whole-policy notifications.
Imports QuabeTro.Common.Classes
Imports QuabeTro.Constable.Model

Public Class StatesPanel
    Inherits ListPanel

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Protected Methods"

    Protected Overrides Sub Changed()
        NotificationDispatcher.OnChange(PolicyObjectChanged.States)
    End Sub

#End Region

#Region "Public Classes"

    Private Sub StatesPanel_ClickAdd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickAdd
        ' The new state is built from NewValue and then announced through Changed, which sends a
        ' States notification.
        Policy.States.AddNew(Me.NewValue)
        Changed()
    End Sub

    Private Sub StatesPanel_ClickRemove(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickRemove
        ' Passes the selected item's Id rather than its position in the list.
        Policy.States.RemoveAt(SelectedItem.Id)
        Changed()
    End Sub

    Private Sub ListPanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles Me.PolicyChanged
        ' Role and rule notifications leave this list as it is.
        If (objectChanged = PolicyObjectChanged.States) Or (objectChanged = PolicyObjectChanged.PolicyBase) Then
            DataBind()
        End If
    End Sub

#End Region

#Region "Properties"

    Protected Overrides ReadOnly Property AuthorizationObjects() As Model.NamedObjectCollectionBase
        Get
            ' With no policy loaded there are no objects to list.
            If Policy Is Nothing Then Return Nothing
            Return Policy.States
        End Get
    End Property

#End Region

#Region "Public Events"

    Private Sub StatesPanel_ClickClearAll(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ClickClearAll
        Policy.States.Clear()
        Changed()
    End Sub

#End Region

End Class
