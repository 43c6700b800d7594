/*
 * Binds the list panel to the policy's Roles collection. Add creates a role from the typed name,
 * Remove deletes the selected role by Id, and Clear All empties the collection; each then reports
 * a Roles change. The list is rebuilt on a Roles or PolicyBase change.
 */
using QuabeTro.Constable;
using QuabeTro.Constable.Model;
using System.Windows.Forms;
 
namespace QuabeTro.Constable.WinExplorerCS 
{
	public class RolesPanel : ListPanel 
	{
		#region  Private\Protected Declarations


		#endregion

		#region Constructors

		public RolesPanel()
		{
			InitializeEventHandlers();
		}

		#endregion 

		#region Enumerations

		#endregion


		#region Event Handlers

		private void InitializeEventHandlers()
		{
			ClickAdd += new System.EventHandler(RolesPanel_ClickAdd);
			ClickRemove += new System.EventHandler(RolesPanel_ClickRemove);
			ClickClearAll += new System.EventHandler(RolesPanel_ClickClearAll);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(ListPanel_PolicyChanged);
		}

		protected override void Changed()
		{
			NotificationDispatcher.OnChange(PolicyObjectChanged.Roles);
		}

		private void RolesPanel_ClickAdd(object sender, System.EventArgs e)
		{
			Policy.Roles.AddNew(NewValue);
			Changed();
		}

		private void RolesPanel_ClickRemove(object sender, System.EventArgs e)
		{
			// SelectedItem is never null here, since ListPanel skips ClickRemove without a
			// selection.
			Policy.Roles.RemoveAt(SelectedItem.Id);
			Changed();
		}

		private void RolesPanel_ClickClearAll(object sender, System.EventArgs e)
		{
			Policy.Roles.Clear();
			Changed();
		}

		private void ListPanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			// Any other change kind leaves the list as it is.
			if (objectChanged == PolicyObjectChanged.Roles || objectChanged == PolicyObjectChanged.PolicyBase)
				DataBind();
		}
		#endregion

		#region Public Properties

		protected override NamedObjectCollectionBase AuthorizationObjects
		{
			get
			{
				// Null until a policy is loaded, so DataBind does nothing before then.
				if(Policy == null)
					return null;
				else
					return Policy.Roles;
			}
		}

		#endregion

		#region Public\Protected Functions

		#endregion 
	}
}
