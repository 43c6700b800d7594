using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

using QuabeTro.Constable;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable.WebExplorerCS
{
	public class DownloadXml : System.Web.UI.Page
	{
		private string _XmlSource =string.Empty;
	

		/// <summary>
		/// Postbacks return early. Only the first GET sends the XML.
		/// </summary>
		private void Page_Load(object sender, System.EventArgs e)
		{
			// Put user code to initialize the page here
			if (IsPostBack)
			{
				return;
			}
			LoadXml ();
			WriteXml ();
		}



		private void LoadXml ()
		{
			if (Session["Xml"]!=null)
			{
				_XmlSource = (string) Session["Xml"];
				// Cleared after reading, so the policy handed over by MainForm is written once. A
				// reload, or opening this page directly, writes an empty text/xml body.
				Session["Xml"] = null;
			}
		}
		private void WriteXml ()
		{
			Response.Clear ();
			Response.ContentType = "text/xml";
			Response.Write (_XmlSource);
			// Ends the response here so that none of the page's own markup follows the XML.
			Response.End ();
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
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
			this.Load += new System.EventHandler(this.Page_Load);
		}
		#endregion

		
	}
}
