using System;
using System.Collections;
using System.ComponentModel;
using System.Web.UI;

namespace EcrisControl
{
    /// <summary>
    /// The court grid that GridBinder fills one page at a time: the binder gives it the rows of
    /// the current page and the total in VirtualItemCount, so the pager and the record count cover
    /// every row. Bound straight to all rows it pages and sorts like CourtsGridView.
    /// </summary>
    [ToolboxData("<{0}:NewCourtGridView runat=server></{0}:NewCourtGridView>")]
    public class NewCourtGridView : CourtsGridView
    {
        /// <summary>
        /// The number of all rows when the data source holds only the current page; 0 when it
        /// holds every row.
        /// </summary>
        [Browsable(false), DefaultValue(0)]
        public new int VirtualItemCount
        {
            get
            {
                if (ViewState["VirtualItemCount"] == null)
                    return 0;
                return (int)ViewState["VirtualItemCount"];
            }
            set
            {
                ViewState["VirtualItemCount"] = value;
            }
        }

        /// <summary>
        /// The page's rows are set at their own positions among all rows, so the base grid pages
        /// them as the whole list; rows past the page are not shown.
        /// </summary>
        protected override int CreateChildControls(IEnumerable dataSource, bool dataBinding)
        {
            if (dataBinding && dataSource != null && VirtualItemCount > 0)
            {
                object[] rows = new object[VirtualItemCount];
                int index = PageIndex * PageSize;
                foreach (object row in dataSource)
                {
                    if (index < rows.Length)
                        rows[index++] = row;
                }
                dataSource = rows;
            }
            return base.CreateChildControls(dataSource, dataBinding);
        }
    }
}
