/*
 * Edits the policy's action rules, where each rule pairs an action and a target state, chosen from
 * two drop-down lists, with the role, state, visibility and enablement values inherited from
 * RulePanel. Add and Remove clicks change Policy.ActionRules and then report an ActionRules change
 * through NotificationDispatcher. PolicyChanged notifications refill only the drop-down whose
 * source collection changed.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using QuabeTro.Constable.Model;
using QuabeTro.Constable;

namespace QuabeTro.Constable.WinExplorerCS 
{
	public class ActionRulePanel : RulePanel
	{
		#region  Private\Protected Declarations
		//Required by the Windows Form Designer
		private System.ComponentModel.Container components = null;

		//State and Action aux variables.
		//
		internal System.Windows.Forms.ComboBox ctlAction;
		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.Label Label6;
		internal System.Windows.Forms.ComboBox ctlTargetState;
		
		#endregion

		#region Constructors

		/// <summary>
		/// InitializeComponent must run first because the handlers wired next fill ctlAction and
		/// ctlTargetState, which exist only after it.
		/// </summary>
		public ActionRulePanel()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
			InitializeEventHandlers();


		}

		#endregion 

		#region Enumerations


		#endregion

		#region Event Handlers

		private void InitializeEventHandlers()
		{
			ClickAdd += new System.EventHandler(ActionRulePanel_ClickAdd);
			ClickRemove += new System.EventHandler(ActionRulePanel_ClickRemove);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(ActionRulePanel_PolicyChanged);
		}

		protected override void Changed()
		{
			NotificationDispatcher.OnChange(PolicyObjectChanged.ActionRules);
		}

		private void ActionRulePanel_ClickAdd(object sender, System.EventArgs e)
		{
			// The rule takes the current combo texts; a DropDownList with nothing selected has
			// empty Text, so an unselected combo yields an empty id.
			Policy.ActionRules.AddNew(ActionId,RoleId,StateId,TargetStateId,IsVisible ,IsEnabled);
			Changed();
		}

		private void ActionRulePanel_ClickRemove(object sender, System.EventArgs e)
		{
			// Removes by position in the rule collection, using the index inherited from
			// RulePanel.
			Policy.ActionRules.RemoveAt(SelectedIndex);
			Changed();
		}

		private void ActionRulePanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			// PolicyBase refills both lists, States only the target state list, Actions only the
			// action list; any other value, including this panel's own ActionRules tag, refills
			// nothing.
			switch(objectChanged)
			{
				case PolicyObjectChanged.PolicyBase:
					DataBindAction();
					DataBindTargetState();
					break;
				case PolicyObjectChanged.States:
					DataBindTargetState();
					break;
				case PolicyObjectChanged.Actions:
					DataBindAction();
					break;
			}
		}
		#endregion

		#region Public\Protected Functions
		private void DataBindAction()
		{
			if (Policy == null)
				return;

			WinExplorerHelper.FillCombobox(ctlAction,Policy.Actions);
		}

		private void DataBindTargetState()
		{
			if (Policy == null)
				return;

			WinExplorerHelper.FillCombobox(ctlTargetState,Policy.States);
		}
		#endregion 

		#region Public Properties

		public string ActionId
		{
			get
			{
				return ctlAction.Text;
			}
		}

		public string TargetStateId
		{
			get
			{
				return this.ctlTargetState.Text ;
			}
		}

		/// <summary>
		/// Null until a policy is set; otherwise the policy's action rule collection, the same one
		/// the Add and Remove handlers change.
		/// </summary>
		protected override RuleCollectionBase Rules
		{
			get
			{
				if(Policy == null)
					return null;
				else
					return Policy.ActionRules;
			}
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
			this.ctlAction = new System.Windows.Forms.ComboBox();
			this.Label1 = new System.Windows.Forms.Label();
			this.ctlTargetState = new System.Windows.Forms.ComboBox();
			this.Label6 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// ctlAction
			// 
			this.ctlAction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ctlAction.Location = new System.Drawing.Point(8, 40);
			this.ctlAction.Name = "ctlAction";
			this.ctlAction.Size = new System.Drawing.Size(88, 21);
			this.ctlAction.TabIndex = 0;
			// 
			// Label1
			// 
			this.Label1.Location = new System.Drawing.Point(8, 24);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(88, 23);
			this.Label1.TabIndex = 18;
			this.Label1.Text = "Action Id:";
			// 
			// ctlTargetState
			// 
			this.ctlTargetState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ctlTargetState.Location = new System.Drawing.Point(304, 40);
			this.ctlTargetState.Name = "ctlTargetState";
			this.ctlTargetState.Size = new System.Drawing.Size(112, 21);
			this.ctlTargetState.TabIndex = 3;
			// 
			// Label6
			// 
			this.Label6.Location = new System.Drawing.Point(304, 24);
			this.Label6.Name = "Label6";
			this.Label6.Size = new System.Drawing.Size(96, 23);
			this.Label6.TabIndex = 24;
			this.Label6.Text = "Target State Id:";
			// 
			// ActionRulePanel
			// 
			this.Controls.Add(this.ctlTargetState);
			this.Controls.Add(this.ctlAction);
			this.Controls.Add(this.Label1);
			this.Controls.Add(this.Label6);
			this.Name = "ActionRulePanel";
			this.Controls.SetChildIndex(this.Label6, 0);
			this.Controls.SetChildIndex(this.Label1, 0);
			this.Controls.SetChildIndex(this.ctlAction, 0);
			this.Controls.SetChildIndex(this.ctlTargetState, 0);
			this.ResumeLayout(false);

		}	
		#endregion
	}
}
