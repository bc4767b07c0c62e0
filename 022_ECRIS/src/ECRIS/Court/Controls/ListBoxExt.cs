using System;
using System.Web.UI;
using System.Web.UI.WebControls;


namespace ECRIS.Court.Controls
{
	/// <summary>
	/// A list box of several choices, read and set as one string of values between pipes.
	/// </summary>
    [ToolboxData("<{0}:ListBoxExt runat=\"server\"></{0}:ListBoxExt>")]
    public class ListBoxExt : ListBox
    {
		public ListBoxExt()
		{
			SelectionMode = ListSelectionMode.Multiple;
		}

		/// <summary>
		/// The selected values as "|1|5|", or an empty string when none is selected. Setting it
		/// selects exactly the items whose value stands between pipes in the string.
		/// </summary>
		public string SelectedValues
		{
			get
			{
				string values = String.Empty;
				foreach (ListItem item in Items)
				{
					if (item.Selected)
						values += item.Value + "|";
				}
				return values.Length == 0 ? values : "|" + values;
			}
			set
			{
				string values = "|" + value + "|";
				foreach (ListItem item in Items)
					item.Selected = values.Contains("|" + item.Value + "|");
			}
		}

		public bool HasValues
		{
			get { return SelectedIndex != -1; }
		}
    }
}
