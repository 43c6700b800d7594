/*
 * Edits the Name and Description of a NamedObjectBase in a small dialog derived from EditorBase.
 * The object's current values are copied into two text boxes when the editor is constructed. When
 * the form loses activation, both values are written back to the same object and the form hides
 * itself. Errors in either step are passed to WinExplorerHelper.ThrowError.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using QuabeTro.Constable.Model;

namespace QuabeTro.Constable.WinExplorerCS
{
	public class NamedObjectEditor : EditorBase
	{
		private System.ComponentModel.Container components = null;
		internal System.Windows.Forms.Label Label2;
		internal System.Windows.Forms.Label Label3;
		internal System.Windows.Forms.TextBox ctlName;
		internal System.Windows.Forms.TextBox ctlDescription;

		public NamedObjectEditor()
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
			this.Label2 = new System.Windows.Forms.Label();
			this.Deactivate += new System.EventHandler(this.NamedObjectEditor_Deactivate);
			this.Label3 = new System.Windows.Forms.Label();
			this.ctlName = new System.Windows.Forms.TextBox();
			this.ctlDescription = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			//
			//Label2
			//
			this.Label2.Location = new System.Drawing.Point(8, 24);
			this.Label2.Name = "Label2";
			this.Label2.Size = new System.Drawing.Size(64, 16);
			this.Label2.TabIndex = 1;
			this.Label2.Text = "Name:";
			//
			//Label3
			//
			this.Label3.Location = new System.Drawing.Point(8, 48);
			this.Label3.Name = "Label3";
			this.Label3.Size = new System.Drawing.Size(64, 16);
			this.Label3.TabIndex = 2;
			this.Label3.Text = "Description:";
			//
			//ctlName
			//
			this.ctlName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.ctlName.Location = new System.Drawing.Point(72, 24);
			this.ctlName.Name = "ctlName";
			this.ctlName.Size = new System.Drawing.Size(184, 20);
			this.ctlName.TabIndex = 4;
			this.ctlName.Text = "";
			//
			//ctlDescription
			//
			this.ctlDescription.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.ctlDescription.Location = new System.Drawing.Point(72, 48);
			this.ctlDescription.Name = "ctlDescription";
			this.ctlDescription.Size = new System.Drawing.Size(184, 20);
			this.ctlDescription.TabIndex = 5;
			this.ctlDescription.Text = "";
			//
			//NamedObjectEditor
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(264, 74);
			this.Controls.Add(this.ctlDescription);
			this.Controls.Add(this.ctlName);
			this.Controls.Add(this.Label3);
			this.Controls.Add(this.Label2);
			this.Name = "NamedObjectEditor";
			this.Controls.SetChildIndex(this.Label2, 0);
			this.Controls.SetChildIndex(this.Label3, 0);
			this.Controls.SetChildIndex(this.ctlName, 0);
			this.Controls.SetChildIndex(this.ctlDescription, 0);
			this.ResumeLayout(false);
		}

		#endregion

		/// <summary>
		/// Chains to the parameterless constructor first, so the text boxes exist before they are
		/// filled from the object.
		/// </summary>
		[CLSCompliant(false)] public NamedObjectEditor(NamedObjectBase namedObject): this()
		{
			try
			{
				_NamedObject = namedObject;
				ctlName.Text = _NamedObject.Name;
				ctlDescription.Text = _NamedObject.Description;

			}
			catch (System.Exception e)
			{
				// Will trap and throw to the caller
				WinExplorerHelper.ThrowError(e);
			}
		}

		/// <summary>
		/// This is the object being edited, set only by the constructor that takes an object.
		/// NamedObjectEditor_Deactivate writes into it.
		/// </summary>
		private NamedObjectBase _NamedObject;

		/// <summary>
		/// Losing activation counts as committing. Both fields are written back every time, whether
		/// or not the text changed, and only then does the form hide.
		/// </summary>
		private void NamedObjectEditor_Deactivate(object sender, System.EventArgs e)
		{
			try
			{
				_NamedObject.Name = ctlName.Text;
				_NamedObject.Description = ctlDescription.Text;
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
