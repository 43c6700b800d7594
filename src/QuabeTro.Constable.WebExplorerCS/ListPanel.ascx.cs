/*
 * A reusable list editor made of a caption, a text box for a new entry, a list box, and add and
 * remove buttons. Clicks on the two buttons are raised again as the control's own AddClick and
 * RemoveClick events, with the control as sender. The hosting page decides what adding or removing
 * means: it reads NewValue or SelectedValue in its handler and fills List itself.
 */
using System;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

namespace QuabeTro.Constable.WebExplorerCS
{
	public class ListPanel : System.Web.UI.UserControl
	{
		protected System.Web.UI.WebControls.Label ctlCaption;
		protected System.Web.UI.WebControls.TextBox ctlNewName;
		protected System.Web.UI.WebControls.Button ctlAdd;
		protected System.Web.UI.WebControls.ListBox ctlList;
		protected System.Web.UI.WebControls.Button ctlRemove;

		public event System.EventHandler AddClick;
		public event System.EventHandler RemoveClick;
		

		/// <summary>
		/// Raises AddClick only when a handler is attached; with no subscriber, a click on the add
		/// button does nothing.
		/// </summary>
		protected virtual void OnAddClick (System.EventArgs e)
		{
			if (AddClick!= null)
			{
				AddClick (this, e);	
			}
		}
		protected virtual void OnRemoveClick (System.EventArgs e)
		{
			if (RemoveClick!= null)
			{
				RemoveClick (this, e);
			}
		}
		private void Page_Load(object sender, System.EventArgs e)
		{
		}


		private void ctlAdd_Click(object sender, System.EventArgs e)
		{
			OnAddClick (e);
		}

		private void ctlRemove_Click(object sender, System.EventArgs e)
		{
			OnRemoveClick (e);
		}
		
		/// <summary>
		/// Binds only the list box and not the base control tree, so the caption and text box keep
		/// their current values.
		/// </summary>
		public override void DataBind()
		{
			ctlList.DataBind();	
		}

		public string SelectedValue
		{
			get
			{
				return ctlList.SelectedValue;
			}
			set
			{
				ctlList.SelectedValue = value;
			}
		}
		public string NewValue
		{
			get
			{
				return ctlNewName.Text;
			}
			set
			{
				ctlNewName.Text = value;
			}
		}
		/// <summary>
		/// Exposed so the host can set a data source on the list box and bind it directly, as
		/// MainForm does through BindListControl.
		/// </summary>
		public System.Web.UI.WebControls.ListBox List 
		{
			get
			{
				return ctlList;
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
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
			this.ctlAdd.Click += new System.EventHandler(this.ctlAdd_Click);
			this.ctlRemove.Click += new System.EventHandler(this.ctlRemove_Click);
		}
		#endregion
	}
}
