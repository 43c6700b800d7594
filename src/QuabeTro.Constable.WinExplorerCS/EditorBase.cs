/*
 * Provides a fixed-border dialog form with a dark caption strip docked at the top. Dragging the
 * caption with the left mouse button moves the form. Pressing Escape with no modifier hides the
 * form. KeyPreview is set, so EditorBase_KeyDown sees keys even while a child control has focus.
 */
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;

namespace QuabeTro.Constable.WinExplorerCS
{
	public class EditorBase : System.Windows.Forms.Form
	{
		private System.ComponentModel.Container components = null;
		internal System.Windows.Forms.Label ctlCaption;

		public EditorBase()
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
			this.ctlCaption = new System.Windows.Forms.Label();
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.EditorBase_KeyDown);
			this.ctlCaption.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ctlCaption_MouseDown);
			this.ctlCaption.MouseUp += new System.Windows.Forms.MouseEventHandler(this.ctlCaption_MouseUp);
			this.ctlCaption.MouseMove += new System.Windows.Forms.MouseEventHandler(this.ctlCaption_MouseMove);
			this.SuspendLayout();
			//
			//ctlCaption
			//
			this.ctlCaption.BackColor = SystemColors.ControlDark;
			this.ctlCaption.Dock = System.Windows.Forms.DockStyle.Top;
			this.ctlCaption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, (byte)238);
			this.ctlCaption.ForeColor = SystemColors.HighlightText;
			this.ctlCaption.Location = new System.Drawing.Point(0, 0);
			this.ctlCaption.Name = "ctlCaption";
			this.ctlCaption.Size = new System.Drawing.Size(264, 15);
			this.ctlCaption.TabIndex = 0;
			this.ctlCaption.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			//
			//EditorBase
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(264, 74);
			this.ControlBox = false;
			this.Controls.Add(this.ctlCaption);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EditorBase";
			this.ShowInTaskbar = false;
			this.ResumeLayout(false);
		}

		#endregion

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

		/// <summary>
		/// Records the starting mouse screen position and form location. ctlCaption_MouseMove
		/// measures each drag step from these.
		/// </summary>
		private void ctlCaption_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				mouseClickDown = true;
				//save the initial form position
				MouseCurrentPos = Control.MousePosition;
				formPos = this.Location;
			}
		}

		private void ctlCaption_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
				mouseClickDown = false;
		}

		private Point MouseCurrentPos;
		private Point MouseNewPos;
		private Point formPos;

		private bool mouseClickDown;
		/// <summary>
		/// Moves the form by the mouse's change since the last event, then makes the new positions
		/// the baseline for the next step. For example, if the mouse goes from (100,50) to (110,45)
		/// with the form at (300,200), the form moves to (310,195).
		/// </summary>
		private void ctlCaption_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (mouseClickDown)
			{
				MouseNewPos = Control.MousePosition;
				Point point = new Point(0, 0);
				point.X = MouseNewPos.X - MouseCurrentPos.X + formPos.X;
				point.Y = MouseNewPos.Y - MouseCurrentPos.Y + formPos.Y;

				this.Location = point;
				formPos = point;
				MouseCurrentPos = MouseNewPos;
			}

		}

		/// <summary>
		/// Hide keeps the form instance alive rather than disposing it, so the caller can still
		/// read it or show it again.
		/// </summary>
		private void EditorBase_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if ((e.Modifiers == 0) && (e.KeyCode == Keys.Escape))
				Hide();
		}

	}
}
