Imports Xunit

Public Class MainFormTests
    Implements IClassFixture(Of WebHost)

    Private _page As WebForm

    Public Sub New(ByVal host As WebHost)
        _page = New WebForm(host.BaseUrl)
        _page.Get("MainForm.aspx")
    End Sub

    <Fact>
    Public Sub FirstPageListsDefaultPolicy()
        Assert.Equal(New String() {"Author", "Reviewer"}, _page.Options("ctlRolesPanel_ctlList"))
        Assert.Equal(7, _page.Options("ctlStatesPanel_ctlList").Length)
        Assert.Contains("Save: Author in New -> Draft", _page.Options("ctlActionRules"))
        Assert.Contains("title: Author in New", _page.Options("ctlPropertyRules"))
    End Sub

    <Fact>
    Public Sub ListPanelsAddAndRemove()
        For Each panel As String In New String() {"ctlRolesPanel", "ctlStatesPanel", "ctlActionsPanel", "ctlPropertiesPanel"}
            _page.Post(panel & "$ctlAdd", panel & "$ctlNewName", "Extra")
            Assert.Contains("Extra", _page.Options(panel & "_ctlList"))
            _page.Post(panel & "$ctlRemove", panel & "$ctlList", "Extra")
            Assert.DoesNotContain("Extra", _page.Options(panel & "_ctlList"))
        Next
        _page.Post("ctlActionsPanel$ctlRemove", "ctlActionsPanel$ctlList", "Save")
        Assert.DoesNotContain("Save: Author in New -> Draft", _page.Options("ctlActionRules"))
        _page.Post("ctlStatesPanel$ctlAdd", "ctlStatesPanel$ctlNewName", "Draft")
        Assert.Contains("Draft", _page.Text("ctlError"))
        Assert.Equal(7, _page.Options("ctlStatesPanel_ctlList").Length)
    End Sub

    <Fact>
    Public Sub RulesAddAndRemove()
        _page.Post("ctlAddActionRule", "ctlActionForActionRule", "Lock", "ctlRoleForActionRule", "Reviewer",
            "ctlStateForActionRule", "Draft", "ctlTargetStateForActionRule", "Locked")
        Assert.Contains("Lock: Reviewer in Draft -> Locked", _page.Options("ctlActionRules"))
        _page.Post("ctlRemoveActionRule", "ctlActionRules", "Lock: Reviewer in Draft -> Locked")
        Assert.DoesNotContain("Lock: Reviewer in Draft -> Locked", _page.Options("ctlActionRules"))

        _page.Post("ctlAddPropertyRule", "ctlPropertyForPropertyRule", "content", "ctlRoleForPropertyRule", "Reviewer",
            "ctlStateForPropertyRule", "Approved")
        Assert.Contains("content: Reviewer in Approved", _page.Options("ctlPropertyRules"))
        _page.Post("ctlRemovePropertyRule", "ctlPropertyRules", "content: Reviewer in Approved")
        Assert.DoesNotContain("content: Reviewer in Approved", _page.Options("ctlPropertyRules"))
    End Sub

    <Fact>
    Public Sub ClearAndReset()
        _page.Post("ctlClearModel")
        Assert.Empty(_page.Options("ctlStatesPanel_ctlList"))
        Assert.Empty(_page.Options("ctlPropertyRules"))
        _page.Post("ctlReset")
        Assert.Equal(7, _page.Options("ctlStatesPanel_ctlList").Length)
        Assert.Equal(14, _page.Options("ctlPropertyRules").Length)
    End Sub

    <Fact>
    Public Sub TestTabListsEveryRuleAndExecutes()
        _page.Post("target:ctlTestTab")
        _page.Post("ctlViewAvailableActions", "ctlRolesForView", "Author", "ctlStateForView", "Released")
        ' This page lists the rules whatever their flags: the title rule in Released is not enabled.
        Assert.Contains("<td>title</td>", _page.Html)
        _page.Post(_page.ExecuteButton("Cancel"))
        Assert.Equal("Draft", _page.Fields()("ctlStateForView"))
        Assert.Contains("Cancel: Author in Released -> Draft", _page.Text("ctlExecutedActionsLog"))
        Assert.NotNull(_page.ExecuteButton("Lock"))
    End Sub

    <Fact>
    Public Sub XmlTabShowsLoadsAndDownloads()
        _page.Post("target:ctlXmlTab")
        Assert.Contains("&lt;authorizationPolicy id=""DocumentPolicy""", _page.Html)

        _page.Post("ctlLoadXmlFromXmlSource", "ctlXmlSource", "<authorizationPolicy id='p'><role id='Boss'/><state id='Only'/></authorizationPolicy>")
        Assert.Contains("&lt;role id=""Boss"" /&gt;", _page.Html)
        _page.Post("ctlLoadXmlFromXmlSource", "ctlXmlSource", "<authorizationPolicy")
        Assert.NotEqual("", _page.Text("ctlError"))
        Assert.Contains("&lt;role id=""Boss"" /&gt;", _page.Html)

        _page.Post("ctlDownloadXML")
        Assert.Contains("window.open('DownloadXml.aspx')", _page.Html)
        _page.Get("DownloadXml.aspx")
        Assert.StartsWith("text/xml", _page.ContentType)
        Assert.Contains("<role id=""Boss"" />", _page.Html)
    End Sub
End Class
