using System;
using System.Data;
using System.ComponentModel;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using ECRIS.Court.BusinessLogic.Misc;

namespace EcrisControl
{
    /// <summary>
    /// Fills a NewCourtGridView one page at a time through DataFetcher. The grid state (query,
    /// page, sort) is kept in the session under SessionKey, so it outlives postbacks and a return
    /// to the page. The grid is bound on the first request of the page, after a page change or a
    /// sort, on a FilterButton click (with a new state from NewGridData) and by ApplyFilter.
    /// </summary>
    public class GridBinder : Component
    {
        #region variable definition
        private NewCourtGridView _grid;
        private Page _page;
        private Button _filterButton;
        private string _sessionKey;
        /// <summary>
        /// Set by a page change or a sort; the grid is bound once the page's own handlers ran.
        /// </summary>
        private bool _bindPending;
        #endregion

        /// <summary>
        /// Asked for a new grid state when none is kept yet and on a filter click.
        /// </summary>
        public event GridDataEventHandler NewGridData;

        /// <summary>
        /// Raised once the grid has its data source (null when there is no state); the handler
        /// binds the grid. Without a handler the binder binds it.
        /// </summary>
        public event OnBindEventHandler OnGridBind;

        public GridBinder(IContainer container)
        {
            container.Add(this);
        }

        #region public properties
        public NewCourtGridView Grid
        {
            get
            {
                return _grid;
            }
            set
            {
                _grid = value;
                _grid.PageIndexChanging += new GridViewPageEventHandler(Grid_PageIndexChanging);
                _grid.Sorting += new GridViewSortEventHandler(Grid_Sorting);
                _grid.DataBinding += new EventHandler(Grid_DataBinding);
            }
        }

        public Page Page
        {
            get
            {
                return _page;
            }
            set
            {
                _page = value;
                _page.LoadComplete += new EventHandler(Page_LoadComplete);
            }
        }

        public Button FilterButton
        {
            get
            {
                return _filterButton;
            }
            set
            {
                _filterButton = value;
                _filterButton.Click += new EventHandler(FilterButton_Click);
            }
        }

        public string SessionKey
        {
            get
            {
                return _sessionKey;
            }
            set
            {
                _sessionKey = value;
            }
        }

        /// <summary>
        /// The state kept in Session; when there is none yet, NewGridData gives it.
        /// </summary>
        public DataFetcher.GridState GridState
        {
            get
            {
                DataFetcher.GridState state = (DataFetcher.GridState)HttpContext.Current.Session[_sessionKey];
                if (state == null && NewGridData != null)
                {
                    state = NewGridData(this, EventArgs.Empty);
                    HttpContext.Current.Session[_sessionKey] = state;
                }
                return state;
            }
            set
            {
                HttpContext.Current.Session[_sessionKey] = value;
            }
        }
        #endregion

        #region Public methods
        public void ApplyFilter()
        {
            ApplyFilter(false);
        }

        /// <summary>
        /// Binds the first page of the filter at once. With newGridData the state is asked again
        /// from NewGridData; otherwise the kept state is used as the page last changed it.
        /// </summary>
        public void ApplyFilter(bool newGridData)
        {
            if (newGridData && NewGridData != null)
                GridState = NewGridData(this, EventArgs.Empty);
            if (GridState != null)
                GridState.PageIndex = 0;
            Bind();
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Fetches the current page, gives it to the grid with the total row count and returns it.
        /// </summary>
        private DataView SetDataSource()
        {
            DataFetcher.GridState state = GridState;
            DataView source = null;
            if (state != null)
            {
                int count = 0;
                state.PageSize = _grid.PageSize;
                source = DataFetcher.GetData(state, ref count);
                _grid.VirtualItemCount = count;
                _grid.PageIndex = state.PageIndex;
            }
            _grid.DataSource = source;
            return source;
        }

        private void Bind()
        {
            _bindPending = false;
            DataView source = SetDataSource();
            if (OnGridBind != null)
                OnGridBind(this, source);
            else
                _grid.DataBind();
        }

        /// <summary>
        /// "Name,Date DESC", as the grid keeps its sort, becomes "Name DESC, Date DESC".
        /// </summary>
        private static string ToSqlSort(string sortExpressionAndDirection)
        {
            string[] parts = sortExpressionAndDirection.Split(' ');
            string[] columns = parts[0].Split(',');
            for (int i = 0; i < columns.Length; i++)
                columns[i] += " " + parts[1];
            return string.Join(", ", columns);
        }
        #endregion

        #region Event handlers
        private void Page_LoadComplete(object sender, EventArgs e)
        {
            if (!_page.IsPostBack || _bindPending)
                Bind();
        }

        private void FilterButton_Click(object sender, EventArgs e)
        {
            ApplyFilter(true);
        }

        private void Grid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            GridState.PageIndex = e.NewPageIndex;
            _bindPending = true;
        }

        private void Grid_Sorting(object sender, GridViewSortEventArgs e)
        {
            GridState.SortExpression = ToSqlSort(_grid.SortExpressionAndDirection);
            _bindPending = true;
        }

        /// <summary>
        /// A page that binds the grid itself on a postback (e.g. to redraw a row) gets the current
        /// page of data.
        /// </summary>
        private void Grid_DataBinding(object sender, EventArgs e)
        {
            if (_grid.DataSource == null && HttpContext.Current.Session[_sessionKey] != null)
                SetDataSource();
        }
        #endregion
    }
}
