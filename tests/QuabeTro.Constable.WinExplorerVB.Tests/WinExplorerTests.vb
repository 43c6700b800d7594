Imports System.Reflection
Imports System.Windows.Forms
Imports QuabeTro.Constable.WinExplorerVB
Imports Xunit

''' <summary>
''' The real WinExplorer form, shown under the X display, driven through its controls.
''' </summary>
Public Class WinExplorerTests
    Implements IDisposable

    Private _form As New WinExplorer()

    Public Sub New()
        _form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Close()
        _form.Dispose()
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function

    Private Function Panel(ByVal name As String) As Control
        Return Find(Of Control)(_form, name)
    End Function

    Private Shared Sub Click(ByVal parent As Control, ByVal button As String)
        Find(Of Button)(parent, button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Shared Sub Raise(ByVal control As Control, ByVal method As String)
        control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, New Object() {EventArgs.Empty})
        Application.DoEvents()
    End Sub

    Private Shared Function Items(ByVal list As ListControl) As String()
        Dim source As IList
        If TypeOf list Is ListBox Then
            source = CType(list, ListBox).Items
        Else
            source = CType(list, ComboBox).Items
        End If
        Dim texts(source.Count - 1) As String
        For i As Integer = 0 To source.Count - 1
            texts(i) = source(i).ToString()
        Next
        Return texts
    End Function

    Private Shared Sub Pick(ByVal combo As ComboBox, ByVal text As String)
        combo.SelectedIndex = Array.IndexOf(Items(combo), text)
    End Sub

    Private Function Editor() As Form
        For Each form As Form In Application.OpenForms
            If form IsNot _form AndAlso form.Visible Then Return form
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ListPanelsAddRemoveAndClearAll()
        For Each name As String In New String() {"ctlRoles", "ctlStates", "ctlActions", "ctlProperties"}
            Dim listPanel As Control = Panel(name)
            Dim list As ListBox = Find(Of ListBox)(listPanel, "ctlList")
            Dim count As Integer = list.Items.Count
            Find(Of TextBox)(listPanel, "ctlNewText").Text = ""
            Click(listPanel, "ctlAdd")
            Assert.Equal(count, list.Items.Count)
            Find(Of TextBox)(listPanel, "ctlNewText").Text = "Extra"
            Click(listPanel, "ctlAdd")
            Assert.Contains("Extra", Items(list))
            list.SelectedIndex = list.Items.Count - 1
            Click(listPanel, "ctlRemove")
            Assert.DoesNotContain("Extra", Items(list))
        Next
        Find(Of TextBox)(Panel("ctlStates"), "ctlNewText").Text = "Archived"
        Click(Panel("ctlStates"), "ctlAdd")
        Assert.Contains("Archived", Items(Find(Of ComboBox)(Panel("ctlActionRules"), "ctlTargetState")))
        Assert.Contains("Archived", Items(Find(Of ComboBox)(Panel("ctlTestPanel"), "ctlCurrentState")))

        Click(Panel("ctlRoles"), "ctlClearAll")
        Assert.Empty(Find(Of ListBox)(Panel("ctlRoles"), "ctlList").Items)
        Assert.Empty(Find(Of ComboBox)(Panel("ctlPropertyRules"), "ctlRole").Items)
        Assert.Empty(CType(Panel("ctlRoles"), PanelBase).Policy.PropertyRules)
    End Sub

    <Fact>
    Public Sub NameEditorWritesBackOnDeactivate()
        Dim listPanel As Control = Panel("ctlStates")
        Dim list As ListBox = Find(Of ListBox)(listPanel, "ctlList")
        list.SelectedIndex = 4
        Raise(list, "OnDoubleClick")
        Dim nameEditor As Form = Editor()
        Find(Of TextBox)(nameEditor, "ctlName").Text = "Under review"
        Find(Of TextBox)(nameEditor, "ctlDescription").Text = "A reviewer has it"
        Raise(nameEditor, "OnDeactivate")
        Dim inReview As Model.State = CType(listPanel, PanelBase).Policy.States("InReview")
        Assert.Equal("Under review", inReview.Name)
        Assert.Equal("A reviewer has it", inReview.Description)
    End Sub

    <Fact>
    Public Sub RulePanelsAddRemoveClearAllAndRuleEditor()
        Dim properties As Control = Panel("ctlPropertyRules")
        Dim list As ListBox = Find(Of ListBox)(properties, "ctlList")
        Pick(Find(Of ComboBox)(properties, "ctlProperty"), "content")
        Pick(Find(Of ComboBox)(properties, "ctlRole"), "Reviewer")
        Pick(Find(Of ComboBox)(properties, "ctlState"), "Approved")
        Click(properties, "ctlAdd")
        Assert.Contains("content: Reviewer in Approved", Items(list))
        list.SelectedIndex = list.Items.Count - 1
        Click(properties, "ctlRemove")
        Assert.DoesNotContain("content: Reviewer in Approved", Items(list))

        list.SelectedIndex = 0
        Raise(list, "OnDoubleClick")
        Dim ruleEditor As Form = Editor()
        Find(Of CheckBox)(ruleEditor, "ctlIsVisible").Checked = False
        Raise(ruleEditor, "OnDeactivate")
        Assert.False(CType(properties, PanelBase).Policy.PropertyRules(0).IsVisible)
        Assert.True(CType(properties, PanelBase).Policy.PropertyRules(0).IsEnabled)

        Dim actions As Control = Panel("ctlActionRules")
        Dim actionList As ListBox = Find(Of ListBox)(actions, "ctlList")
        Pick(Find(Of ComboBox)(actions, "ctlAction"), "Reject")
        Pick(Find(Of ComboBox)(actions, "ctlRole"), "Author")
        Pick(Find(Of ComboBox)(actions, "ctlState"), "Released")
        Pick(Find(Of ComboBox)(actions, "ctlTargetState"), "Rejected")
        Click(actions, "ctlAdd")
        Assert.Contains("Reject: Author in Released -> Rejected", Items(actionList))
        actionList.SelectedIndex = actionList.Items.Count - 1
        Click(actions, "ctlRemove")
        Assert.DoesNotContain("Reject: Author in Released -> Rejected", Items(actionList))
        Click(actions, "ctlClearAll")
        Assert.Empty(actionList.Items)
    End Sub

    <Fact>
    Public Sub ClearAndReset()
        Click(_form, "ctlClearModel")
        Assert.Empty(Find(Of ListBox)(Panel("ctlStates"), "ctlList").Items)
        Assert.Empty(Find(Of ListBox)(Panel("ctlPropertyRules"), "ctlList").Items)
        Click(_form, "ctlResetModel")
        Assert.Equal(7, Find(Of ListBox)(Panel("ctlStates"), "ctlList").Items.Count)
        Assert.Equal(14, Find(Of ListBox)(Panel("ctlPropertyRules"), "ctlList").Items.Count)
    End Sub

    <Fact>
    Public Sub TestTabViewsAndExecutes()
        Find(Of TabControl)(_form, "TabStrip").SelectedIndex = 1
        Application.DoEvents()
        Dim testPanel As Control = Panel("ctlTestPanel")
        Dim roles As ListBox = Find(Of ListBox)(testPanel, "ctlCurrentRoles")
        roles.SetSelected(Array.IndexOf(Items(roles), "Reviewer"), True)
        Dim state As ComboBox = Find(Of ComboBox)(testPanel, "ctlCurrentState")
        Pick(state, "Released")
        Click(testPanel, "ctlView")
        Dim review As Button = Nothing
        Dim buttons As Integer = 0
        For Each control As Control In Find(Of Control)(testPanel, "ctlCurrentActionRules").Controls
            If Not TypeOf control Is Button Then Continue For
            buttons += 1
            If CStr(control.Tag) = "Review" Then review = CType(control, Button)
        Next
        Assert.Equal(1, buttons)
        ' The reviewer may not change title or content in Released: the grid keeps its header alone.
        Assert.Equal(3, Find(Of Control)(testPanel, "ctlCurrentPropertyRules").Controls.Count)
        review.PerformClick()
        Application.DoEvents()
        Assert.Equal("InReview", state.SelectedItem.ToString())
        Assert.True(review.IsDisposed)
        Assert.Contains("Execute:Review: Reviewer in Released -> InReview", Find(Of TextBox)(testPanel, "ctlExecutedActionsLog").Text)
    End Sub

    <Fact>
    Public Sub XmlTabShowsAndLoadReplacesEveryPanel()
        Find(Of TabControl)(_form, "TabStrip").SelectedIndex = 2
        Application.DoEvents()
        Dim xmlPanel As Control = Panel("ctlXmlPanel")
        Assert.Contains("<authorizationPolicy id=""DocumentPolicy""", Find(Of TextBox)(xmlPanel, "ctlCurrentXml").Text)
        Find(Of TextBox)(xmlPanel, "ctlXmlToLoad").Text = "<authorizationPolicy id='p'><role id='Boss'/><state id='Only'/><action id='Go'/></authorizationPolicy>"
        Click(xmlPanel, "ctlLoadXml")
        Assert.Contains("<action id=""Go"" />", Find(Of TextBox)(xmlPanel, "ctlCurrentXml").Text)
        Assert.Equal(New String() {"Go"}, Items(Find(Of ListBox)(Panel("ctlActions"), "ctlList")))
        Assert.Equal(New String() {"Boss"}, Items(Find(Of ListBox)(Panel("ctlTestPanel"), "ctlCurrentRoles")))
        Assert.Empty(Find(Of ListBox)(Panel("ctlPropertyRules"), "ctlList").Items)
    End Sub
End Class
