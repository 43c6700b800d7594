/*
 * Drives the web explorer page over HTTP the way a browser would, checking what its lists, error
 * text and tabs show after each postback. One WebHost serves every test in the class, while each
 * test gets a new WebForm with an empty cookie container that loads MainForm.aspx in the
 * constructor. Elements are read by their ids, where nested control names are joined with
 * underscores, while posted field names join them with dollar signs.
 */
using System;
using Xunit;

namespace QuabeTro.Constable.WebExplorerCS.Tests
{
	public class MainFormTests : IClassFixture<WebHost>
	{
		private WebForm _page;

		public MainFormTests(WebHost host)
		{
			_page = new WebForm(host.BaseUrl);
			_page.Get("MainForm.aspx");
		}

		[Fact]
		public void FirstPageListsDefaultPolicy()
		{
			Assert.Equal(new string[] { "Author", "Reviewer" }, _page.Options("ctlRolesPanel_ctlList"));
			// The default policy loads 7 states.
			Assert.Equal(7, _page.Options("ctlStatesPanel_ctlList").Length);
			Assert.Contains("Save: Author in New -> Draft", _page.Options("ctlActionRules"));
			Assert.Contains("title: Author in New", _page.Options("ctlPropertyRules"));
		}

		[Fact]
		public void ListPanelsAddAndRemove()
		{
			foreach (string panel in new string[] { "ctlRolesPanel", "ctlStatesPanel", "ctlActionsPanel", "ctlPropertiesPanel" })
			{
				// Each panel adds Extra through its add button with the name typed in, then
				// removes it by posting it as the selected list item.
				_page.Post(panel + "$ctlAdd", panel + "$ctlNewName", "Extra");
				Assert.Contains("Extra", _page.Options(panel + "_ctlList"));
				_page.Post(panel + "$ctlRemove", panel + "$ctlList", "Extra");
				Assert.DoesNotContain("Extra", _page.Options(panel + "_ctlList"));
			}
			// Removing a state on the page also removes the rules that use it, as in the model.
			_page.Post("ctlStatesPanel$ctlRemove", "ctlStatesPanel$ctlList", "Draft");
			Assert.DoesNotContain("Save: Author in New -> Draft", _page.Options("ctlActionRules"));
			// Adding a role that already exists shows an error naming it and leaves the roles list
			// unchanged.
			_page.Post("ctlRolesPanel$ctlAdd", "ctlRolesPanel$ctlNewName", "Author");
			Assert.Contains("Author", _page.Text("ctlError"));
			Assert.Equal(new string[] { "Author", "Reviewer" }, _page.Options("ctlRolesPanel_ctlList"));
		}

		[Fact]
		public void RulesAddAndRemove()
		{
			_page.Post("ctlAddActionRule", "ctlActionForActionRule", "Lock", "ctlRoleForActionRule", "Reviewer",
				"ctlStateForActionRule", "Draft", "ctlTargetStateForActionRule", "Locked");
			string[] rules = _page.Options("ctlActionRules");
			Assert.Equal("Lock: Reviewer in Draft -> Locked", rules[rules.Length - 1]);
			_page.Post("ctlRemoveActionRule", "ctlActionRules", "Lock: Reviewer in Draft -> Locked");
			Assert.DoesNotContain("Lock: Reviewer in Draft -> Locked", _page.Options("ctlActionRules"));

			_page.Post("ctlAddPropertyRule", "ctlPropertyForPropertyRule", "content", "ctlRoleForPropertyRule", "Reviewer",
				"ctlStateForPropertyRule", "Approved");
			Assert.Contains("content: Reviewer in Approved", _page.Options("ctlPropertyRules"));
			_page.Post("ctlRemovePropertyRule", "ctlPropertyRules", "content: Reviewer in Approved");
			Assert.DoesNotContain("content: Reviewer in Approved", _page.Options("ctlPropertyRules"));

			// Save for Author in New already exists, so this add is refused with an error and the
			// list keeps its 13 rules.
			_page.Post("ctlAddActionRule", "ctlActionForActionRule", "Save", "ctlRoleForActionRule", "Author",
				"ctlStateForActionRule", "New", "ctlTargetStateForActionRule", "Locked");
			Assert.NotEqual("", _page.Text("ctlError"));
			Assert.Equal(13, _page.Options("ctlActionRules").Length);
		}

		[Fact]
		public void ClearAndReset()
		{
			_page.Post("ctlClearModel");
			Assert.Empty(_page.Options("ctlRolesPanel_ctlList"));
			Assert.Empty(_page.Options("ctlActionRules"));
			_page.Post("ctlReset");
			Assert.Equal(2, _page.Options("ctlRolesPanel_ctlList").Length);
			Assert.Equal(13, _page.Options("ctlActionRules").Length);
		}

		[Fact]
		public void TestTabViewsAndExecutes()
		{
			// A target: button posts back the way a link button does, here to switch tabs.
			_page.Post("target:ctlTestTab");
			_page.Post("ctlViewAvailableActions", "ctlRolesForView", "Author", "ctlStateForView", "Draft");
			Assert.NotNull(_page.ExecuteButton("Lock"));
			Assert.Contains("<td>title</td>", _page.Html);
			// Posting the Execute button of the Lock row moves the viewed state to Locked, after
			// which Unlock is offered and Save is not.
			_page.Post(_page.ExecuteButton("Lock"));
			Assert.Equal("Locked", _page.Fields()["ctlStateForView"]);
			Assert.Contains("Lock: Author in Draft -> Locked", _page.Text("ctlExecutedActionsLog"));
			Assert.NotNull(_page.ExecuteButton("Unlock"));
			Assert.Null(_page.ExecuteButton("Save"));
		}

		[Fact]
		public void XmlTabShowsLoadsAndDownloads()
		{
			_page.Post("target:ctlXmlTab");
			// The XML is shown HTML-encoded inside the page, hence the &lt; in the expected text.
			Assert.Contains("&lt;authorizationPolicy id=\"DocumentPolicy\"", _page.Html);

			_page.Post("ctlLoadXmlFromXmlSource", "ctlXmlSource", "<authorizationPolicy id='p'><role id='Boss'/><state id='Only'/></authorizationPolicy>");
			Assert.Contains("&lt;role id=\"Boss\" /&gt;", _page.Html);
			// Malformed XML reports an error and keeps the policy that was loaded before.
			_page.Post("ctlLoadXmlFromXmlSource", "ctlXmlSource", "<authorizationPolicy");
			Assert.NotEqual("", _page.Text("ctlError"));
			Assert.Contains("&lt;role id=\"Boss\" /&gt;", _page.Html);

			// The download button answers with a script that opens DownloadXml.aspx; fetching it
			// with the same cookies returns the loaded policy as XML.
			_page.Post("ctlDownloadXML");
			Assert.Contains("window.open('DownloadXml.aspx')", _page.Html);
			_page.Get("DownloadXml.aspx");
			Assert.StartsWith("text/xml", _page.ContentType);
			Assert.Contains("<role id=\"Boss\" />", _page.Html);
		}
	}
}
