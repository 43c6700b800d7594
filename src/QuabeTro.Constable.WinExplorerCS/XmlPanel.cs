/*
 * Offers an editable box for XML to load and a read-only box showing the current policy as XML.
 * Load hands the typed text to NotificationDispatcher.OnChange, and each PolicyChanged
 * notification regenerates the read-only box through AuthorizationPolicyLoader.GetXml. Clicking
 * the read-only box selects all of its text, and Ctrl+A does the same in the load box. Both
 * captions stay blank until CaptionUp and CaptionDown are assigned.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace QuabeTro.Constable.WinExplorerCS
{
	/// <summary>
	/// Shows the policy as XML and loads a policy from XML typed or pasted in.
	/// </summary>
	public class XmlPanel : PanelBase
	{
		#region  Private\Protected Declarations
		//Required by the Windows Form Designer
		private System.ComponentModel.Container components = null;

		internal System.Windows.Forms.Label ctlCaptionUp;
		internal System.Windows.Forms.Splitter ctlSplitter;
		/// <summary>
		/// Read-only, and its text is replaced on every policy notification, so hand edits are
		/// impossible and nothing typed here is kept.
		/// </summary>
		internal System.Windows.Forms.TextBox ctlCurrentXml;
		internal System.Windows.Forms.Button ctlLoadXml;
		internal System.Windows.Forms.Panel ctlPanelDown;
		internal System.Windows.Forms.Panel ctlPanelUp;
		internal System.Windows.Forms.Label ctlCaptionDown;
		/// <summary>
		/// AcceptsReturn and AcceptsTab are set, so Enter and Tab go into the XML text instead of
		/// moving focus or pressing a form button.
		/// </summary>
		internal System.Windows.Forms.TextBox ctlXmlToLoad;
		#endregion

		#region Constructors

		public XmlPanel()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
			// Handlers are wired after InitializeComponent, once the control fields exist.
			InitializeEventHandlers();
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// The designer gives this label no text, so the caption is empty unless a caller sets it.
		/// </summary>
		public string CaptionUp
		{
			get
			{
				return ctlCaptionUp.Text;
			}
			set
			{
				ctlCaptionUp.Text = value;
			}
		}

		public string CaptionDown
		{
			get
			{
				return ctlCaptionDown.Text;
			}
			set
			{
				ctlCaptionDown.Text = value;
			}
		}

		#endregion

		#region Event Handlers

		private void InitializeEventHandlers()
		{
			ctlLoadXml.Click += new System.EventHandler(ctlLoadXml_Click);
			// A click selects all of the read-only XML so it can be copied in one step.
			ctlCurrentXml.Click += new System.EventHandler(ctlCurrentXml_Click);
			ctlXmlToLoad.KeyDown += new KeyEventHandler(ctlXmlToLoad_KeyDown);
			PolicyChanged += new PanelBase.PolicyChangedEventHandler(XmlPanel_PolicyChanged);
		}

		private void ctlLoadXml_Click(object sender, System.EventArgs e)
		{
			try
			{
				// The dispatcher parses the text, replaces the shared policy and rebinds every
				// panel, this one included. Any failure is reported through ThrowError.
				NotificationDispatcher.OnChange(ctlXmlToLoad.Text);
			}
			catch (Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void XmlPanel_PolicyChanged(PolicyObjectChanged objectChanged)
		{
			try
			{
				// Policy stays null until a dispatcher assigns one, and the XML shown last is kept.
				if (Policy == null)
					return;

				// The whole text is regenerated whatever kind of object changed, since the
				// notification value is not checked.
				ctlCurrentXml.Text = AuthorizationPolicyLoader.GetXml(Policy);
			}
			catch (Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void ctlCurrentXml_Click(object sender, EventArgs e)
		{
			try
			{
				ctlCurrentXml.SelectAll();
			}
			catch (Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void ctlXmlToLoad_KeyDown(object sender, KeyEventArgs e)
		{
			// Multiline text boxes do not select all on Ctrl+A by themselves. Modifiers must equal
			// Control exactly, so Ctrl+Shift+A is ignored.
			if (e.Modifiers == Keys.Control && e.KeyCode == Keys.A)
				ctlXmlToLoad.SelectAll();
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
			Font captionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
			this.ctlCaptionUp = new System.Windows.Forms.Label();
			this.ctlCaptionDown = new System.Windows.Forms.Label();
			this.ctlXmlToLoad = new System.Windows.Forms.TextBox();
			this.ctlCurrentXml = new System.Windows.Forms.TextBox();
			this.ctlLoadXml = new System.Windows.Forms.Button();
			this.ctlPanelUp = new System.Windows.Forms.Panel();
			this.ctlPanelDown = new System.Windows.Forms.Panel();
			this.ctlSplitter = new System.Windows.Forms.Splitter();
			this.ctlPanelUp.SuspendLayout();
			this.ctlPanelDown.SuspendLayout();
			this.SuspendLayout();
			// 
			// ctlCaptionUp
			// 
			this.ctlCaptionUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.ctlCaptionUp.BackColor = System.Drawing.SystemColors.ControlDark;
			this.ctlCaptionUp.Font = captionFont;
			this.ctlCaptionUp.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.ctlCaptionUp.Location = new System.Drawing.Point(0, 0);
			this.ctlCaptionUp.Name = "ctlCaptionUp";
			this.ctlCaptionUp.Size = new System.Drawing.Size(568, 16);
			this.ctlCaptionUp.TabIndex = 0;
			// 
			// ctlCaptionDown
			// 
			this.ctlCaptionDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.ctlCaptionDown.BackColor = System.Drawing.SystemColors.ControlDark;
			this.ctlCaptionDown.Font = captionFont;
			this.ctlCaptionDown.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.ctlCaptionDown.Location = new System.Drawing.Point(0, 8);
			this.ctlCaptionDown.Name = "ctlCaptionDown";
			this.ctlCaptionDown.Size = new System.Drawing.Size(568, 16);
			this.ctlCaptionDown.TabIndex = 5;
			// 
			// ctlXmlToLoad
			// 
			this.ctlXmlToLoad.AcceptsReturn = true;
			this.ctlXmlToLoad.AcceptsTab = true;
			this.ctlXmlToLoad.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.ctlXmlToLoad.Location = new System.Drawing.Point(8, 48);
			this.ctlXmlToLoad.Multiline = true;
			this.ctlXmlToLoad.Name = "ctlXmlToLoad";
			this.ctlXmlToLoad.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.ctlXmlToLoad.Size = new System.Drawing.Size(552, 96);
			this.ctlXmlToLoad.TabIndex = 2;
			this.ctlXmlToLoad.Text = "";
			// 
			// ctlCurrentXml
			// 
			this.ctlCurrentXml.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.ctlCurrentXml.Location = new System.Drawing.Point(8, 32);
			this.ctlCurrentXml.Multiline = true;
			this.ctlCurrentXml.Name = "ctlCurrentXml";
			this.ctlCurrentXml.ReadOnly = true;
			this.ctlCurrentXml.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.ctlCurrentXml.Size = new System.Drawing.Size(552, 136);
			this.ctlCurrentXml.TabIndex = 3;
			this.ctlCurrentXml.Text = "";
			// 
			// ctlLoadXml
			// 
			this.ctlLoadXml.Location = new System.Drawing.Point(8, 24);
			this.ctlLoadXml.Name = "ctlLoadXml";
			this.ctlLoadXml.Size = new System.Drawing.Size(64, 23);
			this.ctlLoadXml.TabIndex = 1;
			this.ctlLoadXml.Text = "&Load";
			// 
			// ctlPanelUp
			// 
			this.ctlPanelUp.Controls.Add(this.ctlCaptionUp);
			this.ctlPanelUp.Controls.Add(this.ctlLoadXml);
			this.ctlPanelUp.Controls.Add(this.ctlXmlToLoad);
			this.ctlPanelUp.Dock = System.Windows.Forms.DockStyle.Top;
			this.ctlPanelUp.Location = new System.Drawing.Point(0, 0);
			this.ctlPanelUp.Name = "ctlPanelUp";
			this.ctlPanelUp.Size = new System.Drawing.Size(568, 152);
			this.ctlPanelUp.TabIndex = 6;
			// 
			// ctlPanelDown
			// 
			this.ctlPanelDown.Controls.Add(this.ctlCaptionDown);
			this.ctlPanelDown.Controls.Add(this.ctlCurrentXml);
			this.ctlPanelDown.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ctlPanelDown.Location = new System.Drawing.Point(0, 152);
			this.ctlPanelDown.Name = "ctlPanelDown";
			this.ctlPanelDown.Size = new System.Drawing.Size(568, 176);
			this.ctlPanelDown.TabIndex = 7;
			// 
			// ctlSplitter
			// 
			this.ctlSplitter.Dock = System.Windows.Forms.DockStyle.Top;
			this.ctlSplitter.Location = new System.Drawing.Point(0, 152);
			this.ctlSplitter.MinExtra = 100;
			this.ctlSplitter.MinSize = 100;
			this.ctlSplitter.Name = "ctlSplitter";
			this.ctlSplitter.Size = new System.Drawing.Size(568, 5);
			this.ctlSplitter.TabIndex = 8;
			this.ctlSplitter.TabStop = false;
			// 
			// XmlPanel
			// 
			this.Controls.Add(this.ctlSplitter);
			this.Controls.Add(this.ctlPanelDown);
			this.Controls.Add(this.ctlPanelUp);
			this.Name = "XmlPanel";
			this.Size = new System.Drawing.Size(568, 328);
			this.ctlPanelUp.ResumeLayout(false);
			this.ctlPanelDown.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
