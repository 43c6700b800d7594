/*
 * Defines the panel change categories, plus helpers that show an exception in a critical message
 * box and refill a combo box while keeping its selection.
 */
using System;
using System.Windows.Forms;
using QuabeTro.Constable.Model;
using VB = Microsoft.VisualBasic;

namespace QuabeTro.Constable.WinExplorerCS
{
	public enum PolicyObjectChanged
	{
		PolicyBase,
		States,
		Roles,
		Actions,
		Properties,
		ActionRules,
		PropertyRules
	}
	public class WinExplorerHelper
	{
		public static void ThrowError(Exception ex)
		{
			VB.Interaction.MsgBox(string.Format("{0}{1}{2}", ex.Message, Environment.NewLine, ex.ToString()), VB.MsgBoxStyle.Critical, null);
		}

		public static void FillCombobox(ComboBox combo, NamedObjectCollectionBase dataSource)
		{
			// The old selection is kept if the new source contains it; otherwise the first item is
			// chosen, and an empty source selects nothing.
			NamedObjectBase current = (NamedObjectBase)combo.SelectedItem;

			combo.DisplayMember = "Id";
			combo.DataSource = null;
			combo.Items.Clear();
			foreach(NamedObjectBase item in dataSource)
				combo.Items.Add(item);

			if (dataSource.Count > 0)
				if (dataSource.Contains(current))
					combo.SelectedItem = current;
				else
					combo.SelectedIndex = 0;
		}
	}
}
