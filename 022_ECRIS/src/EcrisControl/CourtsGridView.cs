/*
 * Extends the standard ASP.NET GridView with fixed styling, Romanian pager text, arrow images that
 * show the sort state in header cells, CSS hover swaps on headers and data rows, and a pager strip
 * that shows the record range and optional export links. Sorting keeps one ViewState entry of the
 * form "expression direction". OnSorting toggles that entry, and the DataSource setter rewrites it
 * into a DataView.Sort string when data is assigned. OnRowCreated and GetSortColumnIndex read the
 * same entry to place the images. Most settings follow one pattern: on first read the getter seeds
 * ViewState with a default, and the value is pushed into the matching base style or PagerSettings
 * whenever the property is read or set.
 */
using System;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.ComponentModel;
using System.Web.UI;
using System.Data;
using ECRIS.Court.BusinessLogic;

namespace EcrisControl
{
    [SupportsEventValidation]
    [DefaultEvent("SelectedIndexChanged"),
Designer("System.Web.UI.Design.WebControls.GridViewDesigner, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),
ToolboxData("<{0}:CourtsGridView runat=server></{0}:CourtsGridView>")]
    [ControlValueProperty("SelectedValue")]
    public class CourtsGridView : GridView
    {
        #region variable definition
        /// <summary>
        /// The sort direction tokens are stored in ViewState and handed to DataView.Sort, so they
        /// must keep the spelling that DataView accepts.
        /// </summary>
        private const string ASCENDING = "ASC";
        private const string DESCENDING = "DESC";
        /// <summary>
        /// ViewState key for the combined sort entry, for example "Name ASC" or "Name,Date DESC":
        /// the expression, one space, then the direction.
        /// </summary>
        private const string SORTS = "sort";

        /// <summary>
        /// App-relative image URLs for the header arrows, used for the sorted column and for the
        /// other sortable columns.
        /// </summary>
        private string _imageAscending = "~/imagesNEW/arrow_ascending.gif";
        private string _imageDescending = "~/imagesNEW/arrow_descending.gif";
        private string _imageInit = "~/imagesNEW/arrow_even.gif";
        /// <summary>
        /// Default CSS class names. The ViewState-backed properties below copy them in on first
        /// read.
        /// </summary>
        private string _cssClassHover = "hover";
        private string _cssClassGrid = "Grid";
        private string _cssClassHeader = "GridViewHeader";
        private string _cssClassHeaderHover = "GridViewHeaderHover";
        private string _cssClassRow = "row";
        private string _cssClassAlternating = "alt";

        /// <summary>
        /// Default pager button captions. They contain HTML entities, which the pager writes into
        /// its markup.
        /// </summary>
        private string _firstPageText = "&laquo; Prima pagină";
        private string _lastPageText = "Ultima pagină &raquo;";
        private string _nextPageText = "Pagina următoare &rsaquo;";
        private string _previousPageText = "&lsaquo; Pagina anterioară";

        /// <summary>
        /// Pager defaults, pushed into PagerSettings and PagerStyle by their properties.
        /// </summary>
        private PagerButtons _pagerMode = PagerButtons.NextPreviousFirstLast;
        private PagerPosition _pagerPosition = PagerPosition.TopAndBottom;
        private HorizontalAlign _pagerAlign = HorizontalAlign.Right;

        /// <summary>
        /// Export links stay hidden unless ExportButtonsVisible is turned on.
        /// </summary>
        private bool _exportButtonVisible = false;

        /// <summary>
        /// Default export image and page paths. They are app-relative and are resolved to client
        /// URLs the first time their properties are read.
        /// </summary>
        public const string _exportHtmlImages = "~/images/tabel.jpg";
        public const string _exportCsvImages = "~/images/csv.jpg";
        public const string _exportXmlImages = "~/images/xml.jpg";
        public const string _exportHtmlPage = "~/export/export_sql_html.aspx";
        public const string _exportCsvPage = "~/export/export_sql_csv.aspx";
        public const string _exportXmlPage = "~/export/export_sql_xml.aspx";

        /// <summary>
        /// Format for one export link. {0} is the export page URL, passed to the parent window's
        /// afisare_pagina script function. {1} is the image source and {2} is the word shown in the
        /// alt text.
        /// </summary>
        public const string _afisarePagina = "<a href=\"javascript:window.parent.afisare_pagina('{0}');\"><img align=\"absmiddle\" src=\"{1}\" border=\"0\" alt=\"Export in {2}\"></a>";

        /// <summary>
        /// Backing values for AllowSorting and AllowPaging. Both start true, unlike the base grid's
        /// defaults.
        /// </summary>
        private bool _allowSorting = true;
        private bool _allowPaging = true;
        /// <summary>
        /// The last DataSet passed to DataSource. Only its first table is wrapped in a view.
        /// </summary>
        private DataSet _resultDataSet;
        /// <summary>
        /// The view that is actually bound. The stored sort order is applied to it before it
        /// reaches the base grid.
        /// </summary>
        private DataView _resultDataView;
        #endregion
        #region public properties

        /// <summary>
        /// Image shown in the header cell of the column sorted ascending. It is a plain field, not
        /// ViewState, so a value set at run time does not survive a postback.
        /// </summary>
        [Bindable(true), DefaultValue("~/imagesNEW/arrow_ascending.gif"), Category(("CourtSettings")),
Editor("System.Web.UI.Design.ImageUrlEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor)), 
Description("Set ascending image for header")]
        public string ImageAscending
        {
            get
            {
                return _imageAscending;
            }
            set
            {
                _imageAscending = value;

            }
        }

        [Bindable(true), DefaultValue("~/imagesNEW/arrow_descending.gif"), Category(("CourtSettings")),
Editor("System.Web.UI.Design.ImageUrlEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor)),
Description("Set descending image for header")]
        public string ImageDescending
        {
            get
            {
                return _imageDescending;
            }
            set
            {
                _imageDescending = value;
            }
        }

        [Bindable(true), DefaultValue("~/imagesNEW/arrow_even.gif"), Category(("CourtSettings")),
Editor("System.Web.UI.Design.ImageUrlEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", typeof(System.Drawing.Design.UITypeEditor)), 
Description("Set default image for header")]
        public string ImageInit
        {
            get
            {
                return _imageInit;
            }
            set
            {
                _imageInit = value;

            }
        }

        ///<summary>
        ///Gets or sets the Cascading Style Sheet (CSS) class rendered by the Web server control on the client.
        /// </summary>
        [Bindable(true), DefaultValue("Grid"), Category("CourtSettings"),
Description("Gets or sets the Cascading Style Sheet (CSS) class rendered by the Web server control on the client.")]
        public override string CssClass
        {
            get
            {
                // Seeds ViewState with "Grid" on first read and copies the value into the base
                // class. OnInit reads this property, so the class reaches the rendered table even
                // if it was never set.
                if (ViewState["CssClass"] == null)
                    ViewState["CssClass"] = _cssClassGrid;
                base.CssClass = (string)ViewState["CssClass"];
                return base.CssClass;
            }
            set
            {
                ViewState["CssClass"] = value;
                base.CssClass = value;
            }
        }

        [Bindable(true), DefaultValue("GridHeaderButton"), Category("CourtSettings"),
Description("Gets or sets the Cascading Style Sheet (CSS) class rendered by the Web server control on the client.")]
        public string CssClassHeader
        {
            get
            {
                if (ViewState["CssClassHeader"] == null)
                    ViewState["CssClassHeader"] = _cssClassHeader;
                HeaderStyle.CssClass = "gna";
                return _cssClassHeader;
            }
            set
            {
                ViewState["CssClassHeader"] = value;

            }
        }

        [Bindable(true), DefaultValue("GridHeaderButtonOn"), Category("CourtSettings"),
Description("Gets or sets the Cascading Style Sheet (CSS) class rendered by the Web server control on the client.")]
        public string CssClassHeaderHover
        {
            get
            {
                // The header cells' onmouseover handlers switch the cell to this class.
                if (ViewState["CssClassHeaderHover"] == null)
                    ViewState["CssClassHeaderHover"] = _cssClassHeaderHover;

                return (string)ViewState["CssClassHeaderHover"];
            }
            set
            {
                ViewState["CssClassHeaderHover"] = value;

            }
        }

        [Bindable(true), DefaultValue("hover"), Category("CourtSettings"),
Description("Set class for mouse hover")]
        public string CssClassHover
        {
            get
            {
                // Data rows switch to this class on mouse over. OnRowCreated swaps it back to the
                // row or alternating class on mouse out.
                if (ViewState["CssClassHover"] == null)
                    ViewState["CssClassHover"] = _cssClassHover;

                return (string)ViewState["CssClassHover"];
            }
            set
            {
                ViewState["CssClassHover"] = value;
            }
        }


        [Bindable(true), DefaultValue("row"), Category("CourtSettings"),
Description("Set class for mouse hover")]
        public string CssClassRow
        {
            get
            {
                // Reading this property also writes the value into RowStyle. OnRowCreated then
                // uses that as the class to restore on mouse out.
                if (ViewState["CssClassRow"] == null)
                    ViewState["CssClassRow"] = _cssClassRow;
                RowStyle.CssClass = (string)ViewState["CssClassRow"];
                return RowStyle.CssClass;
            }
            set
            {
                ViewState["CssClassRow"] = value;
                RowStyle.CssClass = value;
            }
        }



        /// <summary>
        /// Raw sort entry, "expression direction", or empty when nothing has been sorted yet. A
        /// value set here must hold a space before the direction, because the DataSource setter
        /// splits on the space and reads the second part.
        /// </summary>
        public string SortExpressionAndDirection
        {
            get
            {
                if (ViewState[SORTS] != null)
                    return Convert.ToString(ViewState[SORTS]);
                else
                    return string.Empty;
            }
            set
            {
                ViewState[SORTS] = value;
            }
        }

        private string CourtSortExpression
        {
            get
            {
                // Removes every "ASC", "DESC" and space from the stored entry to recover the bare
                // expression. For example, "Name,Date DESC" gives "Name,Date". GetSortColumnIndex
                // and OnSorting compare this result with a column's SortExpression.
                if (ViewState[SORTS] != null)
                {
                    string ss = string.Empty;
                    ss = ViewState[SORTS].ToString();
                    ss = ss.Replace(ASCENDING, "");
                    ss = ss.Replace(DESCENDING, "");
                    ss = ss.Replace(" ", "");
                    return ss;
                }
                else
                    return string.Empty;
            }
        }

        /// <summary>
        /// Direction of the stored entry: DESC if the entry contains "DESC" anywhere, otherwise
        /// ASC. It is empty when nothing is stored, so callers comparing with ASCENDING treat "no
        /// sort" like descending.
        /// </summary>
        public string CourtSortDirection
        {
            get
            {
                if (ViewState[SORTS] != null)
                {

                    if (ViewState[SORTS].ToString().Contains(DESCENDING))
                        return DESCENDING;
                    else
                        return ASCENDING;
                }
                else
                {
                    return string.Empty;
                }
            }
        }

        [Bindable(true), DefaultValue("alt"), Category("CourtSettings"),
Description("The style applied to alternating rows")]
        public string CssClassAlternating
        {
            get
            {
                // The same seed-then-apply pattern as CssClassRow, but for AlternatingRowStyle.
                // OnRowCreated restores this class on alternating rows.
                if (ViewState["CssClassAlternating"] == null)
                    ViewState["CssClassAlternating"] = _cssClassAlternating;
                AlternatingRowStyle.CssClass = (string)ViewState["CssClassAlternating"];
                return AlternatingRowStyle.CssClass;
            }
            set
            {
                ViewState["CssClassAlternating"] = value;
                AlternatingRowStyle.CssClass = value;
            }
        }

        [Bindable(true), DefaultValue(HorizontalAlign.Right), Category("CourtPagerSettings"),
Description("")]
        public HorizontalAlign PagerAlign
        {
            get
            {
                // Enum values are boxed in ViewState and unboxed here before being applied to
                // PagerStyle.
                if (ViewState["PagerAlign"] == null)
                    ViewState["PagerAlign"] = _pagerAlign;
                PagerStyle.HorizontalAlign = (HorizontalAlign)ViewState["PagerAlign"];
                return PagerStyle.HorizontalAlign;
            }
            set
            {
                ViewState["PagerAlign"] = value;
                PagerStyle.HorizontalAlign = value;

            }
        }

        [Bindable(true), DefaultValue(PagerPosition.TopAndBottom), Category("CourtPagerSettings"),
Description("")]
        public PagerPosition PagerPosition
        {
            get
            {
                // Writes the position into PagerSettings on each read, so that reading the
                // property is enough to apply the default TopAndBottom.
                if (ViewState["PagerPosition"] == null)
                    ViewState["PagerPosition"] = _pagerPosition;
                base.PagerSettings.Position = (PagerPosition)ViewState["PagerPosition"];
                return base.PagerSettings.Position;
            }
            set
            {
                ViewState["PagerPosition"] = value;
                base.PagerSettings.Position = value;
            }
        }

        [Bindable(true), DefaultValue(PagerButtons.NextPreviousFirstLast), Category("CourtPagerSettings"),
Description("")]
        public PagerButtons PagerNavMode
        {
            get
            {
                // Pager button mode. The default, first/previous/next/last, uses the four caption
                // properties below.
                if (ViewState["PagerNavMode"] == null)
                    ViewState["PagerNavMode"] = _pagerMode;
                base.PagerSettings.Mode = (PagerButtons)ViewState["PagerNavMode"];
                return base.PagerSettings.Mode;
            }
            set
            {
                ViewState["PagerNavMode"] = value;
                base.PagerSettings.Mode = value;
            }
        }

        [Bindable(true), DefaultValue("&laquo; Prima pagină"), Category("CourtPagerSettings"),
Description("The text to be used on the first page button")]
        public string FirstPageText
        {
            get
            {
                // The four caption properties share one pattern: ViewState holds the text and
                // PagerSettings receives it on every read or write.
                if (ViewState["FirstPageText"] == null)
                    ViewState["FirstPageText"] = _firstPageText;
                base.PagerSettings.FirstPageText = (string)ViewState["FirstPageText"];
                return base.PagerSettings.FirstPageText;
            }
            set
            {
                ViewState["FirstPageText"] = value;
                base.PagerSettings.FirstPageText = value;
            }
        }

        [Bindable(true), DefaultValue("Ultima pagină &raquo;"), Category("CourtPagerSettings"),
Description("The text to be used on the last page button")]
        public string LastPageText
        {
            get
            {
                if (ViewState["LastPageText"] == null)
                    ViewState["LastPageText"] = _lastPageText;
                base.PagerSettings.LastPageText = (string)ViewState["LastPageText"];
                return base.PagerSettings.LastPageText;
            }
            set
            {
                ViewState["LastPageText"] = value;
                base.PagerSettings.LastPageText = value;
            }
        }

        [Bindable(true), DefaultValue("Pagina următoare &rsaquo"), Category("CourtPagerSettings"),
Description("The text to be used on the next page button")]
        public string NextPageText
        {
            get
            {
                if (ViewState["NextPageText"] == null)
                    ViewState["NextPageText"] = _nextPageText;
                base.PagerSettings.NextPageText = (string)ViewState["NextPageText"];
                return base.PagerSettings.NextPageText;
            }
            set
            {
                ViewState["NextPageText"] = value;
                base.PagerSettings.NextPageText = value;
            }
        }

        [Bindable(true), DefaultValue("&lsaquo; Pagina anterioară"), Category("CourtPagerSettings"),
Description("The text to be used on the previous page button")]
        public string PreviousPageText
        {
            get
            {
                if (ViewState["PreviousPageText"] == null)
                    ViewState["PreviousPageText"] = _previousPageText;
                base.PagerSettings.PreviousPageText = (string)ViewState["PreviousPageText"];
                return base.PagerSettings.PreviousPageText;
            }
            set
            {
                ViewState["PreviousPageText"] = value;
                base.PagerSettings.PreviousPageText = value;
            }
        }

        [Bindable(true), DefaultValue(true), Category("CourtSettings"), Description("Gets or sets a value indicating whether the sorting feature is enabled.")]
        public override bool AllowSorting
        {
            // The getter reports the local field, which defaults to true. The base grid's own
            // setting changes only through this setter.
            get
            {
                return _allowSorting;
            }
            set
            {
                _allowSorting = value;
                base.AllowSorting = _allowSorting;
            }
        }

        [Bindable(true), DefaultValue(true), Category("CourtSettings"), Description("Gets or sets a value indicating whether the paging feature is enabled.")]
        public override bool AllowPaging
        {
            // Same arrangement as AllowSorting: the base AllowPaging is set only when a value is
            // assigned.
            get
            {
                return _allowPaging;
            }
            set
            {
                _allowPaging = value;
                base.AllowPaging = _allowPaging;
            }
        }


        [Description("Show record count in pager"), DefaultValue(true), Category("CourtSettings")]
        public bool ShowPagerRecordCount
        {
            get
            {
                // When true, which is the default, InitializePager adds the range and total text
                // to the pager cell.
                if (ViewState["ShowPagerRecordCount"] == null)
                    ViewState["ShowPagerRecordCount"] = true;
                return (bool)ViewState["ShowPagerRecordCount"];
            }
            set
            {
                ViewState["ShowPagerRecordCount"] = value;
            }
        }

        /// <summary>
        /// One-based number of the first record on the current page. With PageIndex 2 and PageSize
        /// 10 it is 21.
        /// </summary>
        protected long RangeFrom
        {
            get
            {
                return (PageIndex * PageSize) + 1;
            }
        }

        [DefaultValue(null), Themeable(false), Bindable(true),
DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden),
Category("Data")]
        public override object DataSource
        {
            get
            {
                return base.DataSource;
            }
            set
            {
                // At design time the real value is ignored and sample data is bound so the
                // designer can draw the grid.
                if (DesignMode)
                {
                    if (Columns.Count == 0)
                    {
                        // Adds five placeholder bound columns only when the designer has no
                        // columns defined yet.
                        for (int n = 0; n < 5; n++)
                        {
                            BoundField column = new BoundField();
                            column.HeaderText = string.Format("Column {0}", n);
                            column.DataField = string.Format("Column {0}", n);
                            Columns.Add(column);
                        }
                    }
                    // Builds one table column per grid field, named after its HeaderText, and
                    // fills seven rows with the word "Databound".
                    DataTable dt = new DataTable();
                    foreach (DataControlField field in Columns)
                    {
                        DataColumn column = new DataColumn(field.HeaderText);
                        dt.Columns.Add(column);
                    }
                    for (int n = 0; n < 7; n++)
                    {
                        DataRow dr = dt.NewRow();
                        for (int j = 0; j < dt.Columns.Count; j++)
                        {
                            dr[j] = "Databound";
                        }
                        dt.Rows.Add(dr);
                    }
                    base.DataSource = dt;
                }
                else
                {
                    // At run time a non-null value is wrapped in a DataView so that the stored
                    // sort can be applied before binding.
                    if (value != null)
                    {
                        ValidateDataSource(value);
                        // A DataSet contributes only its first table. When it has no tables, no
                        // new view is made here.
                        if (value is DataSet)
                        {
                            _resultDataSet = value as DataSet;
                            if (_resultDataSet.Tables.Count > 0)
                                _resultDataView = new DataView(_resultDataSet.Tables[0]);
                        }
                        else if (value is DataTable)
                        {
                            // The view is built straight over the table, so a table that
                            // already belongs to a DataSet (such as ds.Tables(0)) binds too.
                            _resultDataView = new DataView(value as DataTable);
                        }
                        else if (value is DataView)
                        {
                            _resultDataView = value as DataView;
                        }

                        // Rewrites the stored entry so that the direction applies to every field
                        // of a multi-field expression. For "Name,Date DESC", parts[0] is
                        // "Name,Date" and asc is "DESC", which gives "Name DESC, Date DESC".
                        string sort = SortExpressionAndDirection;
                        if (!string.IsNullOrEmpty(SortExpressionAndDirection))
                        {
                            string newSortExpression = string.Empty;
                            // Splitting on spaces assumes the stored expression holds no spaces of
                            // its own, as the entries built by OnSorting do.
                            string[] parts = SortExpressionAndDirection.Split(' ');
                            string asc = parts[1];
                            string[] parts2 = parts[0].Split(',');
                            foreach (string part in parts2)
                            {
                                if (!string.IsNullOrEmpty(newSortExpression))
                                    newSortExpression += ", ";
                                newSortExpression += part + " " + asc;
                            }
                            sort = newSortExpression;
                        }
                        // The sort is applied to the view rather than to the source, so it takes
                        // effect when the grid binds the view below.
                        if (!string.IsNullOrEmpty(sort))
                            _resultDataView.Sort = sort;
                        // The base grid always receives the DataView, never the original DataSet
                        // or DataTable.
                        base.DataSource = _resultDataView;
                    }
                    else
                    {
                        // A null value clears the data source.
                        base.DataSource = null;
                    }
                }
                // Marks the grid as needing a fresh data bind after the source changed, in design
                // mode and at run time alike.
                OnDataPropertyChanged();
            }
        }

        [Description("Images for export in html format"), Bindable(true), Category("CourtSettings"), DefaultValue("~/images/tabel.jpg")]
        public string ExportHtmlImage
        {
            get
            {
                // The default path is resolved against the current Page when first read, and the
                // resolved URL is cached in ViewState. A value set through the setter is stored as
                // given, without resolving.
                if (ViewState["ExportHtmlImage"] == null)
                    ViewState["ExportHtmlImage"] = this.Page.ResolveClientUrl(_exportHtmlImages);
                return (string)ViewState["ExportHtmlImage"];
            }
            set
            {
                ViewState["ExportHtmlImage"] = value;
            }
        }

        [Description("Images for export in csv format"), Bindable(true), Category("CourtSettings"), DefaultValue("~/images/csv.jpg")]
        public string ExportCsvImage
        {
            get
            {
                if (ViewState["ExportCsvImage"] == null)
                    ViewState["ExportCsvImage"] = this.Page.ResolveClientUrl(_exportCsvImages);
                return (string)ViewState["ExportCsvImage"];
            }
            set
            {
                ViewState["ExportCsvImage"] = value;
            }
        }

        [Description("Images for export in xml format"), Bindable(true), Category("CourtSettings"), DefaultValue("~/images/xml.jpg")]
        public string ExportXmlImage
        {
            get
            {
                if (ViewState["ExportXmlImage"] == null)
                    ViewState["ExportXmlImage"] = this.Page.ResolveClientUrl(_exportXmlImages);
                return (string)ViewState["ExportXmlImage"];
            }
            set
            {
                ViewState["ExportXmlImage"] = value;
            }
        }

        [Description("Page for export in html format"), Bindable(true), Category("CourtSettings"), DefaultValue("~/export/export_sql_html.aspx")]
        public string ExportHtmlPage
        {
            get
            {
                if (ViewState["ExportHtmlPage"] == null)
                    ViewState["ExportHtmlPage"] = this.Page.ResolveClientUrl(_exportHtmlPage);
                return (string)ViewState["ExportHtmlPage"];
            }
            set
            {
                ViewState["ExportHtmlPage"] = value;
            }
        }

        [Description("Page for export in scv format"), Bindable(true), Category("CourtSettings"), DefaultValue("~/export/export_sql_csv.aspx")]
        public string ExportCsvPage
        {
            get
            {
                if (ViewState["ExportCsvPage"] == null)
                    ViewState["ExportCsvPage"] = this.Page.ResolveClientUrl(_exportCsvPage);
                return (string)ViewState["ExportCsvPage"];
            }
            set
            {
                ViewState["ExportCsvPage"] = value;
            }
        }

        [Description("Page for export in xml format"), Bindable(true), Category("CourtSettings"), DefaultValue("~/export/export_sql_xml.aspx")]
        public string ExportXmlPage
        {
            get
            {
                if (ViewState["ExportXmlPage"] == null)
                    ViewState["ExportXmlPage"] = this.Page.ResolveClientUrl(_exportXmlPage);
                return (string)ViewState["ExportXmlPage"];
            }
            set
            {
                ViewState["ExportXmlPage"] = value;
            }
        }

        [Description("Gets or sets a value indicating whether export buttons visible."), Bindable(true), Category("CourtSettings"), DefaultValue(false)]
        public bool ExportButtonsVisible
        {
            get
            {
                if (ViewState["ExportButtonsVisible"] == null)
                    ViewState["ExportButtonsVisible"] = _exportButtonVisible;
                return (bool)ViewState["ExportButtonsVisible"];
            }
            set
            {
                ViewState["ExportButtonsVisible"] = value;
            }
        }

        [Description("Gets or sets a value of the Connection String Name to use (if different from default)."), Bindable(true), Category("CourtSettings"), DefaultValue(null)]
        public string ExportCustomCS
        {
            get
            {
                // Connection string name appended to each export URL as a "cs" query parameter
                // when it is not empty.
                return (string)ViewState["ExportCustomCS"];
            }
            set
            {
                ViewState["ExportCustomCS"] = value;
            }
        }
        #endregion
        #region Public methods
        #endregion
        #region Private methods
        /// <summary>
        /// Returns the index of the first column whose non-empty SortExpression equals the bare
        /// stored expression, or -1 when none matches or nothing is sorted.
        /// </summary>
        private int GetSortColumnIndex()
        {
            foreach (DataControlField field in Columns)
            {
                if (field.SortExpression != string.Empty)
                {
                    if (field.SortExpression == CourtSortExpression)
                    {
                        return Columns.IndexOf(field);
                    }
                }
            }
            return -1;
        }

        /// <summary>
        /// Inserts the ascending or descending arrow as the first control of the given header cell.
        /// </summary>
        private void AddSortImage(int columnIndex, GridViewRow headerRow)
        {
            Image sortImage = new Image();

            // Any direction other than ASC, including the empty one, gets the descending image.
            if (ASCENDING == CourtSortDirection)
                sortImage.ImageUrl = ImageAscending;
            else
                sortImage.ImageUrl = ImageDescending;

            headerRow.Cells[columnIndex].Controls.AddAt(0, sortImage);
        }

        /// <summary>
        /// One-based number of the last record shown, capped at the total. With PageIndex 2,
        /// PageSize 10 and 25 records, 30 is over 25, so 25 is returned.
        /// </summary>
        protected virtual long RangeTo(PagedDataSource pageDataSource)
        {
            if ((PageIndex + 1) * PageSize > pageDataSource.DataSourceCount)
                return pageDataSource.DataSourceCount;
            else
                return (PageIndex + 1) * PageSize;
        }

        /// <summary>
        /// Builds the left-floated record count text: the total from the paged source, then
        /// RangeFrom and RangeTo. For example: 25 records, showing 21 - 25.
        /// </summary>
        protected virtual Literal GetTotalCountLiteral(PagedDataSource pagedDataSource)
        {
            Literal textLiteral = new Literal();
            textLiteral.Text = string.Format("<div style='float:left;display:block;text-align:left;padding-top:0'>Număr înregistrări: <b>{0}</b>, afişate: <b>{1}</b> - <b>{2}</b></div>", pagedDataSource.DataSourceCount.ToString(), RangeFrom.ToString(), RangeTo(pagedDataSource));
            return textLiteral;
        }

        #endregion
        #region Overridden methods

        /// <summary>
        /// Toggles the stored direction before the base class raises the Sorting event. A first
        /// click on a column gives ASC and a second click on it gives DESC. Clicking another column
        /// resets the entry, so it starts at ASC again.
        /// </summary>
        protected override void OnSorting(GridViewSortEventArgs e)
        {
            string sortDirection = ASCENDING;

            // A different column discards the old entry, so the branch below keeps the default
            // ASC.
            if (CourtSortExpression != e.SortExpression)
                SortExpressionAndDirection = string.Empty;

            if (SortExpressionAndDirection != string.Empty)
            {
                if (CourtSortDirection == ASCENDING)
                    sortDirection = DESCENDING;
                else
                    sortDirection = ASCENDING;
            }

            // Stored as "expression direction". Both CourtSortExpression and the DataSource setter
            // depend on this format.
            SortExpressionAndDirection = e.SortExpression + " " + sortDirection;

            // Handlers of the Sorting event see the updated entry and are expected to assign
            // DataSource again, which applies the new order.
            base.OnSorting(e);
        }

        protected override void OnPageIndexChanging(GridViewPageEventArgs e)
        {
            // The new page index is set before the PageIndexChanging event reaches handlers, so
            // they only need to rebind.
            PageIndex = e.NewPageIndex;
            base.OnPageIndexChanging(e);
        }

        protected override void OnRowCreated(GridViewRowEventArgs e)
        {
            // Header row: every cell gets the header class. Sortable columns that are not
            // currently sorted get the neutral arrow and hover swapping. The sorted column gets
            // its direction arrow last.
            if (e.Row.RowType == DataControlRowType.Header)
            {
                int sortColumnIndex = GetSortColumnIndex();
                for (int i = 0; i < Columns.Count; i++)
                {

                    // The sorted column is skipped here. AddSortImage gives it the direction
                    // arrow, and it gets no hover handlers.
                    if (sortColumnIndex != i)
                    {
                        if (Columns[i].SortExpression != string.Empty)
                        {
                            Image sortImage = new Image();
                            sortImage.ImageUrl = ImageInit;
                            e.Row.Cells[i].Controls.AddAt(0, sortImage);
                            e.Row.Cells[i].Attributes.Add("onmouseover", string.Format("this.className='{0}'", CssClassHeaderHover));
                            e.Row.Cells[i].Attributes.Add("onmouseout", string.Format("this.className='{0}'", CssClassHeader));
                        }
                    }
                    // Applied to every header cell, sortable or not, and matches the class
                    // restored on mouse out.
                    e.Row.Cells[i].Attributes.Add("class", CssClassHeader);

                }
                // -1 means no column matches the stored expression, so no direction arrow is
                // drawn.
                if (sortColumnIndex != -1)
                    AddSortImage(sortColumnIndex, e.Row);
            }

            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                string rowClass = string.Empty;
                // Compares RowState with Alternate alone, so an alternating row in another state
                // as well, such as selected, falls back to the normal row class on mouse out.
                if (e.Row.RowState == DataControlRowState.Alternate)
                    rowClass = AlternatingRowStyle.CssClass;
                else
                    rowClass = RowStyle.CssClass;

                e.Row.Attributes.Add("onmouseover", string.Format("this.className='{0}'", CssClassHover));
                // Mouse out restores the class read from the row or alternating style, which the
                // CssClassRow and CssClassAlternating properties keep in sync.
                e.Row.Attributes.Add("onmouseout", string.Format("this.className='{0}'", rowClass));
            }
            base.OnRowCreated(e);
        }

        protected override void InitializePager(GridViewRow row, int columnSpan, PagedDataSource pagedDataSource)
        {
            // The base class builds the pager first. The steps below then rearrange the controls
            // it placed in the pager row's first cell.
            base.InitializePager(row, columnSpan, pagedDataSource);
            // Skipped in the designer and when ShowPagerRecordCount is false, so the pager then
            // looks like the standard one.
            if (!this.DesignMode && ShowPagerRecordCount)
            {
                Literal totalCount = GetTotalCountLiteral(pagedDataSource);
                // The base pager's first control is cast to a Table and floated right, leaving the
                // left side for the record count text.
                if (row.Cells[0].Controls.Count > 0)
                {
                    Table pagenTable = (Table)row.Cells[0].Controls[0];
                    pagenTable.Style.Add("float", "right");
                    pagenTable.Style.Add("padding-top", "0");

                    // When export is on, the cell ends up with the export link div at index 0,
                    // then the pager table, and the count text is added after both.
                    if (ExportButtonsVisible)
                    {
                        string cs = "";
                        // The connection string name is concatenated into the URL without
                        // escaping.
                        if (!string.IsNullOrEmpty(ExportCustomCS)) cs = "?cs=" + ExportCustomCS;

                        Literal linkExportTabel = new Literal();
                        linkExportTabel.Text = string.Format(_afisarePagina, ExportHtmlPage + cs, ExportHtmlImage, "table");

                        Literal linkExportCsv = new Literal();
                        linkExportCsv.Text = string.Format(_afisarePagina, ExportCsvPage + cs, ExportCsvImage, "csv");

                        Literal linkExportXml = new Literal();
                        linkExportXml.Text = string.Format(_afisarePagina, ExportXmlPage + cs, ExportXmlImage, "xml");

                        HtmlGenericControl div = new HtmlGenericControl("div");

                        div.Controls.Add(linkExportTabel);
                        div.Controls.Add(linkExportCsv);
                        div.Controls.Add(linkExportXml);
                        div.Attributes.Add("style", "float:right");

                        // Inserting the div first pushes the pager table to index 1, where it is
                        // placed again, so both float right in that order.
                        row.Cells[0].Controls.AddAt(0, div);
                        row.Cells[0].Controls.AddAt(1, pagenTable);
                    }
                }

                // Added in both cases: after the pager table when it exists, and as the cell's
                // only added control otherwise.
                row.Cells[0].Controls.Add(totalCount);
            }



        }



        /// <summary>
        /// Both pager rows are set visible after every bind, overriding any visibility the base
        /// grid gave them, so the record count shows wherever a pager row exists.
        /// </summary>
        protected override void OnDataBound(EventArgs e)
        {
            if (TopPagerRow != null)
                TopPagerRow.Visible = true;

            if (BottomPagerRow != null)
                BottomPagerRow.Visible = true;

            base.OnDataBound(e);
        }



        protected override void OnInit(EventArgs e)
        {
            // Turns off grid lines. The -1 values leave the table's cellpadding and cellspacing
            // unset, so the style sheet controls spacing.
            base.GridLines = GridLines.None;
            base.CellPadding = -1;
            base.CellSpacing = -1;
            // Reading CssClass seeds the "Grid" default into ViewState and the base class before
            // the base initialization runs.
            base.CssClass = CssClass;
            base.OnInit(e);
        }
        #endregion
    }
}
