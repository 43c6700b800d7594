/*
 * Edits and tests an authorization policy made of roles, states, actions, properties and the rules
 * that tie them together. Between requests the policy lives only as XML in view state: Page_Load
 * rebuilds it with LoadPolicy, click handlers change it, and Page_PreRender writes it back, so a
 * change is kept only because PreRender runs after the handlers. Most edits end in
 * PopulateControls, which rebinds every list and refreshes the test grids through ExecuteAction.
 * Each handler catches its own exceptions and shows them through SetError instead of letting them
 * propagate.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Security.Principal;
using System.Text;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using QuabeTro.Constable;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable.WebExplorerCS
{
	public class MainForm : System.Web.UI.Page
	{
		protected System.Web.UI.WebControls.LinkButton ctlEditTab;
		protected System.Web.UI.WebControls.LinkButton ctlTestTab;
		protected System.Web.UI.WebControls.LinkButton ctlXmlTab;
		protected System.Web.UI.WebControls.Label Label5;
		protected System.Web.UI.WebControls.Label Label9;
		protected System.Web.UI.WebControls.Label Label8;
		protected System.Web.UI.WebControls.Label Label10;
		protected System.Web.UI.WebControls.Label Label11;
		protected System.Web.UI.WebControls.Label Label7;
		protected System.Web.UI.WebControls.Label Label20;
		protected System.Web.UI.WebControls.DropDownList ctlActionForActionRule;
		protected System.Web.UI.WebControls.DropDownList ctlRoleForActionRule;
		protected System.Web.UI.WebControls.DropDownList ctlStateForActionRule;
		protected System.Web.UI.WebControls.DropDownList ctlTargetStateForActionRule;
		protected System.Web.UI.WebControls.CheckBox ctlActionRuleIsVisible;
		protected System.Web.UI.WebControls.CheckBox ctlActionRuleIsEnabled;
		protected System.Web.UI.WebControls.Button ctlAddActionRule;
		protected System.Web.UI.WebControls.ListBox ctlActionRules;
		protected System.Web.UI.WebControls.Button ctlRemoveActionRule;
		protected System.Web.UI.WebControls.Label Label6;
		protected System.Web.UI.WebControls.Label Label12;
		protected System.Web.UI.WebControls.Label Label13;
		protected System.Web.UI.WebControls.Label Label14;
		protected System.Web.UI.WebControls.Label Label15;
		protected System.Web.UI.WebControls.Label Label16;
		protected System.Web.UI.WebControls.DropDownList ctlPropertyForPropertyRule;
		protected System.Web.UI.WebControls.DropDownList ctlRoleForPropertyRule;
		protected System.Web.UI.WebControls.DropDownList ctlStateForPropertyRule;
		protected System.Web.UI.WebControls.CheckBox ctlPropertyRuleIsVisible;
		protected System.Web.UI.WebControls.CheckBox ctlPropertyRuleIsEnabled;
		protected System.Web.UI.WebControls.Button ctlAddPropertyRule;
		protected System.Web.UI.WebControls.ListBox ctlPropertyRules;
		protected System.Web.UI.WebControls.Button ctlRemovePropertyRule;
		protected System.Web.UI.WebControls.Button ctlReset;
		protected System.Web.UI.WebControls.Button ctlClearModel;
		protected System.Web.UI.WebControls.Panel panelEdit;
		protected System.Web.UI.WebControls.Label Label18;
		protected System.Web.UI.WebControls.Label Label2;
		protected System.Web.UI.WebControls.Label Label1;
		protected System.Web.UI.WebControls.ListBox ctlRolesForView;
		protected System.Web.UI.WebControls.DropDownList ctlStateForView;
		protected System.Web.UI.WebControls.Button ctlViewAvailableActions;
		protected System.Web.UI.WebControls.DataGrid ctlAvailableActions;
		protected System.Web.UI.WebControls.DataGrid ctlAvailableProperties;
		protected System.Web.UI.WebControls.Label Label3;
		protected System.Web.UI.WebControls.Label ctlExecutedActionsLog;
		protected System.Web.UI.WebControls.Panel panelTest;
		protected System.Web.UI.WebControls.Label Label4;
		protected System.Web.UI.WebControls.Button ctlLoadXmlFromXmlSource;
		protected System.Web.UI.WebControls.TextBox ctlXmlSource;
		protected System.Web.UI.WebControls.Label Label17;
		protected System.Web.UI.WebControls.Button ctlDownloadXML;
		protected System.Web.UI.WebControls.Label ctlXmlResult;
		protected System.Web.UI.WebControls.Panel panelXml;
		protected System.Web.UI.WebControls.Label ctlError;
		protected System.Web.UI.WebControls.Label ctlDetailedError;

		protected ListPanel ctlRolesPanel;
		protected ListPanel ctlStatesPanel;
		protected ListPanel ctlActionsPanel;
		protected ListPanel ctlPropertiesPanel;

		/// <summary>
		/// View state key under which the policy's XML is kept between postbacks.
		/// </summary>
		const string PolicyXmlViewStateKey = "_Policy";

		/// <summary>
		/// Rebuilt on every request in Page_Load and serialized again in Page_PreRender; it stays
		/// null if loading fails, and PreRender then skips the save.
		/// </summary>
		private AuthorizationPolicy _Policy;
	
		private void Page_Load(object sender, System.EventArgs e)
		{
			// The panel events are not wired in InitializeComponent, so they are attached here on
			// every request. This runs before postback events are raised, so the handlers are in
			// place when a panel button's click is dispatched.
			RegisterEventHandlingMethods ();
			try
			{
				// Put user code to initialize the page here
				ClearError ();
				
				_Policy = LoadPolicy ();
				Debug.Assert (_Policy!= null);
				// Controls are filled only on the first request; on postbacks their items and
				// selections come back from view state.
				if (!IsPostBack)
				{
					PopulateControls();
				}
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void Page_PreRender(object sender, System.EventArgs e)
		{
			try
			{
				// When loading failed, _Policy is null, and any XML already held in view state is
				// left as it was.
				if (_Policy!= null)
				{
					string xml = AuthorizationPolicyLoader.GetXml (_Policy);
					this.ViewState[PolicyXmlViewStateKey]=xml;
				}
				
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void RegisterEventHandlingMethods ()
		{
			this.ctlAvailableActions.ItemCommand+= new DataGridCommandEventHandler (this.ctlAvailableActions_ItemCommand);
			this.ctlRolesPanel.AddClick+= new EventHandler(this.ctlRolesPanel_AddClick);
			this.ctlRolesPanel.RemoveClick+= new EventHandler (this.ctlRolesPanel_RemoveClick);
			this.ctlStatesPanel.AddClick+= new EventHandler(this.ctlStatesPanel_AddClick);
			this.ctlStatesPanel.RemoveClick+= new EventHandler (this.ctlStatesPanel_RemoveClick);
			this.ctlActionsPanel.AddClick+= new EventHandler(this.ctlActionsPanel_AddClick);
			this.ctlActionsPanel.RemoveClick+= new EventHandler (this.ctlActionsPanel_RemoveClick);
			this.ctlPropertiesPanel.AddClick+= new EventHandler(this.ctlPropertiesPanel_AddClick);
			this.ctlPropertiesPanel.RemoveClick+= new EventHandler (this.ctlPropertiesPanel_RemoveClick);

		}
		private AuthorizationPolicy LoadPolicy ()
		{
			// This is null on the first request because nothing has been stored yet, and the
			// default policy from the embedded resource is used instead.
			string xml = (string) this.ViewState [PolicyXmlViewStateKey];
			if (xml!= null)
			{
				return AuthorizationPolicyLoader.LoadFromXml (xml);
			}
			else
			{
				return InitializeDefaultPolicy ();
			}
		}
		private AuthorizationPolicy InitializeDefaultPolicy ()
		{
			// For example "QuabeTro.Constable.WebExplorerCS._dam.xml". The embedded resource's
			// manifest name must match this string.
			string resName = typeof(MainForm).Namespace + "._dam.xml";
			return AuthorizationPolicyLoader.LoadFromXmlResource(resName);
		}
		/// <summary>
		/// Called on the first request and after each change to the policy, because one collection
		/// feeds several controls. For example, roles fill the roles panel, both rule role lists
		/// and the test role list.
		/// </summary>
		private void PopulateControls ()
		{
			//Roles
			BindListControl ( ctlRolesPanel.List , _Policy.Roles);
			BindListControl ( ctlRoleForActionRule, _Policy.Roles);
			BindListControl ( ctlRoleForPropertyRule, _Policy.Roles);
			BindListControl ( ctlRolesForView, _Policy.Roles);
			// Selecting the first role gives ExecuteAction at least one role to build the
			// principal from.
			if (_Policy.Roles.Count > 0)
			{
				ctlRolesForView.SelectedIndex = 0;
			}

			//States
			BindListControl (ctlStatesPanel.List, _Policy.States);
			BindListControl (ctlStateForActionRule, _Policy.States);
			BindListControl (ctlTargetStateForActionRule, _Policy.States);
			BindListControl (ctlStateForPropertyRule, _Policy.States);
			BindListControl (ctlStateForView, _Policy.States);

			//Actions
			BindListControl ( ctlActionsPanel.List , _Policy.Actions);
			BindListControl ( ctlActionForActionRule, _Policy.Actions);

			//Properties
			BindListControl ( ctlPropertiesPanel.List , _Policy.Properties);
			BindListControl ( ctlPropertyForPropertyRule, _Policy.Properties);

			//ActionRules
			BindListControl (ctlActionRules, _Policy.ActionRules);

			//PropertyRules
			BindListControl (ctlPropertyRules, _Policy.PropertyRules);

			// With no action id, ExecuteAction only refreshes the test grids for the selected
			// state and roles; nothing is executed.
			ExecuteAction ();
		}

		private void BindListControl (System.Web.UI.WebControls.ListControl list, object dataSource)
		{
			list.DataSource = dataSource;
			list.DataBind ();
		}
 		private void ClearError ()
		{
			ctlError.Text = "";
			ctlError.Visible=false;
			ctlDetailedError.Text = "";
			ctlDetailedError.Visible=false;
		}
		private void SetError (System.Exception ex)
		{
			// The message and the full exception text are HTML-encoded before the newline
			// replacement. The inserted break tags therefore stay markup, while everything that
			// came from the exception displays as text.
			ctlError.Text = HttpUtility.HtmlEncode (ex.Message);
			ctlError.Visible=true;
			ctlDetailedError.Text = HttpUtility.HtmlEncode (ex.ToString()).Replace ("\n", "<br /><br />");
			ctlDetailedError.Visible=true;
		}

		/// <summary>
		/// Each add and remove handler below follows the same pattern: it changes one collection of
		/// _Policy using the panel's text box or selected value, then rebinds everything with
		/// PopulateControls. If the collection throws, PopulateControls is skipped and SetError
		/// shows the message.
		/// </summary>
		private void ctlRolesPanel_AddClick(object sender, System.EventArgs e)
		{
			try
			{
				_Policy.Roles.AddNew (ctlRolesPanel.NewValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlRolesPanel_RemoveClick(object sender, EventArgs e)
		{
			try
			{
				_Policy.Roles.RemoveAt (ctlRolesPanel.SelectedValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlStatesPanel_AddClick(object sender, System.EventArgs e)
		{
			try
			{
				_Policy.States.AddNew (ctlStatesPanel.NewValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlStatesPanel_RemoveClick(object sender, EventArgs e)
		{
			try
			{
				_Policy.States.RemoveAt (ctlStatesPanel.SelectedValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlActionsPanel_AddClick(object sender, System.EventArgs e)
		{
			try
			{
				_Policy.Actions.AddNew (ctlActionsPanel.NewValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlActionsPanel_RemoveClick(object sender, EventArgs e)
		{
			try
			{
				_Policy.Actions.RemoveAt (ctlActionsPanel.SelectedValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlPropertiesPanel_AddClick(object sender, System.EventArgs e)
		{
			try
			{
				_Policy.Properties.AddNew (ctlPropertiesPanel.NewValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlPropertiesPanel_RemoveClick(object sender, EventArgs e)
		{
			try
			{
				_Policy.Properties.RemoveAt(ctlPropertiesPanel.SelectedValue);
				PopulateControls ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlAddActionRule_Click (object sender, System.EventArgs e)
		{
			try
			{
				// The rule is built from the values selected in the four drop-downs plus the two
				// check boxes; PopulateControls binds those drop-downs to the policy's
				// collections.
				_Policy.ActionRules.AddNew (ctlActionForActionRule.SelectedValue, 
											ctlRoleForActionRule.SelectedValue, 
											ctlStateForActionRule.SelectedValue, 
											ctlTargetStateForActionRule.SelectedValue,
											ctlActionRuleIsVisible.Checked,
											ctlActionRuleIsEnabled.Checked);
				PopulateControls();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
			
		}
		private void ctlRemoveActionRule_Click (object sender, System.EventArgs e)
		{
			try
			{
				// ctlActionRules is bound directly to ActionRules, so its SelectedIndex is the
				// rule's position in the collection. With no selection the index is -1, and any
				// exception RemoveAt raises is shown by SetError.
				_Policy.ActionRules.RemoveAt (ctlActionRules.SelectedIndex);
				PopulateControls();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlAddPropertyRule_Click (object sender, System.EventArgs e)
		{
			try
			{
				_Policy.PropertyRules.AddNew (	ctlPropertyForPropertyRule.SelectedValue, 
												ctlRoleForPropertyRule.SelectedValue, 
												ctlStateForPropertyRule.SelectedValue, 
												ctlPropertyRuleIsVisible.Checked,
												ctlPropertyRuleIsEnabled.Checked);
				PopulateControls();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
			
		}
		private void ctlRemovePropertyRule_Click (object sender, System.EventArgs e)
		{
			try
			{
				_Policy.PropertyRules.RemoveAt (ctlPropertyRules.SelectedIndex);
				PopulateControls();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlReset_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Discards every change by reloading the policy from the embedded resource;
				// PreRender then stores this policy in view state.
				_Policy = InitializeDefaultPolicy ();
				PopulateControls();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlClearModel_Click(object sender, System.EventArgs e)
		{
			try
			{
				_Policy.Clear();
				PopulateControls();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlViewAvailableActions_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Clears the log before refreshing, so the log covers only actions run since this
				// button was last clicked.
				ClearExecutedActionsLog();
				ExecuteAction();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlAvailableActions_ItemCommand (object sender, DataGridCommandEventArgs e) 
		{
			try
			{
				// Only button commands run an action. The first cell's text is used as the action
				// id, which matches the id column that MakeDataTable puts first, so the grid must
				// show that column first.
				if (e.CommandSource  is Button)
				{
					ExecuteAction (e.Item.Cells[0].Text);
				}
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlLoadXmlFromXmlSource_Click(object sender, System.EventArgs e)
		{
			try
			{
				// If the text does not parse, the exception skips the remaining steps and _Policy
				// keeps its previous value.
				_Policy = AuthorizationPolicyLoader.LoadFromXml (ctlXmlSource.Text);
				LoadResultXml();
				PopulateControls();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlDownloadXML_Click(object sender, System.EventArgs e)
		{
			try
			{
				// DownloadXml.aspx reads this session value once and then sets it to null, so each
				// click serves the XML captured here.
				Session["Xml"] = AuthorizationPolicyLoader.GetXml (_Policy);
				// The script is written into the response ahead of the page markup; the browser
				// runs it and opens the download page in a new window.
				Response.Write(string.Format(@"<script>window.open('{0}');</script>", "DownloadXml.aspx"));
				LoadResultXml();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		//Tabs
		private void ctlEditTab_Click(object sender, System.EventArgs e)
		{
			// The three tab handlers share one pattern: SelectTab clears the other links and marks
			// the chosen one with the TabSelected class, and ShowPanel hides all three panels
			// before showing one.
			try
			{
				SelectTab(ctlEditTab);
				ShowPanel (panelEdit);
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlTestTab_Click(object sender, System.EventArgs e)
		{
			try
			{
				SelectTab(ctlTestTab);
				ShowPanel (panelTest);
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		private void ctlXmlTab_Click(object sender, System.EventArgs e)
		{
			try
			{
				SelectTab(ctlXmlTab);
				ShowPanel (panelXml);
				LoadResultXml ();
			} 
			catch (Exception ex)
			{
				SetError (ex);	
			}
		}
		
		private void UnselectAllTabs ()
		{
			ctlEditTab.CssClass = string.Empty;
			ctlTestTab.CssClass = string.Empty;
			ctlXmlTab.CssClass = string.Empty;
		}
		private void UnvisibleAllPanels ()
		{
			panelEdit.Visible = false;
			panelTest.Visible = false;
			panelXml.Visible = false;
		}
		private void SelectTab ( LinkButton tab)
		{
			UnselectAllTabs();
			tab.CssClass = "TabSelected";
		}
		private void ShowPanel (Panel webPanel)
		{
			UnvisibleAllPanels();
			webPanel.Visible = true;
		}
		/// <summary>
		/// Shows the XML panel and hides only the edit panel. Escaping &amp;, &lt; and &gt; makes the
		/// tags and entities display as text inside the pre block.
		/// </summary>
		private void LoadResultXml ()
		{
			panelEdit.Visible = false;
			panelXml.Visible = true;
			string xml = AuthorizationPolicyLoader.GetXml (_Policy);
			// The ampersand must be replaced first; otherwise the ampersands introduced by &lt;
			// and &gt; would be escaped a second time. For "a<b&c", this order gives
			// "a&lt;b&amp;c".
			xml = xml.Replace ("&","&amp;");
			xml = xml.Replace ("<","&lt;");
			xml = xml.Replace (">","&gt;");
			ctlXmlResult.Text = string.Format ("<pre>{0}</pre>", xml);
		}
		private void ExecuteAction()
		{
			ExecuteAction (string.Empty);
		}
		
		private void ExecuteAction(string actionId)
		{
			// Without at least one state and one role there is no current state or principal to
			// test with, so the grids are left unchanged.
			if (_Policy.States.Count == 0 || _Policy.Roles.Count == 0)
			{
				return;
			}
			// The state comes from the test drop-down by its selected value. The principal pairs
			// the process's Windows identity with the role names picked in the test list.
			_Policy.CurrentState	  = _Policy.States [ctlStateForView.SelectedValue];	
			_Policy.CurrentPrincipal  = new System.Security.Principal.GenericPrincipal (WindowsIdentity.GetCurrent (), GetSelectedRoles());

			if (actionId.Length > 0)
			{
				// The entry is built before the action runs, while the drop-down still shows the
				// starting state that the rule lookup uses.
				string logEntry = GetExecutedActionsLogEntry (actionId);
				try
				{
					_Policy.ExecuteAction(actionId);
				} 
				catch (System.Exception ex)
				{
					SetError (ex);
					// A failed action is reported through SetError, and the log receives an empty
					// entry instead of the rule text.
					logEntry = string.Empty;	
				}
				WriteExecutedActionsLogEntry (logEntry);
			}

			// Executing an action can move the policy to another state, so the drop-down is synced
			// to that state before the grids are rebound with the visible and enabled rules.
			ctlStateForView.SelectedValue = _Policy.CurrentState.Id;
			this.ctlAvailableActions.DataSource = MakeDataTable (_Policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled));
			this.ctlAvailableActions.DataBind();

			this.ctlAvailableProperties.DataSource = MakeDataTable (_Policy.GetDefinedPropertyRules(VisibleOption.Visible, EnabledOption.Enabled));
			this.ctlAvailableProperties.DataBind();
		}
		/// <summary>
		/// Flattens rules into id, IsVisible and IsEnabled columns for the grids; an empty
		/// collection gives a table that has only the columns.
		/// </summary>
		private DataTable MakeDataTable (RuleCollectionBase source)
		{
			DataTable dt = new DataTable ();
			dt.Columns.Add ("id", typeof (string));
			dt.Columns.Add ("IsVisible", typeof (bool));
			dt.Columns.Add ("IsEnabled", typeof (bool));
			foreach (RuleBase rule in source)
			{
				AddRowToRulesTable (dt, rule);
			}
			return dt;
		}
		private void AddRowToRulesTable(DataTable dt, RuleBase rule)
		{
			// Stays empty for a rule that is neither an ActionRule nor a PropertyRule.
			string id  = string.Empty;
			if (rule is ActionRule)
			{
				id = ((ActionRule) rule).Action.Id;
			}
			if (rule is PropertyRule)
			{
				id = ((PropertyRule) rule).Property.Id;
			}
			DataRow dr = dt.NewRow();
			dr["id"] = id;
			dr["IsVisible"]   = rule.IsVisible;
			dr["IsEnabled"]   = rule.IsEnabled;
			dt.Rows.Add(dr);
		}
		
		/// <summary>
		/// Uses each selected item's Text, not its Value, as the role name.
		/// </summary>
		private string[] GetSelectedRoles ()
		{
			ArrayList selectedRoles = new ArrayList ();
			foreach (ListItem item in ctlRolesForView.Items)
			{
				if (item.Selected)
				{
					selectedRoles.Add (item.Text);
				}
			}
			return (string[]) selectedRoles.ToArray(typeof(string));
		}
		private void ClearExecutedActionsLog ()
		{
			ctlExecutedActionsLog.Text = string.Empty;
		}
		/// <summary>
		/// For every selected test role, appends the visible and enabled rule that matches the
		/// action, that role and the selected state. With no match, the result is just "Execute:".
		/// </summary>
		private string GetExecutedActionsLogEntry (string actionId)
		{
			StringBuilder sb = new StringBuilder ();
			ActionRuleCollection rules = _Policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled); 
			foreach (ListItem item in ctlRolesForView.Items)
			{
				if (item.Selected)
				{
					ActionRule rule = rules.Lookup (actionId, item.Text, ctlStateForView.SelectedValue);
					if (rule != null)
					{
						sb.Append (rule.ToString());	
					}
				}
			}
			return string.Format("Execute:{0}", sb.ToString());
		}
		private void WriteExecutedActionsLogEntry (string message)
		{
			// Appends rather than replaces, so entries accumulate across executions until
			// ClearExecutedActionsLog runs. Each entry is HTML-encoded and ends in a break tag.
			ctlExecutedActionsLog.Text+=string.Format("{0}<br>",HttpUtility.HtmlEncode (message));
		}
		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			ctlEditTab.Click += new System.EventHandler(this.ctlEditTab_Click);
			ctlTestTab.Click += new System.EventHandler(this.ctlTestTab_Click);
			ctlXmlTab.Click += new System.EventHandler(this.ctlXmlTab_Click);
			
			
			ctlAddActionRule.Click += new System.EventHandler(this.ctlAddActionRule_Click);
			ctlRemoveActionRule.Click += new System.EventHandler(this.ctlRemoveActionRule_Click);

			ctlAddPropertyRule.Click += new System.EventHandler(this.ctlAddPropertyRule_Click);
			ctlRemovePropertyRule.Click += new System.EventHandler(this.ctlRemovePropertyRule_Click);

			ctlReset.Click += new System.EventHandler(this.ctlReset_Click);
			ctlClearModel.Click += new System.EventHandler(this.ctlClearModel_Click);

			ctlViewAvailableActions.Click +=  new System.EventHandler(this.ctlViewAvailableActions_Click);

			ctlLoadXmlFromXmlSource.Click += new System.EventHandler(this.ctlLoadXmlFromXmlSource_Click);
			ctlDownloadXML.Click += new System.EventHandler(this.ctlDownloadXML_Click);
			this.Load += new System.EventHandler(this.Page_Load);
			this.PreRender += new System.EventHandler(Page_PreRender);
		}
		#endregion

	}
}
