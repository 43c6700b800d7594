' Provides a form for editing a rule's visible and enabled flags. The constructor sets two check
' boxes from the rule. When the form loses activation, the check states are copied back and the
' form hides.
Imports QuabeTro.Constable.Model

Public Class RuleEditor

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New(ByVal rule As RuleBase)
        ' Me.New creates the check boxes before they are set.
        Me.New()

        Try
            _rule = rule
            ctlIsVisible.Checked = _rule.IsVisible
            ctlIsEnabled.Checked = _rule.IsEnabled

        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

#Region "Private"

    Private _rule As RuleBase

    Private Sub RuleEditor_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        Try
            ' Changes reach the rule only when the form is deactivated.
            _rule.IsVisible = ctlIsVisible.Checked
            _rule.IsEnabled = ctlIsEnabled.Checked
            Hide()
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

#End Region
End Class
