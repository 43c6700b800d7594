/*
 * Edits the policy's property rules, where each rule ties a property chosen from a drop-down list
 * to the role, state, visibility and enablement values inherited from RulePanel. Add and Remove
 * change Policy.PropertyRules and then report a PropertyRules change. The property list is
 * refilled from Policy.Properties when a Properties or PolicyBase change arrives.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using QuabeTro.Constable.Model;
using QuabeTro.Constable;

namespace QuabeTro.Constable.WinExplorerCS 
{
	public class PropertyRulePanel : RulePanel 
	{
		#region  Private\Protected Declarations
		//Required by the Windows Form Designer
		private System.ComponentModel.Container components = null;

		internal System.Windows.Forms.Label Label1;
		internal System.Windows.Forms.ComboBox ctlProperty;
		#endregion

		#region Constructors

		public PropertyRulePanel()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
			// Controls are created first because the wired handler fills ctlProperty.
			InitializeEventHandlers();
		}

		#endregion 

		#region Enumerations


		#endregion

		#region Event Handlers

		private void InitializeEventHandlers()
		{
			ClickAdd += new System.EventHandler(PropertyRulePanel_ClickAdd);
			ClickRemove += new System.EventHandler(PropertyRulePanel_ClickRemove);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(PropertyRulePanel_PolicyChanged);
		}

		protected override void Changed()
		{
			NotificationDispatcher.OnChange(PolicyObjectChanged.PropertyRules);
		}

		private void PropertyRulePanel_ClickAdd(object sender, System.EventArgs e)
		{
			// PropertyId is the combo's Text, which is empty while no property is selected in the
			// DropDownList.
			Policy.PropertyRules.AddNew(PropertyId,RoleId,StateId,IsVisible,IsEnabled);
			Changed();
		}

		private void PropertyRulePanel_ClickRemove(object sender, System.EventArgs e)
		{
			// Removes by position in the rule collection rather than by an id.
			Policy.PropertyRules.RemoveAt(SelectedIndex);
			Changed();
		}

		private void PropertyRulePanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			// Other change kinds, including this panel's own PropertyRules tag, leave the property
			// list as it is.
			if (objectChanged == PolicyObjectChanged.Properties || objectChanged == PolicyObjectChanged.PolicyBase)
				DataBindProperties();

		}
		#endregion

		#region Public\Protected Functions

		private void DataBindProperties()
		{
			// Without a policy the combo keeps whatever items it already has.
			if (Policy == null)
				return;

			WinExplorerHelper.FillCombobox(ctlProperty,Policy.Properties);
		}
		#endregion 

		#region Public Properties

		public string PropertyId
		{
			get
			{
				return ctlProperty.Text;
			}
		}

		protected override RuleCollectionBase Rules
		{
			get
			{
				// Null until a policy is set; otherwise the collection the Add and Remove handlers
				// edit.
				if(Policy == null)
					return null;
				else
					return Policy.PropertyRules;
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
			this.ctlProperty = new System.Windows.Forms.ComboBox();
			this.Label1 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// ctlProperty
			// 
			this.ctlProperty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ctlProperty.Location = new System.Drawing.Point(8, 40);
			this.ctlProperty.Name = "ctlProperty";
			this.ctlProperty.Size = new System.Drawing.Size(88, 21);
			this.ctlProperty.TabIndex = 0;
			// 
			// Label1
			// 
			this.Label1.Location = new System.Drawing.Point(8, 24);
			this.Label1.Name = "Label1";
			this.Label1.Size = new System.Drawing.Size(88, 23);
			this.Label1.TabIndex = 8;
			this.Label1.Text = "Property Id:";
			// 
			// PropertyRulePanel
			// 
			this.Controls.Add(this.ctlProperty);
			this.Controls.Add(this.Label1);
			this.Name = "PropertyRulePanel";
			this.Controls.SetChildIndex(this.Label1, 0);
			this.Controls.SetChildIndex(this.ctlProperty, 0);
			this.ResumeLayout(false);

		}	
		#endregion
	}
}
