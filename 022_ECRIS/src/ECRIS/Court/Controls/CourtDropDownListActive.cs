using System;
using System.Web;
using System.Web.UI;
using System.Collections;
using System.ComponentModel;
using System.Web.UI.WebControls;


namespace ECRIS.Court.Controls
{
	/// <summary>
	/// A drop-down list over rows with an active flag. Inactive rows are shown as old records (the
	/// query lists them last, under a heading), and choosing one anew can be refused on the client.
	/// </summary>
    [ToolboxData("<{0}:CourtDropDownListActive runat=\"server\"></{0}:CourtDropDownListActive>")]
    public class CourtDropDownListActive : DropDownList
    {
		private const string InactiveCssClass = "optiuneInactiva";
		private const string DefaultOptionText = "-- Alegeţi din listă --";
		private const string InactiveOptionText = "----Înregistrări vechi----";

		/// <summary>
		/// The column holding the active flag; when empty every row counts as active.
		/// </summary>
		[Category("Data"), DefaultValue(""), Description("The field that tells whether a row is active.")]
		public virtual string DataActiveField
		{
			get
			{
				string field = (string)ViewState["DataActiveField"];
				return field == null ? String.Empty : field;
			}
			set
			{
				ViewState["DataActiveField"] = value;
			}
		}

		/// <summary>
		/// When true, choosing an inactive row other than the one selected when the page was sent
		/// shows a message and returns the list to "0", so a saved old value can stay.
		/// </summary>
		[Category("Behavior"), DefaultValue(true), Description("Refuses a newly chosen inactive row.")]
		public virtual bool ValidateActive
		{
			get
			{
				object validate = ViewState["ValidateActive"];
				return validate == null ? true : (bool)validate;
			}
			set
			{
				ViewState["ValidateActive"] = value;
			}
		}

		/// <summary>
		/// Adds a first item of value "0" meaning no choice, which the pages test SelectedValue
		/// against.
		/// </summary>
		[Category("Behavior"), DefaultValue(true), Description("Adds the no-choice item of value 0.")]
		public virtual bool AddDefaultOption
		{
			get
			{
				object add = ViewState["AddDefaultOption"];
				return add == null ? true : (bool)add;
			}
			set
			{
				ViewState["AddDefaultOption"] = value;
			}
		}

		/// <summary>
		/// Adds a heading of value "0" before the first inactive row.
		/// </summary>
		[Category("Behavior"), DefaultValue(false), Description("Adds a heading before the inactive rows.")]
		public virtual bool AddDefaultInactiveOption
		{
			get
			{
				object add = ViewState["AddDefaultInactiveOption"];
				return add == null ? false : (bool)add;
			}
			set
			{
				ViewState["AddDefaultInactiveOption"] = value;
			}
		}

		/// <summary>
		/// Values of the inactive rows, as "|3|12|".
		/// </summary>
		private string InactiveValues
		{
			get
			{
				string values = (string)ViewState["InactiveValues"];
				return values == null ? "|" : values;
			}
		}

		protected override void PerformDataBinding(IEnumerable dataSource)
		{
			base.PerformDataBinding(dataSource);
			string inactive = "|";
			int firstInactive = -1;
			if (dataSource != null && DataActiveField.Length > 0)
			{
				int index = 0;
				foreach (object row in dataSource)
				{
					if (!Convert.ToBoolean(DataBinder.GetPropertyValue(row, DataActiveField)))
					{
						inactive += Items[index].Value + "|";
						if (firstInactive == -1)
							firstInactive = index;
					}
					index++;
				}
			}
			ViewState["InactiveValues"] = inactive;
			if (AddDefaultInactiveOption && firstInactive != -1)
				Items.Insert(firstInactive, new ListItem(InactiveOptionText, "0"));
			if (AddDefaultOption)
				Items.Insert(0, new ListItem(DefaultOptionText, "0"));
		}

		/// <summary>
		/// Marks the old records on every render, as item attributes are not kept between
		/// requests.
		/// </summary>
		protected override void Render(HtmlTextWriter writer)
		{
			foreach (ListItem item in Items)
			{
				if (InactiveValues.Contains("|" + item.Value + "|") || item.Text == InactiveOptionText)
					item.Attributes["class"] = InactiveCssClass;
			}
			if (ValidateActive && InactiveValues != "|")
				Attributes["onchange"] = "if(this.options[this.selectedIndex].className=='" + InactiveCssClass + "' && this.value!='0' && this.value!='"
					+ HttpUtility.JavaScriptStringEncode(SelectedValue) + "'){alert('Această înregistrare este veche şi nu mai poate fi folosită.');this.value='0';}";
			base.Render(writer);
		}
    }
}
