/*
 * Base panel that shows one policy collection of named objects in a list, with a text box and Add,
 * Remove and Clear All buttons. Button clicks are checked for input and then passed on as
 * ClickAdd, ClickRemove and ClickClearAll, which subclasses handle against their collection.
 * Subclasses supply that collection through AuthorizationObjects, which DataBind copies into the
 * list, and override Changed to report edits. Right-click, double-click, Enter or Space opens a
 * NamedObjectEditor for a row; when it deactivates, Changed runs and the editor closes.
 */
using System;
using System.Drawing;
using QuabeTro.Constable.Model;
using System.ComponentModel;
using System.Windows.Forms;

namespace QuabeTro.Constable.WinExplorerCS 
{
	public class ListPanel : PanelBase
	{

		#region  Private\Protected Declarations

		internal System.Windows.Forms.ListBox ctlList;
		internal System.Windows.Forms.Button ctlAdd;
		internal System.Windows.Forms.TextBox ctlNewText;
		internal System.Windows.Forms.Button ctlRemove;
		internal Label ctlCaption;
		internal System.Windows.Forms.Button ctlClearAll;

		/// <summary>
		/// The editor window currently open, or null after it has deactivated.
		/// </summary>
		NamedObjectEditor _NamedObjectEditor;

		#endregion

		#region Constructors

		public ListPanel()
		{
			//This call is required by the Windows Form Designer.
			InitializeComponent();
		}

		#endregion 

		#region Enumerations

		#endregion

		#region Events
		public event System.EventHandler ClickAdd;
		public event System.EventHandler ClickRemove;
		public event System.EventHandler ClickClearAll;
		#endregion
			
		#region Event Handlers
		private void ctlAdd_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Only a zero-length text is rejected; a name made only of spaces still passes to
				// ClickAdd.
				if (NewValue.Length == 0)
					return;

				if (ClickAdd != null)
					OnAddClick(e);
			}
			catch(Exception ctlAdd_Exception)
			{
				WinExplorerHelper.ThrowError(ctlAdd_Exception);
			}
		}

		private void ctlRemove_Click(object sender, System.EventArgs e)
		{
			try
			{
				// With nothing selected the click is ignored, so ClickRemove handlers can use
				// SelectedItem.Id without a null check.
				if (SelectedItem == null)
					return;
					
				if (ClickRemove != null)
					OnRemoveClick(e);
			}
			catch(Exception ctlRemove_Click_Exception)
			{
				WinExplorerHelper.ThrowError(ctlRemove_Click_Exception);
			}
		}

		protected virtual void OnAddClick(System.EventArgs e)
		{
			if (ClickAdd != null)
				ClickAdd(this, e);
		}

		protected virtual void OnRemoveClick(System.EventArgs e)
		{
			if (ClickRemove != null)
				ClickRemove(this, e);
		}

		private void ctlClearAll_Click(object sender, System.EventArgs e)
		{
			try
			{
				if (ClickClearAll != null)
					ClickClearAll(sender, e);
			}
			catch(Exception ctlClearAll_Exception)
			{
				WinExplorerHelper.ThrowError(ctlClearAll_Exception);
			}
		}


		private void ctlList_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			try
			{

				if ((e.Modifiers == Keys.None && e.KeyCode == Keys.Enter) || (e.Modifiers == Keys.None && e.KeyCode == Keys.Space))
				{
					if (ctlList.SelectedIndex >= 0)
					{
						// The list's Location is relative to this panel, so it is converted
						// through the parent: with the panel at screen (100, 200) and the list at
						// (8, 48), the editor opens at (108, 248).
						Point p = ctlList.Parent.PointToScreen(ctlList.Location);

						ShowNamedObjectEditor(ctlList.SelectedIndex, p.Y, p.X);
					}
				}
			}

			catch(Exception ctlList_KeyDown_Exception)
			{
				WinExplorerHelper.ThrowError(ctlList_KeyDown_Exception);
			}
		}

		private void ctlList_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			try
			{
				// Gives the list focus so a later Enter or Space reaches ctlList_KeyDown.
				ctlList.Select();

				int itemIndex = ctlList.IndexFromPoint(e.X ,e.Y);

				// Below the last item IndexFromPoint returns -1 or, from the Windows list control,
				// an index past the last item; the selection is then left unchanged.
				if (itemIndex < 0 || itemIndex >= ctlList.Items.Count)
					return;

				// Any mouse button selects the row under the cursor; only the right button also
				// opens the editor, placed at the cursor.
				ctlList.SelectedIndex = itemIndex;

				if (e.Button == MouseButtons.Right)
					ShowNamedObjectEditor(itemIndex, Control.MousePosition.Y, Control.MousePosition.X);
					
			}
			catch(Exception ctlList_MouseDown_Exception)
			{
				WinExplorerHelper.ThrowError(ctlList_MouseDown_Exception);
			}
		}
		

		private void ctlList_DoubleClick(object sender, System.EventArgs e)
		{
			try
			{
				ctlList.Select();

				if (ctlList.SelectedIndex < 0)
					return;

				ShowNamedObjectEditor(ctlList.SelectedIndex, Control.MousePosition.Y, Control.MousePosition.X);
			}
			catch(Exception ctlList_DoubleClick_Exception)
			{
				WinExplorerHelper.ThrowError(ctlList_DoubleClick_Exception);
			}
		}

		#endregion

		#region Public Properties
		
		protected virtual void Changed()
		{
		}

		/// <summary>
		/// Null in the base, so DataBind leaves the list untouched until a subclass returns a
		/// collection.
		/// </summary>
		protected virtual NamedObjectCollectionBase AuthorizationObjects
		{
			get
			{
				return null;
			}
		}

		public string TextButtonAdd
		{
			get
			{
				return ctlAdd.Text;
			}
			set
			{
				ctlAdd.Text = value;
			}
		}

		public string TextButtonRemove
		{
			get
			{
				return ctlRemove.Text;
			}
			set
			{
				ctlRemove.Text = value;
			}
		}

		public NamedObjectBase SelectedItem
		{
			get
			{
				// The list holds the model objects themselves, so the selected item is cast back;
				// it is null when nothing is selected.
				return (NamedObjectBase)ctlList.SelectedItem;
			}
		}

		public string NewValue
		{
			get
			{
				return ctlNewText.Text;
			}
			set
			{
				ctlNewText.Text = value;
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
		public ListBox.ObjectCollection ListBox
		{
			get
			{
				// The live item collection: edits show at once and are discarded by the next
				// DataBind.
				return ctlList.Items;
			}
		}

		#endregion

		#region Public\Protected Functions

		protected void DataBind()
		{
			if (AuthorizationObjects != null)
			{
				ctlList.ClearSelected();
				ctlList.Items.Clear();
				// Items are re-added in collection order, and the earlier selection is not
				// restored.
				foreach(NamedObjectBase authObj in AuthorizationObjects)
					ctlList.Items.Add(authObj);
			}
		}

		private void _NamedObjectEditor_Deactivate(object sender, System.EventArgs e)
		{

			// The index is read before Changed, which may lead to the list being refilled, and
			// reapplied afterwards so the same row stays selected.
			int selectedIndex = ctlList.SelectedIndex;

			//After the shown form is closed, all the Nodes are reloaded.
			Changed();
			
			_NamedObjectEditor.Close();
			_NamedObjectEditor = null;

			ctlList.SelectedIndex = selectedIndex;

		}

		private void ShowNamedObjectEditor(int itemIndex, int topPosition, int leftPosition)
		{
			if (itemIndex < 0)
				return;

			NamedObjectBase namedObject = (NamedObjectBase)ctlList.Items[itemIndex];

			_NamedObjectEditor = new NamedObjectEditor(namedObject);

			// Deactivate fires once the editor loses activation, so the editor stays open only
			// until focus leaves it.
			_NamedObjectEditor.Deactivate += new EventHandler(_NamedObjectEditor_Deactivate); 

			// A caption of "Roles" and an Id of "Admin" give the title "Roles Admin".
			_NamedObjectEditor.Caption = string.Format("{0} {1}", this.Caption, namedObject.Id);
			// Without Manual placement the default start position would override the Top and Left
			// set next.
			_NamedObjectEditor.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			
			_NamedObjectEditor.Top = topPosition;
			_NamedObjectEditor.Left = leftPosition;

			_NamedObjectEditor.Show();
		}

		#endregion 
		
		#region  WinForm Designer Generated Code 

		//Required by the Windows Form Designer
		private System.ComponentModel.Container components = null;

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
			this.ctlList = new System.Windows.Forms.ListBox();
			this.ctlAdd = new System.Windows.Forms.Button();
			this.ctlNewText = new System.Windows.Forms.TextBox();
			this.ctlRemove = new System.Windows.Forms.Button();
			this.ctlCaption = new System.Windows.Forms.Label();
			this.ctlClearAll = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// ctlList
			// 
			this.ctlList.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.ctlList.Location = new System.Drawing.Point(8, 48);
			this.ctlList.Name = "ctlList";
			this.ctlList.Size = new System.Drawing.Size(176, 121);
			this.ctlList.TabIndex = 3;
			this.ctlList.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ctlList_KeyDown);
			this.ctlList.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ctlList_MouseDown);
			this.ctlList.DoubleClick += new System.EventHandler(this.ctlList_DoubleClick);
			// 
			// ctlAdd
			// 
			this.ctlAdd.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right);
			this.ctlAdd.BackColor = System.Drawing.SystemColors.Control;
			this.ctlAdd.Location = new System.Drawing.Point(120, 24);
			this.ctlAdd.Name = "ctlAdd";
			this.ctlAdd.Size = new System.Drawing.Size(64, 23);
			this.ctlAdd.TabIndex = 2;
			this.ctlAdd.Text = "Add";
			this.ctlAdd.Click += new System.EventHandler(this.ctlAdd_Click);
			// 
			// ctlNewText
			// 
			this.ctlNewText.Anchor = (System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right);
			this.ctlNewText.Location = new System.Drawing.Point(8, 24);
			this.ctlNewText.Name = "ctlNewText";
			this.ctlNewText.Size = new System.Drawing.Size(104, 20);
			this.ctlNewText.TabIndex = 1;
			this.ctlNewText.Text = "";
			// 
			// ctlRemove
			// 
			this.ctlRemove.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			this.ctlRemove.BackColor = System.Drawing.SystemColors.Control;
			this.ctlRemove.Location = new System.Drawing.Point(120, 176);
			this.ctlRemove.Name = "ctlRemove";
			this.ctlRemove.Size = new System.Drawing.Size(64, 23);
			this.ctlRemove.TabIndex = 5;
			this.ctlRemove.Text = "Remove";
			this.ctlRemove.Click += new System.EventHandler(this.ctlRemove_Click);
			// 
			// ctlCaption
			// 
			this.ctlCaption.BackColor = System.Drawing.SystemColors.ControlDark;
			this.ctlCaption.Dock = System.Windows.Forms.DockStyle.Top;
			this.ctlCaption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(238)));
			this.ctlCaption.ForeColor = System.Drawing.SystemColors.HighlightText;
			this.ctlCaption.Location = new System.Drawing.Point(0, 0);
			this.ctlCaption.Name = "ctlCaption";
			this.ctlCaption.Size = new System.Drawing.Size(192, 16);
			this.ctlCaption.TabIndex = 6;
			// 
			// ctlClearAll
			// 
			this.ctlClearAll.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
			this.ctlClearAll.Location = new System.Drawing.Point(8, 176);
			this.ctlClearAll.Name = "ctlClearAll";
			this.ctlClearAll.Size = new System.Drawing.Size(64, 23);
			this.ctlClearAll.TabIndex = 4;
			this.ctlClearAll.Text = "Clear All";
			this.ctlClearAll.Click += new System.EventHandler(this.ctlClearAll_Click);
			// 
			// ListPanel
			// 
			this.BackColor = System.Drawing.SystemColors.Control;
			this.Controls.Add(this.ctlClearAll);
			this.Controls.Add(this.ctlCaption);
			this.Controls.Add(this.ctlRemove);
			this.Controls.Add(this.ctlNewText);
			this.Controls.Add(this.ctlAdd);
			this.Controls.Add(this.ctlList);
			this.Name = "ListPanel";
			this.Size = new System.Drawing.Size(192, 200);
			this.ResumeLayout(false);

		}	
		#endregion
	}
}
