/*
 * Walks a form's control tree and gives every PanelBase it finds the current policy and a
 * reference back to this dispatcher, then relays change notifications to those same panels.
 * Replacing the policy, from XML or directly, repeats that walk before broadcasting PolicyBase, so
 * each panel already holds the new policy when it is told to refresh.
 */
using QuabeTro.Constable.Model;
using System.Windows.Forms;

namespace QuabeTro.Constable.WinExplorerCS
{
	public class PanelNotificationDispatcher
	{
		private Form _Form;
		private AuthorizationPolicy _Policy;

		public PanelNotificationDispatcher(Form panelsForm, ref AuthorizationPolicy policy)
		{
			_Policy = policy;
			_Form = panelsForm;
			InitializePanels(_Form.Controls);
		}

		private void InitializePanels(Control.ControlCollection controls)
		{
			foreach (Control ctl in controls)
			{
				if (ctl.Controls.Count > 0)
					InitializePanels(ctl.Controls);
				if (ctl is PanelBase)
				{
					((PanelBase)ctl).Policy = _Policy;
					((PanelBase)ctl).NotificationDispatcher = this;
				}
			}
		}

		public void OnChange(PolicyObjectChanged objectChanged)
		{
			ChangePanels(_Form.Controls, objectChanged);
		}

		public void OnChange(string xml)
		{
			_Policy = AuthorizationPolicyLoader.LoadFromXml(xml);
			InitializePanels(_Form.Controls);

			OnChange(PolicyObjectChanged.PolicyBase);
		}

		public void OnChange(AuthorizationPolicy policy)
		{
			_Policy = policy;
			InitializePanels(_Form.Controls);

			OnChange(PolicyObjectChanged.PolicyBase);
		}

		private void ChangePanels(Control.ControlCollection controls, PolicyObjectChanged objectChanged)
		{
			foreach (Control ctl in controls)
			{
				// Children are visited before their container, so nested panels get the
				// notification before any PanelBase that holds them.
				if (ctl.Controls.Count > 0)
					ChangePanels(ctl.Controls, objectChanged);
				if (ctl is PanelBase)
					((PanelBase)ctl).OnChange(objectChanged);
			}
		}
	}
}
