/*
 * Shows a rule's IsVisible and IsEnabled flags as two check boxes, copies them in when the editor
 * is built from a rule, and writes them back when the form loses activation. Layout, dragging and
 * Escape come from EditorBase. Exceptions in either step go to WinExplorerHelper.ThrowError.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable.WinExplorerCS
{
	/// <summary>
	/// Pop-up editor for a rule's visible and enabled flags, committed on deactivation like the
	/// name editor.
	/// </summary>
	public class RuleEditor : QuabeTro.Constable.WinExplorerCS.EditorBase
	{
		private System.ComponentModel.Container components = null;
		internal System.Windows.Forms.CheckBox ctlIsVisible;
		internal System.Windows.Forms.CheckBox ctlIsEnabled;

		public RuleEditor()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null ) components.Dispose() ;
			base.Dispose( disposing ) ;
		}

		#region " Windows Form Designer generated code	"

		[System.Diagnostics.DebuggerStepThrough()] private void InitializeComponent()
		{
			this.ctlIsVisible = new System.Windows.Forms.CheckBox();
			this.Deactivate += new System.EventHandler(this.RuleEditor_Deactivate);
			this.ctlIsEnabled = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			//
			//ctlIsVisible
			//
			this.ctlIsVisible.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.ctlIsVisible.Location = new System.Drawing.Point(8, 32);
			this.ctlIsVisible.Name = "ctlIsVisible";
			this.ctlIsVisible.TabIndex = 1;
			this.ctlIsVisible.Text = "IsVisible:";
			//
			//ctlIsEnabled
			//
			this.ctlIsEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.ctlIsEnabled.Location = new System.Drawing.Point(144, 32);
			this.ctlIsEnabled.Name = "ctlIsEnabled";
			this.ctlIsEnabled.TabIndex = 2;
			this.ctlIsEnabled.Text = "IsEnabled:";
			//
			//RuleEditor
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(264, 74);
			this.ControlBox = false;
			this.Controls.Add(this.ctlIsEnabled);
			this.Controls.Add(this.ctlIsVisible);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "RuleEditor";
			this.ShowInTaskbar = false;
			this.ResumeLayout(false);
		}

		#endregion

		/// <summary>
		/// this() runs InitializeComponent first, so the check boxes exist before the rule's flags
		/// are copied into them.
		/// </summary>
		[CLSCompliant(false)] public RuleEditor(RuleBase rule): this()
		{
			try
			{
				_rule = rule;
				ctlIsVisible.Checked = _rule.IsVisible;
				ctlIsEnabled.Checked = _rule.IsEnabled;

			}
			catch (System.Exception e)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(e);
			}
		}

		/// <summary>
		/// Set only by the rule constructor; the Deactivate handler writes the check boxes back to
		/// this object.
		/// </summary>
		private RuleBase _rule;

		/// <summary>
		/// Writes both check boxes to the rule on every deactivation, so there is no way to discard
		/// changes.
		/// </summary>
		private void RuleEditor_Deactivate(object sender, System.EventArgs e)
		{
			try
			{
				_rule.IsVisible = ctlIsVisible.Checked;
				_rule.IsEnabled = ctlIsEnabled.Checked;
				// The form is only hidden here; RulePanel closes it afterwards from its own
				// Deactivate handler.
				Hide();
			}
			catch (System.Exception ex)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(ex);
			}
		}
	}
}
