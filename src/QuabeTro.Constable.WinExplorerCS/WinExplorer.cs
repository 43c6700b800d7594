/*
 * Sets up a fixed-size form with three tabs of panels, then loads an authorization policy from an
 * embedded XML resource and hands it, together with the form, to a PanelNotificationDispatcher.
 * The designer code leaves each panel's Policy and NotificationDispatcher null. The Clear and
 * Reset buttons each build a new policy from the same resource and pass it to the dispatcher's
 * OnChange. Every failure is passed to WinExplorerHelper.ThrowError.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
namespace QuabeTro.Constable.WinExplorerCS
{
	public class WinExplorer : System.Windows.Forms.Form
	{
		internal System.Windows.Forms.TabControl TabStrip;
		internal System.Windows.Forms.TabPage TabEdit;
		internal System.Windows.Forms.TabPage TabTest;
		internal System.Windows.Forms.TabPage TabXml;

		internal RolesPanel ctlRoles;
		internal StatesPanel ctlStates;
		internal ActionsPanel ctlActions;
		internal PropertiesPanel ctlProperties;
		internal ActionRulePanel ctlActionRules;
		internal PropertyRulePanel ctlPropertyRules;
		internal System.Windows.Forms.Button ctlClearModel;
		internal System.Windows.Forms.Button ctlResetModel;
		internal XmlPanel ctlXmlPanel;
		internal TestPanel ctlTestPanel;

		/// <summary>
		/// Created once at startup; both buttons rely on it to deliver their new policy.
		/// </summary>
		private PanelNotificationDispatcher _NotificationDispatcher;

		/// <summary>
		/// Windows Forms needs a single-threaded apartment on the UI thread.
		/// </summary>
		[STAThread()]
		private static void Main()
		{
			System.Windows.Forms.Application.Run(new WinExplorer());
		}

		private System.ComponentModel.Container components = null;

		public WinExplorer()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();

			// Runs after InitializeComponent so the form handed to the dispatcher already has all
			// its panels built.
			InitializeAuthorizationPolicy();
		}

		// Form overrides dispose to clean up the component list.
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.TabStrip = new System.Windows.Forms.TabControl();
			this.TabEdit = new System.Windows.Forms.TabPage();
			this.ctlActionRules = new QuabeTro.Constable.WinExplorerCS.ActionRulePanel();
			this.ctlPropertyRules = new QuabeTro.Constable.WinExplorerCS.PropertyRulePanel();
			this.ctlProperties = new QuabeTro.Constable.WinExplorerCS.PropertiesPanel();
			this.ctlActions = new QuabeTro.Constable.WinExplorerCS.ActionsPanel();
			this.ctlStates = new QuabeTro.Constable.WinExplorerCS.StatesPanel();
			this.ctlRoles = new QuabeTro.Constable.WinExplorerCS.RolesPanel();
			this.ctlResetModel = new System.Windows.Forms.Button();
			this.ctlResetModel.Click += new System.EventHandler(this.ctlResetModel_Click);
			this.ctlClearModel = new System.Windows.Forms.Button();
			this.ctlClearModel.Click += new System.EventHandler(this.ctlClearModel_Click);
			this.TabTest = new System.Windows.Forms.TabPage();
			this.ctlTestPanel = new QuabeTro.Constable.WinExplorerCS.TestPanel();
			this.TabXml = new System.Windows.Forms.TabPage();
			this.ctlXmlPanel = new QuabeTro.Constable.WinExplorerCS.XmlPanel();
			this.TabStrip.SuspendLayout();
			this.TabEdit.SuspendLayout();
			this.TabTest.SuspendLayout();
			this.TabXml.SuspendLayout();
			this.SuspendLayout();
			// 
			// TabStrip
			// 
			this.TabStrip.Controls.Add(this.TabEdit);
			this.TabStrip.Controls.Add(this.TabTest);
			this.TabStrip.Controls.Add(this.TabXml);
			this.TabStrip.Dock = System.Windows.Forms.DockStyle.Fill;
			this.TabStrip.HotTrack = true;
			this.TabStrip.Location = new System.Drawing.Point(0, 0);
			this.TabStrip.Multiline = true;
			this.TabStrip.Name = "TabStrip";
			this.TabStrip.SelectedIndex = 0;
			this.TabStrip.Size = new System.Drawing.Size(888, 453);
			this.TabStrip.TabIndex = 0;
			// 
			// TabEdit
			// 
			this.TabEdit.Controls.Add(this.ctlActionRules);
			this.TabEdit.Controls.Add(this.ctlPropertyRules);
			this.TabEdit.Controls.Add(this.ctlProperties);
			this.TabEdit.Controls.Add(this.ctlActions);
			this.TabEdit.Controls.Add(this.ctlStates);
			this.TabEdit.Controls.Add(this.ctlRoles);
			this.TabEdit.Controls.Add(this.ctlResetModel);
			this.TabEdit.Controls.Add(this.ctlClearModel);
			this.TabEdit.Location = new System.Drawing.Point(4, 22);
			this.TabEdit.Name = "TabEdit";
			this.TabEdit.Size = new System.Drawing.Size(880, 427);
			this.TabEdit.TabIndex = 0;
			this.TabEdit.Text = "Edit policy";
			// 
			// ctlActionRules
			// 
			this.ctlActionRules.Caption = "Action rules:";
			this.ctlActionRules.Policy = null;
			this.ctlActionRules.Location = new System.Drawing.Point(8, 200);
			this.ctlActionRules.Name = "ctlActionRules";
			this.ctlActionRules.NotificationDispatcher = null;
			this.ctlActionRules.Size = new System.Drawing.Size(424, 200);
			this.ctlActionRules.TabIndex = 4;
			this.ctlActionRules.TextButtonAdd = "Add";
			this.ctlActionRules.TextButtonRemove = "Remo&ve";
			// 
			// ctlPropertyRules
			// 
			this.ctlPropertyRules.Caption = "Property rules:";
			this.ctlPropertyRules.Policy = null;
			this.ctlPropertyRules.Location = new System.Drawing.Point(448, 200);
			this.ctlPropertyRules.Name = "ctlPropertyRules";
			this.ctlPropertyRules.NotificationDispatcher = null;
			this.ctlPropertyRules.Size = new System.Drawing.Size(424, 200);
			this.ctlPropertyRules.TabIndex = 5;
			this.ctlPropertyRules.TextButtonAdd = "Add";
			this.ctlPropertyRules.TextButtonRemove = "Remove";
			// 
			// ctlProperties
			// 
			this.ctlProperties.BackColor = System.Drawing.SystemColors.Control;
			this.ctlProperties.Caption = "Properties:";
			this.ctlProperties.Policy = null;
			this.ctlProperties.Location = new System.Drawing.Point(672, 8);
			this.ctlProperties.Name = "ctlProperties";
			this.ctlProperties.NewValue = "";
			this.ctlProperties.NotificationDispatcher = null;
			this.ctlProperties.Size = new System.Drawing.Size(200, 176);
			this.ctlProperties.TabIndex = 3;
			this.ctlProperties.TextButtonAdd = "Add";
			this.ctlProperties.TextButtonRemove = "Rem&ove";
			// 
			// ctlActions
			// 
			this.ctlActions.BackColor = System.Drawing.SystemColors.Control;
			this.ctlActions.Caption = "Actions:";
			this.ctlActions.Policy = null;
			this.ctlActions.Location = new System.Drawing.Point(448, 8);
			this.ctlActions.Name = "ctlActions";
			this.ctlActions.NewValue = "";
			this.ctlActions.NotificationDispatcher = null;
			this.ctlActions.Size = new System.Drawing.Size(208, 176);
			this.ctlActions.TabIndex = 2;
			this.ctlActions.TextButtonAdd = "Add";
			this.ctlActions.TextButtonRemove = "Re&move";
			// 
			// ctlStates
			// 
			this.ctlStates.BackColor = System.Drawing.SystemColors.Control;
			this.ctlStates.Caption = "States:";
			this.ctlStates.Policy = null;
			this.ctlStates.Location = new System.Drawing.Point(232, 8);
			this.ctlStates.Name = "ctlStates";
			this.ctlStates.NewValue = "";
			this.ctlStates.NotificationDispatcher = null;
			this.ctlStates.Size = new System.Drawing.Size(200, 176);
			this.ctlStates.TabIndex = 1;
			this.ctlStates.TextButtonAdd = "A&dd";
			this.ctlStates.TextButtonRemove = "R&emove";
			// 
			// ctlRoles
			// 
			this.ctlRoles.BackColor = System.Drawing.SystemColors.Control;
			this.ctlRoles.Caption = "Roles:";
			this.ctlRoles.Policy = null;
			this.ctlRoles.Location = new System.Drawing.Point(8, 8);
			this.ctlRoles.Name = "ctlRoles";
			this.ctlRoles.NewValue = "";
			this.ctlRoles.NotificationDispatcher = null;
			this.ctlRoles.Size = new System.Drawing.Size(208, 176);
			this.ctlRoles.TabIndex = 0;
			this.ctlRoles.TextButtonAdd = "&Add";
			this.ctlRoles.TextButtonRemove = "&Remove";
			// 
			// ctlResetModel
			// 
			this.ctlResetModel.Location = new System.Drawing.Point(104, 400);
			this.ctlResetModel.Name = "ctlResetModel";
			this.ctlResetModel.Size = new System.Drawing.Size(80, 23);
			this.ctlResetModel.TabIndex = 7;
			this.ctlResetModel.Text = "Reset policy";
			// 
			// ctlClearModel
			// 
			this.ctlClearModel.Location = new System.Drawing.Point(16, 400);
			this.ctlClearModel.Name = "ctlClearModel";
			this.ctlClearModel.TabIndex = 6;
			this.ctlClearModel.Text = "Clear";
			// 
			// TabTest
			// 
			this.TabTest.Controls.Add(this.ctlTestPanel);
			this.TabTest.Location = new System.Drawing.Point(4, 22);
			this.TabTest.Name = "TabTest";
			this.TabTest.Size = new System.Drawing.Size(880, 427);
			this.TabTest.TabIndex = 1;
			this.TabTest.Text = "Test policy";
			// 
			// ctlTestPanel
			// 
			this.ctlTestPanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right));
			this.ctlTestPanel.Policy = null;
			this.ctlTestPanel.Location = new System.Drawing.Point(8, 8);
			this.ctlTestPanel.Name = "ctlTestPanel";
			this.ctlTestPanel.NotificationDispatcher = null;
			this.ctlTestPanel.Size = new System.Drawing.Size(864, 416);
			this.ctlTestPanel.TabIndex = 1;
			// 
			// TabXml
			// 
			this.TabXml.Controls.Add(this.ctlXmlPanel);
			this.TabXml.Location = new System.Drawing.Point(4, 22);
			this.TabXml.Name = "TabXml";
			this.TabXml.Size = new System.Drawing.Size(880, 427);
			this.TabXml.TabIndex = 2;
			this.TabXml.Text = "Xml";
			// 
			// ctlXmlPanel
			// 
			this.ctlXmlPanel.CaptionDown = "Current authorization engine xml source:";
			this.ctlXmlPanel.CaptionUp = "Load Xml to authorization engine:";
			this.ctlXmlPanel.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ctlXmlPanel.DockPadding.Left = 8;
			this.ctlXmlPanel.DockPadding.Right = 5;
			this.ctlXmlPanel.DockPadding.Top = 8;
			this.ctlXmlPanel.Policy = null;
			this.ctlXmlPanel.Location = new System.Drawing.Point(0, 0);
			this.ctlXmlPanel.Name = "ctlXmlPanel";
			this.ctlXmlPanel.NotificationDispatcher = null;
			this.ctlXmlPanel.Size = new System.Drawing.Size(880, 427);
			this.ctlXmlPanel.TabIndex = 0;
			// 
			// WinExplorer
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(888, 453);
			this.Controls.Add(this.TabStrip);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.Name = "FWinExplorer";
			this.Text = "Authorization Policy Explorer (C#)";
			this.TabStrip.ResumeLayout(false);
			this.TabEdit.ResumeLayout(false);
			this.TabTest.ResumeLayout(false);
			this.TabXml.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion

		/// <summary>
		/// Errors here are shown in a message box, leaving the form open without a dispatcher.
		/// </summary>
		private void InitializeAuthorizationPolicy()
		{
			try
			{
				AuthorizationPolicy policy = LoadPolicyFromResource();
				// The policy goes by ref, so the dispatcher may reassign this local, which is not
				// read afterwards.
				_NotificationDispatcher = new PanelNotificationDispatcher(this, ref policy);
			}
			catch(Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		/// <summary>
		/// Needs the dispatcher created at startup; if it is null, the call below throws and that
		/// exception reaches the same catch.
		/// </summary>
		private void ctlClearModel_Click(object sender, EventArgs e)
		{
			try
			{
				AuthorizationPolicy policy = LoadPolicyFromResource();
				// Clear starts from a freshly loaded policy and empties it, so the policy the
				// panels hold is replaced rather than changed.
				policy.Clear();
				_NotificationDispatcher.OnChange(policy);
			}
			catch(Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private void ctlResetModel_Click(object sender, EventArgs e)
		{
			try
			{
				// Reset reloads the embedded sample, discarding every edit made in the panels.
				_NotificationDispatcher.OnChange(LoadPolicyFromResource());
			}
			catch(Exception ex)
			{
				WinExplorerHelper.ThrowError(ex);
			}
		}

		private AuthorizationPolicy LoadPolicyFromResource()
		{
			// The embedded resource name is the form's namespace followed by "._dam.xml".
			string resourceName = typeof(WinExplorer).Namespace + "._dam.xml";
			return AuthorizationPolicyLoader.LoadFromXmlResource(resourceName);
		}
	}
}
