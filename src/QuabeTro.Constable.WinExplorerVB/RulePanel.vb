' Shows a policy's rules in a list box beside state and role combo boxes, and opens a floating
' RuleEditor for the chosen rule. Derived panels supply the rule collection through Rules and the
' change notification through Changed. The Add and Remove buttons only raise events for the host
' to act on, after which the list is rebuilt from Rules. The list is filled in collection order,
' so a list index is also the rule's position in the collection, which GetRuleByIndex relies on.
' When the editor loses focus the panel calls Changed and closes it, and PolicyChanged
' notifications decide which controls are refilled.
Imports QuabeTro.Common.Classes
Imports QuabeTro.Constable.Model

''' <summary> Base flexible rule panel object. </summary>
Partial Public Class RulePanel
    Inherits PanelBase

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region "Public Properties"

    Public Property TextButtonAdd() As String
        Get
            Return ctlAdd.Text
        End Get
        Set(ByVal value As String)
            ctlAdd.Text = value
        End Set
    End Property

    Public Property TextButtonRemove() As String
        Get
            Return ctlRemove.Text
        End Get
        Set(ByVal value As String)
            ctlRemove.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the role combo box's displayed text as it stands, with no lookup against the
    ''' policy's roles; StateId does the same for states.
    ''' </summary>
    Public ReadOnly Property RoleId() As String
        Get
            Return ctlRole.Text
        End Get
    End Property

    Public ReadOnly Property StateId() As String
        Get
            Return ctlState.Text
        End Get
    End Property

    Public ReadOnly Property IsEnabled() As Boolean
        Get
            Return ctlIsEnabled.Checked
        End Get
    End Property

    Public ReadOnly Property IsVisible() As Boolean
        Get
            Return ctlIsVisible.Checked
        End Get
    End Property

    ''' <summary>
    ''' Is -1 when no rule is selected, which the Remove handler treats as nothing to do.
    ''' </summary>
    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return ctlList.SelectedIndex
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return ctlCaption.Text
        End Get
        Set(ByVal Value As String)
            ctlCaption.Text = Value
        End Set
    End Property

#End Region

#Region "Events"

    ''' <summary>
    ''' Add and Remove are raised before the list is rebuilt, so handlers change the collection
    ''' first; ClearAll is raised after Rules has been cleared and Changed called.
    ''' </summary>
    Public Event ClickAdd(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ClickRemove(ByVal sender As Object, ByVal e As EventArgs)
    Public Event ClickClearAll(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Holds the editor that is open; assigning this WithEvents field hooks Deactivate on the new
    ''' instance, and setting it to Nothing detaches it.
    ''' </summary>
    Private WithEvents _RuleEditor As RuleEditor

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' The base returns Nothing, which DataBindRules treats as nothing to load, leaving the list's
    ''' current items in place.
    ''' </summary>
    Protected Overridable ReadOnly Property Rules() As RuleCollectionBase
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Derived panels must override this: the base throws, and the editor's Deactivate handler and
    ''' the Clear All button both call it.
    ''' </summary>
    Protected Overridable Sub Changed()
        Throw New NotImplementedException()
    End Sub

#End Region

#Region "Private Methods"

#Region "UI Data"

    Private Sub DataBindRules()
        ' The selection is kept as its display string because clearing the items loses it; if
        ' several rules render the same string, setting SelectedItem reselects the first match.
        Dim selected As String = Nothing
        If SelectedIndex >= 0 Then
            selected = ctlList.Items(SelectedIndex)
        End If

        If Not Me.Rules Is Nothing Then
            ctlList.ClearSelected()
            ctlList.Items.Clear()
            Dim rule As RuleBase
            For Each rule In Me.Rules
                ctlList.Items.Add(GetRuleString(rule))
            Next
        End If
        If Not selected Is Nothing AndAlso ctlList.Items.Contains(selected) Then
            ctlList.SelectedItem = selected
        End If
    End Sub

    Private Sub DataBindState()
        ' With no policy loaded, the combo box keeps whatever items it already has.
        If Policy Is Nothing Then Return
        WinExplorerHelper.FillCombobox(ctlState, Policy.States)
    End Sub

    Private Sub DataBindRole()
        If Policy Is Nothing Then Return
        WinExplorerHelper.FillCombobox(ctlRole, Policy.Roles)
    End Sub

    Private Sub DataBindAll()
        DataBindRules()
        DataBindState()
        DataBindRole()
    End Sub

    Private Sub RulePanel_PolicyChanged(ByVal objectChanged As PolicyObjectChanged) Handles Me.PolicyChanged
        ' refreshing data
        Select Case objectChanged
            Case PolicyObjectChanged.PolicyBase
                DataBindAll()
            Case PolicyObjectChanged.States
                DataBindState()
            Case PolicyObjectChanged.Roles
                DataBindRole()
        End Select
        ' Runs for every notification, so a PolicyBase change rebinds the rules twice and any
        ' other value still refreshes the list.
        DataBindRules()
    End Sub

#End Region

#Region "Buttons"

    Private Sub ctlAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlAdd.Click
        Try
            RaiseEvent ClickAdd(sender, e)
            DataBindRules()
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlRemove.Click
        Try
            ' With nothing selected, no ClickRemove event is raised and the list is left alone.
            If SelectedIndex < 0 Then Return
            RaiseEvent ClickRemove(sender, e)
            DataBindRules()
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlClearAll.Click
        Try
            Rules.Clear()
            Changed()
            RaiseEvent ClickClearAll(sender, e)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

#End Region

#Region "List Handling"

    Private Sub ctlList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ctlList.KeyDown
        Try
            ' AndAlso binds tighter than OrElse, so this reads as (no modifiers and Enter) or (no
            ' modifiers and Space); Shift+Enter, for example, does nothing.
            If e.Modifiers = Keys.None AndAlso e.KeyCode = Keys.Enter OrElse e.Modifiers = Keys.None AndAlso e.KeyCode = Keys.Space Then
                If ctlList.SelectedIndex >= 0 Then
                    ' Location is relative to the parent, so the parent converts it, placing the
                    ' editor at the list's top-left corner on screen.
                    Dim pos As Point = ctlList.Parent.PointToScreen(Me.ctlList.Location)
                    ShowRuleEditor(ctlList.SelectedIndex, pos.Y, pos.X)
                End If
            End If
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ctlList.MouseDown
        Try
            ' Below the last item IndexFromPoint returns -1 or, from the Windows list control, an
            ' index past the last item, and such clicks are ignored. Setting SelectedIndex makes a
            ' right click select the item before the editor opens.
            ctlList.Select()
            Dim index As Integer = ctlList.IndexFromPoint(e.X, e.Y)
            If index < 0 OrElse index >= ctlList.Items.Count Then Return
            ctlList.SelectedIndex = index
            ' A left click only selects; a right click also opens the editor at the cursor.
            If e.Button = MouseButtons.Right Then
                ShowRuleEditor(index, MousePosition.Y, MousePosition.X)
            End If
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub ctlList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlList.DoubleClick
        Try
            ctlList.Select()
            If ctlList.SelectedIndex < 0 Then Return
            ShowRuleEditor(ctlList.SelectedIndex, MousePosition.Y, MousePosition.X)
        Catch ex As Exception
            WinExplorerHelper.ThrowError(ex)
        End Try
    End Sub

    Private Sub _RuleEditor_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles _RuleEditor.Deactivate
        ' The index is read before Changed and re-applied after the editor closes, so the edited
        ' rule stays selected even if a refresh has cleared the selection.
        Dim index As Integer = ctlList.SelectedIndex
        Me.Changed()
        _RuleEditor.Close()
        _RuleEditor = Nothing
        ctlList.SelectedIndex = index
    End Sub

    Private Sub ShowRuleEditor(ByVal itemIndex As Integer, ByVal topPosition As Integer, ByVal leftPosition As Integer)
        If itemIndex < 0 Then Return
        Dim rule As RuleBase = GetRuleByIndex(itemIndex)
        _RuleEditor = New RuleEditor(rule)
        _RuleEditor.Caption = String.Format("{0} {1}", Me.Caption, GetRuleString(rule))
        ' Manual start position makes the form honour the Top and Left set next instead of placing
        ' itself.
        _RuleEditor.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        _RuleEditor.Top = topPosition
        _RuleEditor.Left = leftPosition
        _RuleEditor.Show()
    End Sub

#End Region

#Region "Private Util"

    Private Function GetRuleString(ByVal rule As RuleBase) As String
        Debug.Assert(Not rule Is Nothing)
        ' Other rule types get an empty line rather than being skipped, which keeps list indices
        ' aligned with collection positions.
        If TypeOf rule Is ActionRule OrElse TypeOf rule Is PropertyRule Then
            Return rule.ToString()
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Counts through the enumeration, so index 2 returns the third rule; an index past the end
    ''' returns Nothing.
    ''' </summary>
    Private Function GetRuleByIndex(ByVal index As Integer) As RuleBase
        Dim ind As Integer = 0

        For Each rule As RuleBase In Rules
            If ind = index Then Return rule
            ind = ind + 1
        Next

        Return Nothing
    End Function

#End Region

#End Region

End Class
