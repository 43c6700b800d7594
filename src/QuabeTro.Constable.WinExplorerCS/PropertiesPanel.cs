/*
 * Binds the list panel to the policy's Properties collection. Add, Remove and Clear All edit that
 * collection and report a Properties change, the tag on which PropertyRulePanel refills its
 * property list. The list here refills on Properties or PolicyBase changes.
 */
using QuabeTro.Constable;
using QuabeTro.Constable.Model;
using System.Windows.Forms;
 
namespace QuabeTro.Constable.WinExplorerCS 
{
	public class PropertiesPanel : ListPanel 
	{
		#region  Private\Protected Declarations


		#endregion

		#region Constructors

		public PropertiesPanel()
		{
			InitializeEventHandlers();
		}

		#endregion 

		#region Enumerations

		#endregion

		#region Event Handlers

		private void InitializeEventHandlers()
		{
			ClickAdd += new System.EventHandler(PropertiesPanel_ClickAdd);
			ClickRemove += new System.EventHandler(PropertiesPanel_ClickRemove);
			ClickClearAll += new System.EventHandler(PropertiesPanel_ClickClearAll);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(ListPanel_PolicyChanged);
		}

		protected override void Changed()
		{
			NotificationDispatcher.OnChange(PolicyObjectChanged.Properties);
		}

		private void PropertiesPanel_ClickAdd(object sender, System.EventArgs e)
		{
			Policy.Properties.AddNew(NewValue);
			Changed();
		}

		private void PropertiesPanel_ClickRemove(object sender, System.EventArgs e)
		{
			// Looks up the item by Id; ListPanel raises this event only with a row selected.
			Policy.Properties.RemoveAt(SelectedItem.Id);
			Changed();
		}


		private void PropertiesPanel_ClickClearAll(object sender, System.EventArgs e)
		{
			Policy.Properties.Clear();
			Changed();
		}

		private void ListPanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			if (objectChanged == PolicyObjectChanged.Properties || objectChanged == PolicyObjectChanged.PolicyBase)
				DataBind();
		}
		#endregion

		#region Public Properties

		protected override NamedObjectCollectionBase AuthorizationObjects
		{
			get
			{
				// Null before a policy is set, which makes DataBind keep the list as it is.
				if(Policy == null)
					return null;
				else
					return Policy.Properties;
			}
		}

		#endregion

		#region Public\Protected Functions

		#endregion 
	}
}
