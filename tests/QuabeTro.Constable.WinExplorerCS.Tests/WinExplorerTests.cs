/*
 * Runs the Windows Forms explorer in process and drives it through its controls as a user would,
 * checking that lists, combo boxes and the policy behind them stay in step. The main form is
 * created by reflection from the assembly that holds PanelBase, shown when the test class is built
 * and closed in Dispose; xUnit builds a new instance for each test, so each test starts with a
 * fresh form. Controls are found by name anywhere below a parent, and after each click or raised
 * event Application.DoEvents lets queued messages run before the checks.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using QuabeTro.Constable.WinExplorerCS;
using Xunit;

namespace QuabeTro.Constable.WinExplorerCS.Tests
{
	/// <summary>
	/// The real WinExplorer form, shown under the X display, driven through its controls.
	/// </summary>
	public class WinExplorerTests : IDisposable
	{
		private Form _form = (Form)Activator.CreateInstance(typeof(PanelBase).Assembly.GetType("QuabeTro.Constable.WinExplorerCS.WinExplorer"));

		public WinExplorerTests()
		{
			_form.Show();
			Application.DoEvents();
		}

		public void Dispose()
		{
			_form.Close();
			_form.Dispose();
		}

		private T Find<T>(Control parent, string name) where T : Control
		{
			// Takes the first match of a search through all descendants; a missing name throws
			// IndexOutOfRangeException, which fails the test.
			return (T)parent.Controls.Find(name, true)[0];
		}

		private Control Panel(string name)
		{
			return Find<Control>(_form, name);
		}

		private static void Click(Control parent, string button)
		{
			((Button)parent.Controls.Find(button, true)[0]).PerformClick();
			Application.DoEvents();
		}

		private static void Raise(Control control, string method)
		{
			// Calls a protected On method by reflection to raise the event as if the user had
			// caused it.
			control.GetType().GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(control, new object[] { EventArgs.Empty });
			Application.DoEvents();
		}

		private static string[] Items(ListControl list)
		{
			// ListBox and ComboBox keep items in different collection types that are both IList;
			// each text is the item's ToString.
			System.Collections.IList items = list is ListBox ? (System.Collections.IList)((ListBox)list).Items : ((ComboBox)list).Items;
			string[] texts = new string[items.Count];
			for (int i = 0; i < texts.Length; i++)
				texts[i] = items[i].ToString();
			return texts;
		}

		private static void Pick(ComboBox combo, string text)
		{
			// A text not in the list gives index -1, which clears the selection.
			combo.SelectedIndex = Array.IndexOf(Items(combo), text);
		}

		private Form Editor()
		{
			// The editor is any visible open form other than the main one; null when none is open.
			foreach (Form form in Application.OpenForms)
			{
				if (form != _form && form.Visible)
					return form;
			}
			return null;
		}

		[Fact]
		public void ListPanelsAddRemoveAndClearAll()
		{
			foreach (string name in new string[] { "ctlRoles", "ctlStates", "ctlActions", "ctlProperties" })
			{
				Control panel = Panel(name);
				ListBox list = Find<ListBox>(panel, "ctlList");
				int count = list.Items.Count;
				// An empty name is ignored by the add button, so the count stays the same.
				Find<TextBox>(panel, "ctlNewText").Text = "";
				Click(panel, "ctlAdd");
				Assert.Equal(count, list.Items.Count);
				Find<TextBox>(panel, "ctlNewText").Text = "Extra";
				Click(panel, "ctlAdd");
				Assert.Contains("Extra", Items(list));
				// Extra was added last, so it is at the end of the list.
				list.SelectedIndex = list.Items.Count - 1;
				Click(panel, "ctlRemove");
				Assert.DoesNotContain("Extra", Items(list));
			}
			// A new role shows up at once among the role choices of both rule panels.
			Find<TextBox>(Panel("ctlRoles"), "ctlNewText").Text = "Editor";
			Click(Panel("ctlRoles"), "ctlAdd");
			Assert.Contains("Editor", Items(Find<ComboBox>(Panel("ctlActionRules"), "ctlRole")));
			Assert.Contains("Editor", Items(Find<ComboBox>(Panel("ctlPropertyRules"), "ctlRole")));

			// Clear all on the states panel empties the list, the target state choices and every
			// action rule, since each rule names a state.
			Click(Panel("ctlStates"), "ctlClearAll");
			Assert.Empty(Find<ListBox>(Panel("ctlStates"), "ctlList").Items);
			Assert.Empty(Find<ComboBox>(Panel("ctlActionRules"), "ctlTargetState").Items);
			Assert.Empty(((PanelBase)Panel("ctlStates")).Policy.ActionRules);
		}

		[Fact]
		public void NameEditorWritesBackOnDeactivate()
		{
			Control panel = Panel("ctlActions");
			ListBox list = Find<ListBox>(panel, "ctlList");
			// Index 1 of the actions list is Save, as the later lookup shows.
			list.SelectedIndex = 1;
			Raise(list, "OnDoubleClick");
			Form editor = Editor();
			Find<TextBox>(editor, "ctlName").Text = "Save the document";
			Find<TextBox>(editor, "ctlDescription").Text = "Keeps a draft";
			// The editor writes its fields back when it loses activation, so raising OnDeactivate
			// commits the edit.
			Raise(editor, "OnDeactivate");
			Model.Action save = ((PanelBase)panel).Policy.Actions["Save"];
			Assert.Equal("Save the document", save.Name);
			Assert.Equal("Keeps a draft", save.Description);
		}

		[Fact]
		public void RulePanelsAddRemoveClearAllAndRuleEditor()
		{
			Control actions = Panel("ctlActionRules");
			ListBox list = Find<ListBox>(actions, "ctlList");
			Pick(Find<ComboBox>(actions, "ctlAction"), "Lock");
			Pick(Find<ComboBox>(actions, "ctlRole"), "Reviewer");
			Pick(Find<ComboBox>(actions, "ctlState"), "Draft");
			Pick(Find<ComboBox>(actions, "ctlTargetState"), "Locked");
			Click(actions, "ctlAdd");
			Assert.Contains("Lock: Reviewer in Draft -> Locked", Items(list));
			list.SelectedIndex = list.Items.Count - 1;
			Click(actions, "ctlRemove");
			Assert.DoesNotContain("Lock: Reviewer in Draft -> Locked", Items(list));

			list.SelectedIndex = 0;
			// Double-clicking the first rule opens its editor; clearing both check boxes and
			// deactivating sets the rule's flags.
			Raise(list, "OnDoubleClick");
			Form editor = Editor();
			Find<CheckBox>(editor, "ctlIsVisible").Checked = false;
			Find<CheckBox>(editor, "ctlIsEnabled").Checked = false;
			Raise(editor, "OnDeactivate");
			Model.ActionRule rule = ((PanelBase)actions).Policy.ActionRules[0];
			Assert.False(rule.IsVisible);
			Assert.False(rule.IsEnabled);

			Control properties = Panel("ctlPropertyRules");
			Pick(Find<ComboBox>(properties, "ctlProperty"), "content");
			Pick(Find<ComboBox>(properties, "ctlRole"), "Reviewer");
			Pick(Find<ComboBox>(properties, "ctlState"), "Approved");
			Click(properties, "ctlAdd");
			ListBox propertyList = Find<ListBox>(properties, "ctlList");
			Assert.Contains("content: Reviewer in Approved", Items(propertyList));
			propertyList.SelectedIndex = propertyList.Items.Count - 1;
			Click(properties, "ctlRemove");
			Assert.DoesNotContain("content: Reviewer in Approved", Items(propertyList));
			Click(properties, "ctlClearAll");
			Assert.Empty(propertyList.Items);
		}

		[Fact]
		public void ClearAndReset()
		{
			Click(_form, "ctlClearModel");
			Assert.Empty(Find<ListBox>(Panel("ctlRoles"), "ctlList").Items);
			Assert.Empty(Find<ListBox>(Panel("ctlActionRules"), "ctlList").Items);
			Click(_form, "ctlResetModel");
			Assert.Equal(2, Find<ListBox>(Panel("ctlRoles"), "ctlList").Items.Count);
			Assert.Equal(13, Find<ListBox>(Panel("ctlActionRules"), "ctlList").Items.Count);
		}

		[Fact]
		public void TestTabViewsAndExecutes()
		{
			// Index 1 is the test tab; DoEvents lets the tab change take effect before the panel
			// is used.
			Find<TabControl>(_form, "TabStrip").SelectedIndex = 1;
			Application.DoEvents();
			Control panel = Panel("ctlTestPanel");
			ListBox roles = Find<ListBox>(panel, "ctlCurrentRoles");
			roles.SetSelected(Array.IndexOf(Items(roles), "Author"), true);
			ComboBox state = Find<ComboBox>(panel, "ctlCurrentState");
			Pick(state, "Draft");
			Click(panel, "ctlView");
			Control grid = Find<Control>(panel, "ctlCurrentActionRules");
			Button lockButton = null;
			int buttons = 0;
			// Only buttons are counted; each button's Tag holds the id of its action, which is how
			// the Lock button is found.
			foreach (Control control in grid.Controls)
			{
				if (!(control is Button))
					continue;
				buttons++;
				if ((string)control.Tag == "Lock")
					lockButton = (Button)control;
			}
			// Save, SaveAndRelease, Delete and Lock; title and content below a header row.
			Assert.Equal(4, buttons);
			Assert.Equal(9, Find<Control>(panel, "ctlCurrentPropertyRules").Controls.Count);
			lockButton.PerformClick();
			Application.DoEvents();
			// Executing moves the state combo to the rule's target and logs the rule with an
			// Execute: prefix.
			Assert.Equal("Locked", state.SelectedItem.ToString());
			Assert.Contains("Execute:Lock: Author in Draft -> Locked", Find<TextBox>(panel, "ctlExecutedActionsLog").Text);
		}

		[Fact]
		public void XmlTabShowsAndLoadReplacesEveryPanel()
		{
			// Index 2 is the XML tab.
			Find<TabControl>(_form, "TabStrip").SelectedIndex = 2;
			Application.DoEvents();
			Control panel = Panel("ctlXmlPanel");
			Assert.Contains("<authorizationPolicy id=\"DocumentPolicy\"", Find<TextBox>(panel, "ctlCurrentXml").Text);
			Find<TextBox>(panel, "ctlXmlToLoad").Text = "<authorizationPolicy id='p'><role id='Boss'/><state id='Only'/></authorizationPolicy>";
			// Loading replaces the policy behind every panel: roles, the test panel's states and
			// the action rules all follow the loaded XML.
			Click(panel, "ctlLoadXml");
			Assert.Contains("<role id=\"Boss\" />", Find<TextBox>(panel, "ctlCurrentXml").Text);
			Assert.Equal(new string[] { "Boss" }, Items(Find<ListBox>(Panel("ctlRoles"), "ctlList")));
			Assert.Equal(new string[] { "Only" }, Items(Find<ComboBox>(Panel("ctlTestPanel"), "ctlCurrentState")));
			Assert.Empty(Find<ListBox>(Panel("ctlActionRules"), "ctlList").Items);
		}
	}
}
