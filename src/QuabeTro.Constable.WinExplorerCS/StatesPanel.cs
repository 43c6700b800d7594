/*
 * Binds the list panel to the policy's States collection. Add, Remove and Clear All edit that
 * collection and report a States change, the same tag on which ActionRulePanel refills its target
 * state list. This list is rebuilt only on a States or PolicyBase change.
 */
using QuabeTro.Constable;
using QuabeTro.Constable.Model;
using System.Windows.Forms;
 
namespace QuabeTro.Constable.WinExplorerCS 
{
	public class StatesPanel : ListPanel 
	{
		#region  Private\Protected Declarations


		#endregion

		#region Constructors

		public StatesPanel()
		{
			InitializeEventHandlers();
		}

		#endregion 

		#region Enumerations

		#endregion

		#region Event Handlers

		protected override void Changed()
		{
			NotificationDispatcher.OnChange(PolicyObjectChanged.States);
		}

		private void InitializeEventHandlers()
		{
			ClickAdd += new System.EventHandler(StatesPanel_ClickAdd);
			ClickRemove += new System.EventHandler(StatesPanel_ClickRemove);
			ClickClearAll += new System.EventHandler(StatesPanel_ClickClearAll);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(ListPanel_PolicyChanged);
		}

		private void StatesPanel_ClickAdd(object sender, System.EventArgs e)
		{
			Policy.States.AddNew(NewValue);
			Changed();
		}

		private void StatesPanel_ClickRemove(object sender, System.EventArgs e)
		{
			// Removal is by the selected state's Id; ListPanel raises this event only with a row
			// selected.
			Policy.States.RemoveAt(SelectedItem.Id);
			Changed();
		}

		private void StatesPanel_ClickClearAll(object sender, System.EventArgs e)
		{
			Policy.States.Clear();
			Changed();
		}

		private void ListPanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			// Other change kinds, such as Roles or Actions, leave this list untouched.
			if (objectChanged == PolicyObjectChanged.States || objectChanged == PolicyObjectChanged.PolicyBase)
				DataBind();
		}

		#endregion

		#region Public Properties

		protected override NamedObjectCollectionBase AuthorizationObjects
		{
			get
			{
				// Null before a policy is set; otherwise the collection DataBind copies into the
				// list.
				if(Policy == null)
					return null;
				else
					return Policy.States;
			}
		}

		#endregion

		#region Public\Protected Functions

		#endregion 
	}
}
