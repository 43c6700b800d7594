/*
 * Shows a rule collection as a scrolling grid of absolutely positioned controls. The first row is
 * a header, and each rule below it gets its id, two read-only checkboxes for visibility and
 * enablement, and an Execute button for action rules only. Setting DataSource rebuilds all of
 * these controls, and clicking a button raises Execute with the id stored in that button's Tag.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using QuabeTro.Constable.Model;
using VB = Microsoft.VisualBasic;

namespace QuabeTro.Constable.WinExplorerCS
{
	public class RulesGrid : System.Windows.Forms.UserControl
	{
		private RuleCollectionBase _Source;

		public delegate void ExecuteEventHandler(string id);
		/// <summary>
		/// Backing delegate for Execute; it stays null until a handler is added, which Button_Click
		/// checks before invoking it.
		/// </summary>
		private ExecuteEventHandler ExecuteEvent;

		private System.ComponentModel.Container components = null;

		public RulesGrid()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		// UserControl overrides dispose to clean up the component list.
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.AutoScroll = true;
			this.Name = "RulesGrid";
			this.Size = new System.Drawing.Size(272, 150);
		}
		#endregion

		public event ExecuteEventHandler Execute
		{
			add
			{
				ExecuteEvent += value;
			}
			remove
			{
				ExecuteEvent -= value;
			}
		}

		public RuleCollectionBase DataSource
		{
			get
			{
				return _Source;
			}
			set
			{
				_Source = value;
				// Every assignment rebinds, including null, which leaves an empty grid because
				// neither type test in DataBind matches.
				DataBind();
			}
		}

		/// <summary>
		/// Rebuilds every child control from scratch; any other collection type leaves the grid
		/// empty.
		/// </summary>
		private void DataBind()
		{
			// The old rows are disposed, which frees their handles and click handlers.
			for (int i = Controls.Count - 1; i >= 0; i--)
				Controls[i].Dispose();
			Controls.Clear();

			if (_Source is ActionRuleCollection)
				DataBindActionRules();
			else if (_Source is PropertyRuleCollection)
				DataBindPropertyRules();
		}

		private void DataBindActionRules()
		{
			AddHeader("Action Id:");

			// Rows start at index 1 because index 0 holds the header labels.
			int i = 1;
			// The cast relies on DataBind having already matched the collection type.
			foreach (ActionRule actionRule in (ActionRuleCollection)_Source)
			{
				AddRow(i, actionRule.Action.Id, actionRule.IsVisible, actionRule.IsEnabled, true);
				i++;
			}
		}

		private void DataBindPropertyRules()
		{
			AddHeader("Property Id:");

			int i = 1;
			foreach (PropertyRule propertyRule in (PropertyRuleCollection)_Source)
			{
				AddRow(i, propertyRule.Property.Id, propertyRule.IsVisible, propertyRule.IsEnabled, false);
				i++;
			}
		}

		private void AddHeader(string caption)
		{
			Label label = GetLabel(0, caption);
			label.Width = 70;
			Controls.Add(label);

			label = GetLabel(0, "Is Visible:");
			label.Left = 85;
			label.Width = 65;
			Controls.Add(label);

			label = GetLabel(0, "Is Enabled:");
			label.Left = 150;
			label.Width = 65;
			Controls.Add(label);
		}

		/// <summary>
		/// showButton is false for property rules, so their rows get no Execute button.
		/// </summary>
		private void AddRow(int index, string id, bool isVisible, bool isEnabled, bool showButton)
		{
			Controls.Add(GetLabel(index, id));

			CheckBox checkBox = GetCheckBox(index, isVisible);
			Controls.Add(checkBox);

			checkBox = GetCheckBox(index, isEnabled);
			// The second checkbox is moved right and narrowed so it sits under the "Is Enabled:"
			// header rather than on top of the first one at 105.
			checkBox.Left = 165;
			checkBox.Width = 30;
			Controls.Add(checkBox);

			if (showButton)
			{
				Button button = GetButton(index, id);
				button.Click += new EventHandler(Button_Click);
				Controls.Add(button);
			}
		}

		private Label GetLabel(int index, string id)
		{
			Label label = new Label();
			// Each row is 24 pixels high with a 5 pixel top margin; row 3 sits at 3 * 24 + 5 = 77.
			label.Top = index * 24 + 5;
			label.Left = 0;
			label.Width = 100;
			label.Height = 20;
			label.Text = id;

			return label;
		}

		private CheckBox GetCheckBox(int index, bool @checked)
		{
			CheckBox checkBox = new CheckBox();
			// Rows share the header's 24-pixel pitch so each checkbox lines up with its label.
			checkBox.Top = index * 24 + 5;
			checkBox.Left = 105;
			checkBox.Width = 60;
			checkBox.Height = 20;
			checkBox.Checked = @checked;
			// The checkboxes only display rule state, so they are disabled to keep them from being
			// toggled here.
			checkBox.Enabled = false;

			return checkBox;
		}

		private Button GetButton(int index, string id)
		{
			Button button = new Button();
			button.Top = index * 24 + 5;
			button.Left = 200;
			button.Width = 64;
			button.Height = 23;
			button.Text = "Execute";
			// The id travels in Tag so the single shared click handler can tell which row was
			// pressed.
			button.Tag = id;

			return button;
		}

		private void Button_Click(object sender, System.EventArgs e)
		{
			if (ExecuteEvent != null)
				ExecuteEvent(Convert.ToString(((Button)sender).Tag));
		}
	}
}
