/*
 * Lists the rules of an authorization policy and lets the user add, remove, clear and open them in
 * a RuleEditor. Role and state combo boxes are filled from the policy whenever PanelBase raises
 * PolicyChanged. Rule text is rebuilt after each Add or Remove click. Subclasses supply the rule
 * collection through Rules and react through Changed. The Add and Remove buttons only raise
 * events: subscribers change the rules, and the panel rebinds afterwards.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using QuabeTro.Constable.Model;
using Microsoft.VisualBasic;

namespace QuabeTro.Constable.WinExplorerCS
{
	public class RulePanel : PanelBase
	{
		#region " Windows Form Designer generated code "

		/// <summary>
		/// InitializeEventHandlers runs after the controls exist, because a policy change rebinds
		/// the combo boxes and the list.
		/// </summary>
		public RulePanel() : base()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();

			//Add any initialization after the InitializeComponent() call
			InitializeEventHandlers();
		}

		//UserControl overrides dispose to clean up the component list.
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
		internal System.Windows.Forms.Button ctlAdd;
		internal System.Windows.Forms.Button ctlRemove;
		internal System.Windows.Forms.ListBox ctlList;

		//Required by the Windows Form Designer
		private System.ComponentModel.IContainer components;
		internal System.Windows.Forms.Label ctlCaption;
		internal System.Windows.Forms.CheckBox ctlIsEnabled;
		internal System.Windows.Forms.CheckBox ctlIsVisible;
		internal System.Windows.Forms.ComboBox ctlState;
		internal System.Windows.Forms.ComboBox ctlRole;
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.Label Label3;
		internal System.Windows.Forms.Button ctlClearAll;

		//NOTE: The following procedure is required by the Windows Form Designer
		//It can be modified using the Windows Form Designer.
		//Do not modify it using the code editor.
		[DebuggerStepThrough()]		private void InitializeComponent()
		{
			this.ctlList = new System.Windows.Forms.ListBox();
			this.ctlList.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ctlList_KeyDown);
			this.ctlList.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ctlList_MouseDown);
			this.ctlList.DoubleClick += new System.EventHandler(this.ctlList_DoubleClick);
			this.ctlAdd = new System.Windows.Forms.Button();
			this.ctlAdd.Click += new System.EventHandler(this.ctlAdd_Click);
			this.ctlRemove = new System.Windows.Forms.Button();
			this.ctlRemove.Click += new System.EventHandler(this.ctlRemove_Click);
			this.ctlCaption = new System.Windows.Forms.Label();
			this.ctlIsEnabled = new System.Windows.Forms.CheckBox();
			this.ctlIsVisible = new System.Windows.Forms.CheckBox();
			this.ctlState = new System.Windows.Forms.ComboBox();
			this.ctlRole = new System.Windows.Forms.ComboBox();
			this.Label2 = new System.Windows.Forms.Label();
			this.Label3 = new System.Windows.Forms.Label();
			this.ctlClearAll = new System.Windows.Forms.Button();
			this.ctlClearAll.Click += new System.EventHandler(this.ctlClearAll_Click);
			this.SuspendLayout();
			//
			//ctlList
			//
			this.ctlList.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.ctlList.Location = new System.Drawing.Point(8, 88);
			this.ctlList.Name = "ctlList";
			this.ctlList.Size = new System.Drawing.Size(408, 82);
			this.ctlList.TabIndex = 7;
			//
			//ctlAdd
			//
			this.ctlAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.ctlAdd.Location = new System.Drawing.Point(352, 64);
			this.ctlAdd.Name = "ctlAdd";
			this.ctlAdd.Size = new System.Drawing.Size(64, 23);
			this.ctlAdd.TabIndex = 6;
			this.ctlAdd.Text = "Add";
			//
			//ctlRemove
			//
			this.ctlRemove.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.ctlRemove.Location = new System.Drawing.Point(352, 176);
			this.ctlRemove.Name = "ctlRemove";
			this.ctlRemove.Size = new System.Drawing.Size(64, 23);
			this.ctlRemove.TabIndex = 8;
			this.ctlRemove.Text = "Remove";
			//
			//ctlCaption
			//
			this.ctlCaption.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.ctlCaption.BackColor = SystemColors.ControlDark;
			this.ctlCaption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)238);
			this.ctlCaption.ForeColor = SystemColors.HighlightText;
			this.ctlCaption.Location = new System.Drawing.Point(0, 0);
			this.ctlCaption.Name = "ctlCaption";
			this.ctlCaption.Size = new System.Drawing.Size(424, 16);
			this.ctlCaption.TabIndex = 10;
			//
			//ctlIsEnabled
			//
			this.ctlIsEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.ctlIsEnabled.Checked = true;
			this.ctlIsEnabled.CheckState = System.Windows.Forms.CheckState.Checked;
			this.ctlIsEnabled.Location = new System.Drawing.Point(104, 64);
			this.ctlIsEnabled.Name = "ctlIsEnabled";
			this.ctlIsEnabled.Size = new System.Drawing.Size(88, 24);
			this.ctlIsEnabled.TabIndex = 5;
			this.ctlIsEnabled.Text = "Is Eabled:";
			//
			//ctlIsVisible
			//
			this.ctlIsVisible.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.ctlIsVisible.Checked = true;
			this.ctlIsVisible.CheckState = System.Windows.Forms.CheckState.Checked;
			this.ctlIsVisible.Location = new System.Drawing.Point(8, 64);
			this.ctlIsVisible.Name = "ctlIsVisible";
			this.ctlIsVisible.Size = new System.Drawing.Size(88, 24);
			this.ctlIsVisible.TabIndex = 4;
			this.ctlIsVisible.Text = "Is Visible:";
			//
			//ctlState
			//
			this.ctlState.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ctlState.Location = new System.Drawing.Point(200, 40);
			this.ctlState.Name = "ctlState";
			this.ctlState.Size = new System.Drawing.Size(96, 21);
			this.ctlState.TabIndex = 2;
			//
			//ctlRole
			//
			this.ctlRole.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ctlRole.Location = new System.Drawing.Point(104, 40);
			this.ctlRole.Name = "ctlRole";
			this.ctlRole.Size = new System.Drawing.Size(88, 21);
			this.ctlRole.TabIndex = 1;
			//
			//Label2
			//
			this.Label2.Location = new System.Drawing.Point(104, 24);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(88, 23);
			this.Label2.TabIndex = 29;
			this.Label2.Text = "Role Id:";
			//
			//Label3
			//
			this.Label3.Location = new System.Drawing.Point(200, 24);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(96, 23);
			this.Label3.TabIndex = 30;
			this.Label3.Text = "State Id:";
			//
			//ctlClearAll
			//
			this.ctlClearAll.Location = new System.Drawing.Point(8, 176);
			this.ctlClearAll.Name = "ctlClearAll";
			this.ctlClearAll.Size = new System.Drawing.Size(64, 23);
			this.ctlClearAll.TabIndex = 8;
			this.ctlClearAll.Text = "Clear All";
			//
			//RulePanel
			//
			this.Controls.Add(this.ctlClearAll);
			this.Controls.Add(this.ctlState);
			this.Controls.Add(this.ctlRole);
			this.Controls.Add(this.Label2);
			this.Controls.Add(this.Label3);
			this.Controls.Add(this.ctlIsEnabled);
			this.Controls.Add(this.ctlIsVisible);
			this.Controls.Add(this.ctlCaption);
			this.Controls.Add(this.ctlRemove);
			this.Controls.Add(this.ctlAdd);
			this.Controls.Add(this.ctlList);
			this.Name = "RulePanel";
			this.Size = new System.Drawing.Size(424, 200);
			this.ResumeLayout(false);
		}

		#endregion

		#region " Interface "
		/// <summary>
		/// These are raised by the button handlers. ClickAdd and ClickRemove subscribers do the
		/// actual collection change, and ClickClearAll fires after the rules are already cleared.
		/// </summary>
		public event System.EventHandler ClickAdd;
		public event System.EventHandler ClickRemove;
		public event System.EventHandler ClickClearAll;

		public string TextButtonAdd
		{
			get
			{
				return ctlAdd.Text;
			}
			set
			{
				ctlAdd.Text = value;
			}
		}

		public string TextButtonRemove
		{
			get
			{
				return ctlRemove.Text;
			}
			set
			{
				ctlRemove.Text = value;
			}
		}

		public string RoleId
		{
			get
			{
				return ctlRole.Text;
			}
		}

		public string StateId
		{
			get
			{
				return ctlState.Text;
			}
		}

		public bool IsEnabled
		{
			get
			{
				return ctlIsEnabled.Checked;
			}
		}

		public bool IsVisible
		{
			get
			{
				return ctlIsVisible.Checked;
			}
		}

		public int SelectedIndex
		{
			get
			{
				return ctlList.SelectedIndex;
			}
		}
		#endregion

		/// <summary>
		/// The base returns null, so DataBindRules leaves the list untouched until a subclass
		/// returns a collection.
		/// </summary>
		protected virtual RuleCollectionBase Rules
		{
			get
			{
				return null;
			}
		}

		public string Caption
		{
			get
			{
				return ctlCaption.Text;
			}
			set
			{
				ctlCaption.Text = value;
			}
		}

		/// <summary>
		/// Hook called after Clear All and after the rule editor closes. The base does nothing.
		/// </summary>
		protected virtual void Changed()
		{
		}

		private void InitializeEventHandlers()
		{
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(RulePanel_PolicyChanged);
		}

		/// <summary>
		/// Remembers the selected row by its text, rebuilds the list in collection order, and
		/// reselects that text if it still exists. If two rules render identically, Items.Contains
		/// matches and SelectedItem selects the first such row.
		/// </summary>
		private void DataBindRules()
		{
			string selectedRuleString = null;
			if (SelectedIndex >= 0)
			{
				selectedRuleString = Convert.ToString(ctlList.Items[SelectedIndex]);
			}
			if (Rules != null)
			{
				ctlList.ClearSelected();
				ctlList.Items.Clear();
				foreach (RuleBase rule in Rules)
				{
					ctlList.Items.Add(GetRuleString(rule));
				}
			}
			if (selectedRuleString != null && ctlList.Items.Contains(selectedRuleString))
			{
				ctlList.SelectedItem = selectedRuleString;
			}
		}

		private void DataBindState()
		{
			if (Policy == null)
				return;
			WinExplorerHelper.FillCombobox(ctlState, Policy.States);
		}

		private void DataBindRole()
		{
			if (Policy == null)
				return;
			WinExplorerHelper.FillCombobox(ctlRole, Policy.Roles);
		}

		private void DataBindAll()
		{
			DataBindRules();
			DataBindState();
			DataBindRole();
		}

		/// <summary>
		/// Roles and States refill only their own combo box, and PolicyBase refills everything.
		/// Rules are rebound in every case, so a PolicyBase change binds them twice.
		/// </summary>
		private void RulePanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			if (objectChanged == PolicyObjectChanged.Roles)
				DataBindRole();
			else if (objectChanged == PolicyObjectChanged.States)
				DataBindState();
			else if (objectChanged == PolicyObjectChanged.PolicyBase)
				DataBindAll();
			DataBindRules();
		}

		private void ctlAdd_Click(object sender, System.EventArgs e)
		{
			try 
			{
				if (ClickAdd != null)
					ClickAdd(sender, e);
				DataBindRules();
			}
			catch (System.Exception ex)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(ex);
			}
		}

		/// <summary>
		/// Returning early means ClickRemove subscribers can rely on SelectedIndex being at least
		/// 0.
		/// </summary>
		private void ctlRemove_Click(object sender, System.EventArgs e)
		{
			try 
			{
				if (SelectedIndex < 0)
					return;
				if (ClickRemove != null)
					ClickRemove(sender, e);
				DataBindRules();
			}
			catch (System.Exception ex)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void ctlClearAll_Click(object sender, System.EventArgs e)
		{
			try 
			{
				Rules.Clear();
				Changed();			
				if (ClickClearAll != null)
					ClickClearAll(sender, e);
			}
			catch (System.Exception ex)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void ctlList_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			try 
			{
				// Enter or Space without modifiers opens the editor at the list's top-left corner.
				// Location is converted to screen coordinates because the editor is a top-level
				// form.
				if ((((e.Modifiers == 0) && (e.KeyCode == Keys.Enter)) || ((e.Modifiers == 0) && (e.KeyCode == Keys.Space))) && ctlList.SelectedIndex >= 0)
				{
					// ctlList.Location is relative to this panel, so the panel converts it to the
					// list's screen position.
					Point point = ctlList.Parent.PointToScreen(ctlList.Location);
					// Show Rule editor
					ShowRuleEditor(ctlList.SelectedIndex, point.Y, point.X);
				}
			}
			catch (System.Exception ex)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void ctlList_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			try 
			{
				// Focusing the list here lets the Enter and Space path work after a click.
				// IndexFromPoint returns a negative value over empty space, which the range check
				// rejects. Any button selects a row, but only the right button opens the editor.
				ctlList.Select();

				int itemIndex = ctlList.IndexFromPoint(e.X, e.Y);

				if (itemIndex < 0 || itemIndex >= ctlList.Items.Count)
					return;
			
				ctlList.SelectedIndex = itemIndex;
				if (e.Button == MouseButtons.Right)
				{
					// Show Rule editor
					ShowRuleEditor(itemIndex, Control.MousePosition.Y, Control.MousePosition.X);
				}
			}
			catch (System.Exception ex)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void ctlList_DoubleClick(object sender, System.EventArgs e)
		{
			try 
			{
				ctlList.Select();
				if (ctlList.SelectedIndex < 0)
					return;
				// Show Rule editor
				ShowRuleEditor(ctlList.SelectedIndex, Control.MousePosition.Y, Control.MousePosition.X);
			}
			catch (System.Exception ex)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(ex);
			}
		}

		/// <summary>
		/// Holds only one editor reference. Each ShowRuleEditor call replaces it.
		/// </summary>
		private RuleEditor _RuleEditor;
		/// <summary>
		/// Leaving the editor commits: Changed runs, the editor is closed and dropped, and the
		/// index captured beforehand is reapplied to the list.
		/// </summary>
		private void _RuleEditor_Deactivate(object sender, EventArgs e)
		{
			int currSelectedIndex = ctlList.SelectedIndex;
			// Changed
			Changed();
			// Close editor
			_RuleEditor.Close();
			_RuleEditor = null;
			// Reselect index
			ctlList.SelectedIndex = currSelectedIndex;
		}

		/// <summary>
		/// The rule is found by list position, which matches collection order because DataBindRules
		/// adds rules in enumeration order. Manual start position makes Show honour the given
		/// screen Top and Left.
		/// </summary>
		private void ShowRuleEditor(int itemIndex, int topPosition, int leftPosition)
		{			
			if (itemIndex < 0)
				return;
			
			RuleBase rule = GetRuleByIndex(itemIndex);
				
			// Show the editor
			_RuleEditor = new RuleEditor(rule);
			_RuleEditor.Deactivate += _RuleEditor_Deactivate;
			// Editor caption
			_RuleEditor.Caption = string.Format("{0} {1}", Caption, GetRuleString(rule));
				
			// Show the editor
			_RuleEditor.StartPosition = FormStartPosition.Manual;
			_RuleEditor.Top = topPosition;
			_RuleEditor.Left = leftPosition;
			_RuleEditor.Show();
		}

		/// <summary>
		/// Only ActionRule and PropertyRule produce text. Any other rule type appears as an empty
		/// row.
		/// </summary>
		private string GetRuleString(RuleBase rule)
		{
			Debug.Assert(rule != null);

			if (rule is ActionRule || rule is PropertyRule)
				return rule.ToString();
			else
				return string.Empty;
		}

		/// <summary>
		/// Walks the enumeration counting items. For example, index 2 returns the third rule. An
		/// index past the end returns null.
		/// </summary>
		private RuleBase GetRuleByIndex(int index)
		{
			int selectIndex = 0;

			foreach (RuleBase rule in Rules)
			{
				if (selectIndex == index)
					return rule;
				selectIndex += 1;
			}
			return null;
		}
	}
}
