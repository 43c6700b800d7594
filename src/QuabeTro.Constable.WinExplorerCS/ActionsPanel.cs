/*
 * Binds the list panel to the policy's Actions collection. Add, Remove and Clear All change that
 * collection and then report an Actions change, and the list is refilled only when an Actions or
 * PolicyBase change arrives.
 */
using System;
using QuabeTro.Constable;
using QuabeTro.Constable.Model;
using System.Windows.Forms;

namespace QuabeTro.Constable.WinExplorerCS 
{	
	public class ActionsPanel : ListPanel 
	{
		#region  Private\Protected Declarations

		#endregion

		#region Constructors

		public ActionsPanel()
		{
			InitializeEventHandlers();
		}

		#endregion 

		#region Enumerations

		#endregion

		#region Event Handlers

		private void InitializeEventHandlers()
		{
			ClickAdd += new System.EventHandler(ActionsPanel_ClickAdd);
			ClickRemove += new System.EventHandler(ActionsPanel_ClickRemove);
			ClickClearAll += new System.EventHandler(ActionsPanel_ClickClearAll);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(ListPanel_PolicyChanged);
		}

		protected override void Changed()
		{
			NotificationDispatcher.OnChange(PolicyObjectChanged.Actions);
		}

		private void ActionsPanel_ClickAdd(object sender, System.EventArgs e)
		{
			// NewValue is not empty here, because ListPanel drops the click before raising
			// ClickAdd when the text box is empty.
			Policy.Actions.AddNew(NewValue);
			Changed();
		}

		private void ActionsPanel_ClickRemove(object sender, System.EventArgs e)
		{
			// Removes by the selected item's Id, not its list position; ListPanel raises
			// ClickRemove only when SelectedItem is non-null.
			Policy.Actions.RemoveAt(SelectedItem.Id);
			Changed();
		}

		private void ActionsPanel_ClickClearAll(object sender, System.EventArgs e)
		{
			Policy.Actions.Clear();
			Changed();
		}

		private void ListPanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			if (objectChanged == PolicyObjectChanged.Actions || objectChanged == PolicyObjectChanged.PolicyBase)
				DataBind();
		}
		#endregion

		#region Public Properties

		protected override NamedObjectCollectionBase AuthorizationObjects
		{
			get
			{
				if(Policy == null)
					return null;
				else
					return Policy.Actions;
			}
		}
		
		#endregion

		#region Public\Protected Functions

		#endregion 
	}
}
