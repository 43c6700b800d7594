/*
 * Fills a role list and a state combo from the shared policy whenever a PolicyChanged notification
 * arrives. View, or a policy change, copies the selected state and roles into the policy, building
 * a principal on the current Windows identity, and reloads the action and property grids from it.
 * Executing an action from the action grid follows the same path, also runs the action and logs
 * the matching rules, then moves the combo to whatever state the policy ends in. Exceptions from
 * handlers are passed to WinExplorerHelper.ThrowError.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable.WinExplorerCS
{
	/// <summary>
	/// Tests the policy: the ticked roles and the picked state give the available actions and
	/// properties, and an action can be executed from the grid, with a log of what ran.
	/// </summary>
	public class TestPanel : PanelBase
	{
		#region  Private\Protected Declarations
		//Required by the Windows Form Designer
		private System.ComponentModel.Container components = null;

		internal RulesGrid ctlCurrentActionRules;
		internal System.Windows.Forms.Label ctlCaptionUp;
		/// <summary>
		/// Selection is multi-simple, so each click toggles a role and several ticked roles combine
		/// into one principal.
		/// </summary>
		internal System.Windows.Forms.ListBox ctlCurrentRoles;
		internal System.Windows.Forms.Label Label1;
		/// <summary>
		/// ExecuteAction casts SelectedItem to State, so this combo must hold State objects.
		/// </summary>
		internal System.Windows.Forms.ComboBox ctlCurrentState;
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.Button ctlView;
		internal System.Windows.Forms.Label ctlCaptionDown;
		internal System.Windows.Forms.Label Label3;
		internal RulesGrid ctlCurrentPropertyRules;
		internal System.Windows.Forms.Label Label4;
		/// <summary>
		/// Entries are only ever appended here; nothing in this panel clears the log.
		/// </summary>
		internal System.Windows.Forms.TextBox ctlExecutedActionsLog;
		internal System.Windows.Forms.Panel ctlPanelUp;
		internal System.Windows.Forms.Panel ctlPanelDown;
		internal System.Windows.Forms.Splitter ctlSplitter;
		#endregion

		#region Constructors

		public TestPanel()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
			// Handlers are wired only after InitializeComponent, because the control fields are
			// null until it has run.
			InitializeEventHandlers();
		}

		#endregion

		#region Event Handlers

		private void InitializeEventHandlers()
		{
			ctlView.Click += new System.EventHandler(ctlView_Click);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(TestPanel_PolicyChanged);
			ctlCurrentActionRules.Execute += new RulesGrid.ExecuteEventHandler(ctlCurrentActionRules_Execute);
		}

		private void ctlView_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (Policy != null)
					ViewAvailableRules();
			}
			catch (Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void TestPanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			try
			{
				if (Policy != null)
				{
					// After a PolicyBase or Roles change the role list is rebound with nothing
					// selected, so ViewAvailableRules returns early and the grids keep their old
					// rows until roles are ticked again.
					DataBind(objectChanged);
					ViewAvailableRules();
				}
			}
			catch (Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		/// <summary>
		/// The grid passes the action id of the row the user executed, which takes the full
		/// execute-and-log path.
		/// </summary>
		private void ctlCurrentActionRules_Execute(string id)
		{
			ExecuteAction(id);
		}

		#endregion

		#region Support Functions

		private void DataBind(PolicyObjectChanged objectChanged)
		{
			// Databind controls according to changes in policy object; a new policy base needs
			// both lists rebound.
			switch (objectChanged)
			{
				case PolicyObjectChanged.PolicyBase:
					DataBindRoles();
					DataBindStates();
					break;
				case PolicyObjectChanged.States:
					DataBindStates();
					break;
				// Any other PolicyObjectChanged value rebinds nothing, yet the caller still
				// refreshes the grids.
				case PolicyObjectChanged.Roles:
					DataBindRoles();
					break;
			}
		}

		private void DataBindRoles()
		{
			// Configure Role listbox to display the role id
			ctlCurrentRoles.DisplayMember = "Id";

			// Clear previous selection and data
			ctlCurrentRoles.ClearSelected();
			ctlCurrentRoles.Items.Clear();

			// The Role objects themselves are stored; DisplayMember shows their Id, and
			// GetSelectedRoles reads that Id back.
			foreach (Role currentRole in Policy.Roles)
				ctlCurrentRoles.Items.Add(currentRole);
		}

		private void DataBindStates()
		{
			WinExplorerHelper.FillCombobox(ctlCurrentState, Policy.States);
		}

		/// <summary>
		/// Needs at least one ticked role and a selected state; otherwise both grids are left as
		/// they were.
		/// </summary>
		private void ViewAvailableRules()
		{
			// Update available actions
			if (ctlCurrentRoles.SelectedItems.Count < 1 || ctlCurrentState.SelectedIndex < 0)
				return;

			// An empty action id only sets the state and principal and refreshes both grids;
			// nothing is executed or logged.
			ExecuteAction();
		}

		private string[] GetSelectedRoles()
		{
			ArrayList roles = new ArrayList();

			// Items are the Role objects added by DataBindRoles, so the cast holds.
			foreach (object item in ctlCurrentRoles.SelectedItems)
				roles.Add(((NamedObjectBase)item).Id);

			// An empty selection gives an empty string array, so the principal then has no roles.
			return (string[])roles.ToArray(typeof(string));
		}

		/// <summary>
		/// Relies on ExecuteAction having already set the policy's state and principal. For
		/// example, with Author and Editor ticked and only Author holding a Save rule, the entry is
		/// "Execute:" followed by that one rule; with no match it is just "Execute:".
		/// </summary>
		private string GetExecutedActionsLogEntry(string actionId)
		{
			System.Text.StringBuilder str = new System.Text.StringBuilder();

			ActionRuleCollection rules = Policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled);
			foreach (object roleAsObject in ctlCurrentRoles.SelectedItems)
			{
				Role selectedRole = (Role)roleAsObject;
				// Each selected role is looked up separately; roles with no matching rule add
				// nothing, and matches are joined with no separator.
				ActionRule roleRule = rules.Lookup(actionId, selectedRole.Id, ((NamedObjectBase)ctlCurrentState.SelectedItem).Id);
				if (roleRule != null)
					str.Append(roleRule.ToString());
			}

			return string.Format("Execute:{0}", str.ToString());
		}

		private void WriteExecutedActionsLogEntry(string message)
		{
			// Setting Text rewrites the whole box content on every entry.
			ctlExecutedActionsLog.Text += string.Format("{0}{1}", message, Environment.NewLine);
		}

		private void ExecuteAction()
		{
			ExecuteAction(string.Empty);
		}

		/// <summary>
		/// Execute the Action identified by actionId argument
		/// </summary>
		private void ExecuteAction(string actionId)
		{
			// With no states or no roles defined, nothing happens at all, not even a grid refresh.
			if (Policy == null || Policy.States.Count == 0 || Policy.Roles.Count == 0)
				return;

			// Set Policy's current state
			Policy.CurrentState = (State)ctlCurrentState.SelectedItem;

			// Set Policy's current principal
			Policy.CurrentPrincipal = new System.Security.Principal.GenericPrincipal(System.Security.Principal.WindowsIdentity.GetCurrent(), GetSelectedRoles());

			// An empty id, as passed through ViewAvailableRules, skips both execution and logging.
			if (actionId.Length > 0)
			{
				// The entry is built before the action runs and before the combo is reselected,
				// so it records the rules for the state selected at execution time.
				string logEntry = GetExecutedActionsLogEntry(actionId);
				try
				{
					Policy.ExecuteAction(actionId);
				}
				catch (Exception ex)
				{
					WinExplorerHelper.ThrowError(ex);
					// On failure an empty entry is kept, so a blank line is still written to the log.
					logEntry = string.Empty;
				}

				WriteExecutedActionsLogEntry(logEntry);
			}

			// Executing an action can change Policy.CurrentState, so the combo is reselected to
			// show the state the policy is now in.
			ctlCurrentState.SelectedItem = Policy.CurrentState;

			// Both grids are rebuilt from the policy's current state and principal, so after an
			// action they show the rules of the state it moved to.
			ctlCurrentActionRules.DataSource = Policy.GetDefinedActionRules(VisibleOption.Visible, EnabledOption.Enabled);
			ctlCurrentPropertyRules.DataSource = Policy.GetDefinedPropertyRules(VisibleOption.Visible, EnabledOption.Enabled);
		}
		#endregion

		#region  WinForm Designer Generated Code 

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.  
		//Do not modify it using the code editor.
		[System.Diagnostics.DebuggerStepThrough()]private void InitializeComponent()
		{
			Font captionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.ctlCurrentActionRules = new QuabeTro.Constable.WinExplorerCS.RulesGrid();
			this.ctlCaptionUp = new System.Windows.Forms.Label();
			this.ctlCurrentRoles = new System.Windows.Forms.ListBox();
			this.Label1 = new System.Windows.Forms.Label();
			this.ctlCurrentState = new System.Windows.Forms.ComboBox();
			this.Label2 = new System.Windows.Forms.Label();
			this.ctlView = new System.Windows.Forms.Button();
			this.ctlCaptionDown = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.ctlCurrentPropertyRules = new QuabeTro.Constable.WinExplorerCS.RulesGrid();
			this.Label4 = new System.Windows.Forms.Label();
			this.ctlExecutedActionsLog = new System.Windows.Forms.TextBox();
			this.ctlPanelUp = new System.Windows.Forms.Panel();
			this.ctlPanelDown = new System.Windows.Forms.Panel();
			this.ctlSplitter = new System.Windows.Forms.Splitter();
			this.ctlPanelUp.SuspendLayout();
			this.ctlPanelDown.SuspendLayout();
			this.SuspendLayout();
			// 
			// ctlCurrentActionRules
			// 
			this.ctlCurrentActionRules.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left));
			this.ctlCurrentActionRules.AutoScroll = true;
			this.ctlCurrentActionRules.BackColor = System.Drawing.SystemColors.Control;
			this.ctlCurrentActionRules.DataSource = null;
			this.ctlCurrentActionRules.Location = new System.Drawing.Point(8, 160);
			this.ctlCurrentActionRules.Name = "ctlCurrentActionRules";
			this.ctlCurrentActionRules.Size = new System.Drawing.Size(336, 152);
			this.ctlCurrentActionRules.TabIndex = 5;
			// 
			// ctlCaptionUp
			// 
			this.ctlCaptionUp.BackColor = System.Drawing.SystemColors.ControlDark;
			this.ctlCaptionUp.Dock = System.Windows.Forms.DockStyle.Top;
			this.ctlCaptionUp.Font = captionFont;
			this.ctlCaptionUp.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.ctlCaptionUp.Location = new System.Drawing.Point(0, 0);
			this.ctlCaptionUp.Name = "ctlCaptionUp";
			this.ctlCaptionUp.Size = new System.Drawing.Size(760, 16);
			this.ctlCaptionUp.TabIndex = 1;
			this.ctlCaptionUp.Text = "View available Actions and Properties for current Role and State";
			// 
			// ctlCurrentRoles
			// 
			this.ctlCurrentRoles.HorizontalScrollbar = true;
			this.ctlCurrentRoles.Location = new System.Drawing.Point(8, 40);
			this.ctlCurrentRoles.Name = "ctlCurrentRoles";
			this.ctlCurrentRoles.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;
			this.ctlCurrentRoles.Size = new System.Drawing.Size(120, 82);
			this.ctlCurrentRoles.TabIndex = 2;
			// 
			// Label1
			// 
			this.Label1.Location = new System.Drawing.Point(8, 24);
			this.Label1.Name = "Label1";
			this.Label1.TabIndex = 3;
			this.Label1.Text = "Roles:";
			// 
			// ctlCurrentState
			// 
			this.ctlCurrentState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ctlCurrentState.Location = new System.Drawing.Point(144, 40);
			this.ctlCurrentState.Name = "ctlCurrentState";
			this.ctlCurrentState.Size = new System.Drawing.Size(121, 21);
			this.ctlCurrentState.TabIndex = 3;
			// 
			// Label2
			// 
			this.Label2.Location = new System.Drawing.Point(144, 24);
			this.Label2.Name = "Label2";
			this.Label2.TabIndex = 5;
			this.Label2.Text = "Current State:";
			// 
			// ctlView
			// 
			this.ctlView.Location = new System.Drawing.Point(288, 40);
			this.ctlView.Name = "ctlView";
			this.ctlView.Size = new System.Drawing.Size(80, 23);
			this.ctlView.TabIndex = 4;
			this.ctlView.Text = "&View";
			// 
			// ctlCaptionDown
			// 
			this.ctlCaptionDown.BackColor = System.Drawing.SystemColors.ControlDark;
			this.ctlCaptionDown.Font = captionFont;
			this.ctlCaptionDown.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.ctlCaptionDown.Location = new System.Drawing.Point(0, 136);
			this.ctlCaptionDown.Name = "ctlCaptionDown";
			this.ctlCaptionDown.Size = new System.Drawing.Size(360, 16);
			this.ctlCaptionDown.TabIndex = 7;
			this.ctlCaptionDown.Text = "Available Actions:";
			// 
			// Label3
			// 
			this.Label3.BackColor = System.Drawing.SystemColors.ControlDark;
			this.Label3.Font = captionFont;
			this.Label3.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.Label3.Location = new System.Drawing.Point(368, 136);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(352, 16);
			this.Label3.TabIndex = 8;
			this.Label3.Text = "Available Properties:";
			// 
			// ctlCurrentPropertyRules
			// 
			this.ctlCurrentPropertyRules.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left));
			this.ctlCurrentPropertyRules.AutoScroll = true;
			this.ctlCurrentPropertyRules.BackColor = System.Drawing.SystemColors.Control;
			this.ctlCurrentPropertyRules.DataSource = null;
			this.ctlCurrentPropertyRules.Location = new System.Drawing.Point(376, 160);
			this.ctlCurrentPropertyRules.Name = "ctlCurrentPropertyRules";
			this.ctlCurrentPropertyRules.Size = new System.Drawing.Size(336, 152);
			this.ctlCurrentPropertyRules.TabIndex = 6;
			// 
			// Label4
			// 
			this.Label4.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.Label4.BackColor = System.Drawing.SystemColors.ControlDark;
			this.Label4.Font = captionFont;
			this.Label4.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.Label4.Location = new System.Drawing.Point(0, 8);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(760, 16);
			this.Label4.TabIndex = 9;
			this.Label4.Text = "Log of executed actions:";
			// 
			// ctlExecutedActionsLog
			// 
			this.ctlExecutedActionsLog.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.ctlExecutedActionsLog.Location = new System.Drawing.Point(8, 32);
			this.ctlExecutedActionsLog.Multiline = true;
			this.ctlExecutedActionsLog.Name = "ctlExecutedActionsLog";
			this.ctlExecutedActionsLog.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.ctlExecutedActionsLog.Size = new System.Drawing.Size(744, 136);
			this.ctlExecutedActionsLog.TabIndex = 10;
			this.ctlExecutedActionsLog.Text = "";
			// 
			// ctlPanelUp
			// 
			this.ctlPanelUp.Controls.Add(this.ctlCurrentState);
			this.ctlPanelUp.Controls.Add(this.ctlCurrentRoles);
			this.ctlPanelUp.Controls.Add(this.ctlView);
			this.ctlPanelUp.Controls.Add(this.Label1);
			this.ctlPanelUp.Controls.Add(this.Label2);
			this.ctlPanelUp.Controls.Add(this.ctlCaptionUp);
			this.ctlPanelUp.Controls.Add(this.ctlCurrentActionRules);
			this.ctlPanelUp.Controls.Add(this.ctlCurrentPropertyRules);
			this.ctlPanelUp.Controls.Add(this.ctlCaptionDown);
			this.ctlPanelUp.Controls.Add(this.Label3);
			this.ctlPanelUp.Dock = System.Windows.Forms.DockStyle.Top;
			this.ctlPanelUp.Location = new System.Drawing.Point(0, 0);
			this.ctlPanelUp.Name = "ctlPanelUp";
			this.ctlPanelUp.Size = new System.Drawing.Size(760, 320);
			this.ctlPanelUp.TabIndex = 11;
			// 
			// ctlPanelDown
			// 
			this.ctlPanelDown.Controls.Add(this.Label4);
			this.ctlPanelDown.Controls.Add(this.ctlExecutedActionsLog);
			this.ctlPanelDown.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ctlPanelDown.Location = new System.Drawing.Point(0, 320);
			this.ctlPanelDown.Name = "ctlPanelDown";
			this.ctlPanelDown.Size = new System.Drawing.Size(760, 176);
			this.ctlPanelDown.TabIndex = 12;
			// 
			// ctlSplitter
			// 
			this.ctlSplitter.Dock = System.Windows.Forms.DockStyle.Top;
			this.ctlSplitter.Location = new System.Drawing.Point(0, 320);
			this.ctlSplitter.MinExtra = 75;
			this.ctlSplitter.MinSize = 200;
			this.ctlSplitter.Name = "ctlSplitter";
			this.ctlSplitter.Size = new System.Drawing.Size(760, 5);
			this.ctlSplitter.TabIndex = 13;
			this.ctlSplitter.TabStop = false;
			// 
			// TestPanel
			// 
			this.Controls.Add(this.ctlSplitter);
			this.Controls.Add(this.ctlPanelDown);
			this.Controls.Add(this.ctlPanelUp);
			this.Name = "TestPanel";
			this.Size = new System.Drawing.Size(760, 496);
			this.ctlPanelUp.ResumeLayout(false);
			this.ctlPanelDown.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
