' Runs an interactive editor and tester for an AuthorizationPolicy. Each request rebuilds the
' policy from XML kept in ViewState, or from an embedded default on the first request. The
' handlers then change `_Policy` and call PopulateControls, which rebinds every list and refreshes
' the test grids through ExecuteAction. Page_PreRender writes the changed policy back to ViewState
' as XML. The page lifecycle fixes the order of these steps: Load restores the policy before any
' click handler uses it, and PreRender saves it after the handlers have run. Every handler catches
' its exceptions and shows them through SetError, so one failure does not stop the page from
' rendering.
Imports System.Text
Imports System.Web.UI.WebControls

Public Class MainForm
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents ctlViewIsVisible As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ctlViewIsModifiable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ctlAvailableActions As System.Web.UI.WebControls.DataGrid
    Protected WithEvents Label5 As System.Web.UI.WebControls.Label
    Protected WithEvents Label9 As System.Web.UI.WebControls.Label
    Protected WithEvents Label8 As System.Web.UI.WebControls.Label
    Protected WithEvents Label10 As System.Web.UI.WebControls.Label
    Protected WithEvents Label11 As System.Web.UI.WebControls.Label
    Protected WithEvents Label7 As System.Web.UI.WebControls.Label
    Protected WithEvents ctlActionForActionRule As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlRoleForActionRule As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlStateForActionRule As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlTargetStateForActionRule As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlAddActionRule As System.Web.UI.WebControls.Button
    Protected WithEvents ctlActionRules As System.Web.UI.WebControls.ListBox
    Protected WithEvents ctlRemoveActionRule As System.Web.UI.WebControls.Button
    Protected WithEvents Label6 As System.Web.UI.WebControls.Label
    Protected WithEvents Label12 As System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As System.Web.UI.WebControls.Label
    Protected WithEvents Label14 As System.Web.UI.WebControls.Label
    Protected WithEvents Label15 As System.Web.UI.WebControls.Label
    Protected WithEvents Label16 As System.Web.UI.WebControls.Label
    Protected WithEvents ctlPropertyForPropertyRule As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlRoleForPropertyRule As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlStateForPropertyRule As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlPropertyRuleIsVisible As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ctlAddPropertyRule As System.Web.UI.WebControls.Button
    Protected WithEvents ctlPropertyRules As System.Web.UI.WebControls.ListBox
    Protected WithEvents ctlRemovePropertyRule As System.Web.UI.WebControls.Button
    Protected WithEvents ctlReset As System.Web.UI.WebControls.Button
    Protected WithEvents ctlError As System.Web.UI.WebControls.Label
    Protected WithEvents ctlDetailedError As System.Web.UI.WebControls.Label
    Protected WithEvents panelEdit As System.Web.UI.WebControls.Panel
    Protected WithEvents Label18 As System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents ctlStateForView As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ctlAvailableProperties As System.Web.UI.WebControls.DataGrid
    Protected WithEvents ctlXmlResult As System.Web.UI.WebControls.Label
    Protected WithEvents panelXml As System.Web.UI.WebControls.Panel
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label
    Protected WithEvents ctlExecutedActionsLog As System.Web.UI.WebControls.Label
    Protected WithEvents ctlClearModel As System.Web.UI.WebControls.Button
    Protected WithEvents ctlRolesForView As System.Web.UI.WebControls.ListBox
    Protected WithEvents ctlActionRuleIsVisible As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ctlActionRuleIsEnabled As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ctlPropertyRuleIsEnabled As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label20 As System.Web.UI.WebControls.Label
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents ctlTestTab As System.Web.UI.WebControls.LinkButton
    Protected WithEvents panelTest As System.Web.UI.WebControls.Panel
    Protected WithEvents ctlEditTab As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ctlXmlTab As System.Web.UI.WebControls.LinkButton
    Protected WithEvents ctlViewAvailableActions As System.Web.UI.WebControls.Button
    Protected WithEvents Label4 As System.Web.UI.WebControls.Label
    Protected WithEvents Label17 As System.Web.UI.WebControls.Label
    Protected WithEvents ctlLoadXmlFromXmlSource As System.Web.UI.WebControls.Button
    Protected WithEvents ctlXmlSource As System.Web.UI.WebControls.TextBox
    Protected WithEvents ctlDownloadXML As System.Web.UI.WebControls.Button
    Protected WithEvents ctlDownloadXMLTest As System.Web.UI.WebControls.LinkButton

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        InitializeComponent()
    End Sub
#End Region

    ''' <summary>
    ''' User-control panels that each show one policy list (roles, states, actions, properties).
    ''' Each panel exposes its inner `List`, a `NewValue` to add, the `SelectedValue` to remove, and
    ''' AddClick/RemoveClick events handled below.
    ''' </summary>
    Protected WithEvents ctlActionsPanel As ListPanel
    Protected WithEvents ctlPropertiesPanel As ListPanel
    Protected WithEvents ctlRolesPanel As ListPanel
    Protected WithEvents ctlStatesPanel As ListPanel

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Label.Text is kept in ViewState, so without this reset an error from the previous
            ' postback would be shown again.
            Me.ClearError()

            ' This must run before any click handler, because the handlers run later in the
            ' lifecycle and read and modify `_Policy`.
            Me._Policy = Me.LoadPolicy

            System.Diagnostics.Debug.Assert(Not _Policy Is Nothing)

            ' Controls are bound only on the first request. On postbacks the list controls keep
            ' their items and selections from ViewState, so the handlers can still read
            ' SelectedValue and SelectedIndex.
            If Not Page.IsPostBack = True Then
                Me.PopulateControls()
            End If
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Try
            ' `_Policy` stays Nothing when Page_Load failed before assigning it, and then no XML
            ' is written for this request.
            If Not _Policy Is Nothing Then
                ' Serialising in PreRender, after all event handlers, means the XML includes every
                ' change made during this postback.
                Dim xml As String = AuthorizationPolicyLoader.GetXml(Me._Policy)
                ViewState(MainForm.PolicyXmlViewStateKey) = xml
            End If
        Catch ex As Exception
            Me.SetError(ex)

        End Try

    End Sub

    Private Sub ctlRemoveActionRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlRemoveActionRule.Click
        Try
            ' Rules are removed by list position. This works because PopulateControls binds
            ' `ctlActionRules` straight from `ActionRules`, so list order matches collection
            ' order.
            Me._Policy.ActionRules.RemoveAt(Me.ctlActionRules.SelectedIndex)
            Me.PopulateControls()
        Catch ex As Exception
            SetError(ex)
        End Try
    End Sub

    Private Sub ctlRemovePropertyRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlRemovePropertyRule.Click
        Try
            ' Uses the same positional mapping as action rules: `ctlPropertyRules` is bound
            ' directly from `PropertyRules`.
            Me._Policy.PropertyRules.RemoveAt(Me.ctlPropertyRules.SelectedIndex)
            Me.PopulateControls()
        Catch ex As Exception
            SetError(ex)
        End Try
    End Sub

    Private Sub ctlAddActionRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlAddActionRule.Click
        Try
            ' Builds a rule from the action, role, source state and target state chosen in the
            ' dropdowns, plus the visibility and enabled flags. Rebinding afterwards makes the new
            ' rule appear in `ctlActionRules`.
            _Policy.ActionRules.AddNew(ctlActionForActionRule.SelectedValue, ctlRoleForActionRule.SelectedValue, ctlStateForActionRule.SelectedValue, ctlTargetStateForActionRule.SelectedValue, ctlActionRuleIsVisible.Checked, ctlActionRuleIsEnabled.Checked)
            PopulateControls()
        Catch ex As Exception
            SetError(ex)
        End Try
    End Sub

    Private Sub ctlAddPropertyRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlAddPropertyRule.Click
        Try
            _Policy.PropertyRules.AddNew(ctlPropertyForPropertyRule.SelectedValue, ctlRoleForPropertyRule.SelectedValue, ctlStateForPropertyRule.SelectedValue, ctlPropertyRuleIsVisible.Checked, ctlPropertyRuleIsEnabled.Checked)
            PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlReset.Click
        Try
            ' Replaces the whole policy with the embedded default, discarding all edits. PreRender
            ' then stores the default in ViewState.
            Me._Policy = Me.InitializeDefaultPolicy
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds every selector from the current policy so that all dropdowns reflect adds and
    ''' removes. It then refreshes the test grids without executing anything. Rebinding resets
    ''' selections, which is why the view role is reselected here.
    ''' </summary>
    Private Sub PopulateControls()

        Me.BindListControl(ctlRolesPanel.List, Me._Policy.Roles)
        Me.BindListControl(ctlRoleForActionRule, Me._Policy.Roles)
        Me.BindListControl(ctlRoleForPropertyRule, Me._Policy.Roles)
        Me.BindListControl(ctlRolesForView, Me._Policy.Roles)
        ' Selecting the first role means ExecuteAction builds a principal with at least one role,
        ' so the test grids have something to show right after an edit.
        If Me._Policy.Roles.Count > 0 Then
            ctlRolesForView.SelectedIndex = 0
        End If

        Me.BindListControl(ctlStatesPanel.List, Me._Policy.States)
        Me.BindListControl(ctlStateForActionRule, Me._Policy.States)
        Me.BindListControl(ctlTargetStateForActionRule, Me._Policy.States)
        Me.BindListControl(ctlStateForPropertyRule, Me._Policy.States)
        Me.BindListControl(ctlStateForView, Me._Policy.States)

        Me.BindListControl(ctlActionsPanel.List, Me._Policy.Actions)
        Me.BindListControl(ctlActionForActionRule, Me._Policy.Actions)

        Me.BindListControl(ctlPropertiesPanel.List, Me._Policy.Properties)
        Me.BindListControl(ctlPropertyForPropertyRule, Me._Policy.Properties)

        Me.BindListControl(ctlActionRules, Me._Policy.ActionRules)
        Me.BindListControl(ctlPropertyRules, Me._Policy.PropertyRules)

        ' The empty action id only recomputes the available actions and properties; no action is
        ' executed and nothing is logged.
        Me.ExecuteAction()
    End Sub

    Private Sub BindListControl(ByVal list As ListControl, ByVal dataSource As Object)
        ' DataBind replaces the control's items with the collection's items, which clears any
        ' previous selection.
        list.DataSource = dataSource
        list.DataBind()
    End Sub

    Private Function LoadPolicy() As AuthorizationPolicy
        Dim xml As String = ViewState.Item(PolicyXmlViewStateKey)
        ' No XML exists on the first request, and none exists if PreRender never saved a policy.
        If xml Is Nothing Then
            Return Me.InitializeDefaultPolicy
        Else
            Return AuthorizationPolicyLoader.LoadFromXml(xml)
        End If
    End Function

    ''' <summary>
    ''' The resource name is the class namespace plus the file name, e.g.
    ''' "QuabeTro.Constable.WebExplorerVB.DocumentApprovalPolicy.xml". Moving MainForm to another
    ''' namespace changes the name being looked up.
    ''' </summary>
    Private Function InitializeDefaultPolicy() As AuthorizationPolicy
        Dim resourceName, resourceNamespace, resourceFullName As String

        resourceName = "DocumentApprovalPolicy.xml"
        resourceNamespace = GetType(MainForm).Namespace
        resourceFullName = resourceNamespace & "." & resourceName

        Return AuthorizationPolicyLoader.LoadFromXmlResource(resourceFullName)
    End Function

    Private Sub ClearError()
        ctlError.Text = ""
        ctlError.Visible = False
        ctlDetailedError.Text = ""
        ctlDetailedError.Visible = False
    End Sub

    Private Sub SetError(ByVal ex As Exception)
        ' Both messages are HTML-encoded because the labels render their text as raw markup.
        ctlError.Text = Server.HtmlEncode(ex.Message)
        ctlError.Visible = True
        ' Line breaks are replaced after encoding so the inserted `<br />` tags are not escaped.
        ' For example, "a" + CrLf + "b" becomes "a<br /><br />b".
        ctlDetailedError.Text = Server.HtmlEncode(ex.ToString).Replace(ControlChars.CrLf, "<br /><br />")
        ctlDetailedError.Visible = True
    End Sub

    Private Sub ctlRolesPanel_AddClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlRolesPanel.AddClick
        Try
            Me._Policy.Roles.AddNew(ctlRolesPanel.NewValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlRolesPanel_RemoveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlRolesPanel.RemoveClick
        Try
            ' Removes using the panel's selected value. The same pattern applies to the states,
            ' actions and properties panels below.
            Me._Policy.Roles.RemoveAt(ctlRolesPanel.SelectedValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlStatesPanel_AddClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlStatesPanel.AddClick
        Try
            Me._Policy.States.AddNew(ctlStatesPanel.NewValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlStatesPanel_RemoveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlStatesPanel.RemoveClick
        Try
            Me._Policy.States.RemoveAt(ctlStatesPanel.SelectedValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlActionsPanel_AddClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlActionsPanel.AddClick
        Try
            Me._Policy.Actions.AddNew(ctlActionsPanel.NewValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlActionsPanel_RemoveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlActionsPanel.RemoveClick
        Try
            Me._Policy.Actions.RemoveAt(ctlActionsPanel.SelectedValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlPropertiesPanel_AddClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPropertiesPanel.AddClick
        Try
            Me._Policy.Properties.AddNew(ctlPropertiesPanel.NewValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlPropertiesPanel_RemoveClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlPropertiesPanel.RemoveClick
        Try
            Me._Policy.Properties.RemoveAt(ctlPropertiesPanel.SelectedValue)
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlClearModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlClearModel.Click
        Try
            ' After clearing, PopulateControls binds empty lists. ExecuteAction then exits early
            ' because there are no states or roles, so the test grids are not rebound.
            Me._Policy.Clear()
            Me.PopulateControls()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlDownloadXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlDownloadXML.Click
        Try
            ' DownloadXml.aspx reads the XML from Session under the key "Xml"; the two pages must
            ' agree on this key.
            Session("Xml") = AuthorizationPolicyLoader.GetXml(Me._Policy)
            ' Response.Write emits the script ahead of the page markup. When the browser runs it,
            ' the download page opens in a new window.
            Response.Write(String.Format("<script>window.open('{0}');</script>", "DownloadXml.aspx"))

            ' Also shows the XML panel so the user sees what was downloaded.
            Me.LoadResultXml()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlEditTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlEditTab.Click
        Try
            SelectTab(Me.ctlEditTab)
            ShowPanel(Me.panelEdit)
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlTestTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlTestTab.Click
        Try
            SelectTab(Me.ctlTestTab)
            ShowPanel(Me.panelTest)
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub ctlXmlTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlXmlTab.Click
        Try
            SelectTab(Me.ctlXmlTab)
            ShowPanel(Me.panelXml)
            LoadResultXml()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Sub UnselectAllTabs()
        Me.ctlEditTab.CssClass = String.Empty
        Me.ctlTestTab.CssClass = String.Empty
        Me.ctlXmlTab.CssClass = String.Empty
    End Sub

    Private Sub UnvisibleAllPanels()
        Me.panelEdit.Visible = False
        Me.panelTest.Visible = False
        Me.panelXml.Visible = False
    End Sub

    ''' <summary>
    ''' The selected tab is marked only by the "TabSelected" CSS class; the other tabs have their
    ''' classes cleared first.
    ''' </summary>
    Private Sub SelectTab(ByVal tab As LinkButton)
        UnselectAllTabs()
        tab.CssClass = "TabSelected"
    End Sub

    ''' <summary>
    ''' Only one of the three panels is visible at a time.
    ''' </summary>
    Private Sub ShowPanel(ByVal webPanel As Panel)
        UnvisibleAllPanels()
        webPanel.Visible = True
    End Sub

    ''' <summary>
    ''' Shows the XML panel directly, without changing the tab styling. '&amp;', '&lt;' and '&gt;'
    ''' are replaced, so tags and entities display as text inside the &lt;pre&gt; block.
    ''' </summary>
    Private Sub LoadResultXml()
        Me.panelEdit.Visible = False
        Me.panelXml.Visible = True

        Dim xml As String = AuthorizationPolicyLoader.GetXml(Me._Policy)
        ' `&` must be replaced first; otherwise the `&` in the `&lt;` and `&gt;` produced below
        ' would be escaped again. For example, `<a>&b` becomes `&lt;a&gt;&amp;b`.
        xml = xml.Replace("&", "&amp;")
        xml = xml.Replace("<", "&lt;")
        xml = xml.Replace(">", "&gt;")
        Me.ctlXmlResult.Text = String.Format("<pre>{0}</pre>", xml)
    End Sub

    Private Sub ctlViewAvailableActions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlViewAvailableActions.Click
        Try
            ' Clearing the log first means this button starts a new test run. ExecuteAction with
            ' no id then recomputes the grids for the currently selected state and roles.
            Me.ClearExecutedActionsLog()
            Me.ExecuteAction()
        Catch ex As Exception
            Me.SetError(ex)
        End Try
    End Sub

    Private Overloads Sub ExecuteAction()
        Me.ExecuteAction(String.Empty)
    End Sub

    Private Overloads Sub ExecuteAction(ByVal actionId As String)
        ' With no states there is nothing to use as CurrentState, and with no roles the principal
        ' would have no roles to test. In both cases the grids are left as they are.
        If Me._Policy.States.Count = 0 Then Exit Sub
        If Me._Policy.Roles.Count = 0 Then Exit Sub

        ' The state dropdown's SelectedValue is used as the key into States, so the dropdown's
        ' values must be state ids.
        Me._Policy.CurrentState = Me._Policy.States(Me.ctlStateForView.SelectedValue)
        ' The principal combines the current Windows identity with the roles selected in the view
        ' list box, not with the user's real group memberships. An empty selection gives a
        ' principal with no roles.
        Me._Policy.CurrentPrincipal = New System.Security.Principal.GenericPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent(), Me.GetSelectedRoles())

        If actionId.Length > 0 Then
            ' The log entry is built before execution because its lookup uses the dropdown's
            ' state. Executing may move CurrentState to the rule's target state.
            Dim executedActionsLogEntry As String = Me.GetExecutedActionsLogEntry(actionId)
            Try
                Me._Policy.ExecuteAction(actionId)
            Catch ex As Exception
                Me.SetError(ex)
                ' A failed execution still writes a log line, but an empty one. Combined with the
                ' error shown by SetError, this marks the attempt.
                executedActionsLogEntry = String.Empty
            End Try
            Me.WriteExecutedActionsLogEntry(executedActionsLogEntry)
        End If

        ' Syncs the dropdown to the state the policy now holds, so a state change caused by an
        ' action shows in the view. The next ExecuteAction call then starts from the new state.
        Me.ctlStateForView.SelectedValue = Me._Policy.CurrentState.Id
        ' Both grids list all defined rules for the current principal and state, whatever their
        ' visibility or enabled flags. The flags are shown as columns instead of being used as
        ' filters.
        Me.ctlAvailableActions.DataSource = Me.MakeDataTable(_Policy.GetDefinedActionRules(VisibleOption.Any, EnabledOption.Any))
        Me.ctlAvailableActions.DataBind()

        Me.ctlAvailableProperties.DataSource = Me.MakeDataTable(_Policy.GetDefinedPropertyRules(VisibleOption.Any, EnabledOption.Any))
        Me.ctlAvailableProperties.DataBind()
    End Sub

    ''' <summary>
    ''' Flattens a rule collection into a table with the columns id, IsVisible and IsEnabled for
    ''' DataGrid binding. Each rule becomes one row.
    ''' </summary>
    Private Function MakeDataTable(ByVal source As Model.RuleCollectionBase) As DataTable
        Dim dt As DataTable
        dt = New DataTable

        dt.Columns.Add("id", GetType(String))
        dt.Columns.Add("IsVisible", GetType(Boolean))
        dt.Columns.Add("IsEnabled", GetType(Boolean))

        Dim rule As Model.RuleBase
        For Each rule In source
            AddRowToRulesTable(dt, rule)
        Next

        Return dt
    End Function

    Private Sub AddRowToRulesTable(ByVal dt As DataTable, ByVal rule As Model.RuleBase)


        ' Rules that are neither ActionRule nor PropertyRule get an empty id but still keep their
        ' two flags.
        Dim id As String = String.Empty
        If TypeOf rule Is Model.ActionRule Then
            id = CType(rule, Model.ActionRule).Action.Id
        End If

        If TypeOf rule Is Model.PropertyRule Then
            id = CType(rule, Model.PropertyRule).Property.Id
        End If

        Dim dr As DataRow
        dr = dt.NewRow
        dr.Item("id") = id
        dr.Item("IsVisible") = rule.IsVisible
        dr.Item("IsEnabled") = rule.IsEnabled

        dt.Rows.Add(dr)
    End Sub

    Private Sub ctlAvailableActions_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles ctlAvailableActions.ItemCommand
        Try
            ' Only Button clicks execute an action; other commands raised by the grid are ignored.
            If TypeOf e.CommandSource Is Button Then
                ' The action id is taken from the clicked row's first cell, so the grid's first
                ' rendered column must hold the id.
                Me.ExecuteAction(e.Item.Cells(0).Text)
            End If
        Catch ex As Exception
            Me.SetError(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Describes an execution by the rules that match the action for each selected role in the
    ''' dropdown's state. Matching rules' ToString results are joined with no separator. If nothing
    ''' matches, the result is just "Execute:".
    ''' </summary>
    Private Function GetExecutedActionsLogEntry(ByVal actionId As String) As String
        Dim actionRules As Model.ActionRuleCollection
        Dim result As StringBuilder
        result = New StringBuilder

        actionRules = Me._Policy.GetDefinedActionRules(VisibleOption.Any, EnabledOption.Any)

        Dim item As ListItem
        For Each item In Me.ctlRolesForView.Items
            If item.Selected Then
                Dim actionRule As Model.ActionRule
                ' The role is matched by the list item's Text, the same value GetSelectedRoles
                ' puts into the principal.
                actionRule = actionRules.Lookup(actionId, item.Text, Me.ctlStateForView.SelectedValue)
                If Not actionRule Is Nothing Then
                    result.Append(actionRule.ToString)
                End If
            End If
        Next

        Return String.Format("Execute:{0}", result.ToString)
    End Function

    Private Sub WriteExecutedActionsLogEntry(ByVal message As String)
        ' Appends rather than replaces, so because Label.Text lives in ViewState the log grows
        ' across postbacks until ClearExecutedActionsLog runs. The message is encoded, while the
        ' `<br>` separator is added afterwards and stays markup.
        Me.ctlExecutedActionsLog.Text &= String.Format("{0}<br>", Server.HtmlEncode(message))
    End Sub

    Private Sub ClearExecutedActionsLog()
        Me.ctlExecutedActionsLog.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Returns the Text of each selected item in selection order, giving the role names used for
    ''' the test principal. If nothing is selected, it returns an empty array.
    ''' </summary>
    Private Function GetSelectedRoles() As String()
        Dim roles As New ArrayList
        Dim item As ListItem
        For Each item In Me.ctlRolesForView.Items
            If item.Selected = True Then
                roles.Add(item.Text)
            End If
        Next

        Return CType(roles.ToArray(GetType(String)), String())
    End Function

    Private Sub ctlLoadXmlFromXmlSource_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctlLoadXmlFromXmlSource.Click
        Try
            ' If parsing throws, `_Policy` keeps its previous value and only the error is shown.
            Me._Policy = AuthorizationPolicyLoader.LoadFromXml(Me.ctlXmlSource.Text)
            ' The result XML is regenerated from the parsed policy, so it shows the loader's
            ' normalised form rather than the text that was pasted in.
            Me.LoadResultXml()
            Me.PopulateControls()
        Catch ex As Exception
            SetError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the policy only for the current request; it is rebuilt from ViewState in every
    ''' Page_Load.
    ''' </summary>
    Private _Policy As AuthorizationPolicy
    ''' <summary>
    ''' This ViewState key connects LoadPolicy with Page_PreRender; both must use the same key.
    ''' </summary>
    Private Const PolicyXmlViewStateKey As String = "_Policy"

End Class
