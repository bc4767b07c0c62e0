/*
 * Pages the results of an arbitrary SELECT for a grid. GridState holds the connection string, the
 * query split into select, from, where and order-by parts, the primary key column names, the page
 * index and size, and an optional sort expression. GetData first counts the matching rows, then
 * fetches only the key columns of the leading rows in sort order, and finally runs a second query
 * that loads the full columns for the current page's keys. Sort expressions are checked against a
 * pattern, and key values are escaped and quoted before being spliced into SQL text.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Data;
using System.Text.RegularExpressions;
using System.Web.Security;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.BusinessLogic.Misc
{
    public class DataFetcher
    {
        #region GridState

        /// <summary>
        /// Maintain state of grid view.
        /// </summary>
        public class GridState
        {
            #region Fields

            string connectionString;
            string sqlQuery;
            string selectSQL;
            string fromSQL;
            string whereSQL;
            string orderBySQL;

            int pageIndex;
            /// <summary>
            /// Page size defaults to 20 rows until a caller sets PageSize.
            /// </summary>
            int pageSize = 20;
            DataView bindSource;
            List<string> primaryKeys = new List<string>();

            int count;
            string sortExpression;

            #endregion

            /// <summary>
            /// The query is split at once, so it must contain " from " and " where " with
            /// surrounding spaces. If either is missing, an IndexOf or Substring call throws
            /// ArgumentOutOfRangeException.
            /// </summary>
            public GridState(string connString, string selectQuery, string[] pks)
            {
                this.connectionString = connString;
                this.sqlQuery = selectQuery;
                this.primaryKeys.AddRange(pks);
                SplitSqlQuery();
            }

            #region Properties

            public int Count
            {
                get { return count; }
                set { count = value; }
            }
            public DataView BindSource
            {
                get { return bindSource; }
                set { bindSource = value; }
            }
            public int PageSize
            {
                get { return pageSize; }
                set { pageSize = value; }
            }
            public int PageIndex
            {
                get { return pageIndex; }
                set { pageIndex = value; }
            }
            public string ConnectionString
            {
                get { return connectionString; }
                set { connectionString = value; }
            }
            public string SqlQuery
            {
                get { return sqlQuery; }
                // Assigning a new query re-splits it, so the select, from and where parts always
                // follow the latest text.
                set { sqlQuery = value; SplitSqlQuery(); }
            }
            public List<string> PrimaryKeys
            {
                get { return primaryKeys; }
                set { primaryKeys = value; }
            }
            public string FromSQL
            {
                get { return fromSQL; }
            }
            public string SelectSQL
            {
                get { return selectSQL; }
            }
            public string WhereSQL
            {
                get { return whereSQL; }
            }
            public string OrderBySQL
            {
                get { return orderBySQL; }
                set { orderBySQL = value; }
            }
            public int StartIndex
            {
                // For example, PageIndex 2 with PageSize 20 gives 40, the zero-based position of
                // the page's first row in the sorted key list.
                get { return pageIndex * pageSize; }
            }
            public string SortExpression
            {
                get { return this.sortExpression; }
                set { this.sortExpression = value; }
            }
            #endregion

            /// <summary>
            /// Splits the SQL query into its distinct parts.
            /// </summary>
            private void SplitSqlQuery()
            {
                // Indexes come from a lowercased copy but are applied to the original text. Each
                // search starts where the previous part began, and only the first match counts.
                // "SELECT a FROM t WHERE x=1 ORDER BY a" splits into "SELECT a", "FROM t", "WHERE
                // x=1" and "ORDER BY a".
                int fromIndex = sqlQuery.ToLower().IndexOf(" from ");
                int whereIndex = sqlQuery.ToLower().IndexOf(" where ", fromIndex);
                int orderByIndex = sqlQuery.ToLower().IndexOf(" order by ", whereIndex);

                this.selectSQL = sqlQuery.Substring(0, fromIndex).Trim();
                this.fromSQL = sqlQuery.Substring(fromIndex, whereIndex - fromIndex).Trim();
                this.whereSQL = sqlQuery.Substring(whereIndex, (orderByIndex == -1 ? sqlQuery.Length : orderByIndex) - whereIndex).Trim();

                // Without an ORDER BY in the query, orderBySQL keeps whatever value it already
                // had.
                if (orderByIndex != -1)
                    this.orderBySQL = sqlQuery.Substring(orderByIndex).Trim();
            }
        }

        #endregion

        /// <summary>
        /// The total row count is returned through the ref argument for the pager and is also used
        /// to pick the empty-result query.
        /// </summary>
        public static DataView GetData(GridState gridstate, ref int count)
        {
            count = GetCount(gridstate);
            return FetchData(count, gridstate);
        }

        #region Private methods

        private static int GetCount(GridState gridstate)
        {
            // Counts the single key column, or uses COUNT(*) for a composite key. The order-by
            // part is left out of the count query.
            string sql = "SELECT Count(" + (gridstate.PrimaryKeys.Count == 1 ? gridstate.PrimaryKeys[0] : "*")
                + ") " + gridstate.FromSQL + " " + gridstate.WhereSQL;

            return (int)SqlHelper.ExecuteScalar(gridstate.ConnectionString, CommandType.Text, sql);
        }

        private static DataView FetchData(int count, GridState gridstate)
        {
            DataView  result = new DataView();
            
            string sql;
            // With no matching rows, a WHERE 1=0 query returns a view that has the query's columns
            // but no rows, and the key lookup is skipped.
            if (count == 0)
                sql = gridstate.SelectSQL + " " + gridstate.FromSQL +" WHERE 1=0";
            else
            {
                DataTable dtDataPks = GetDataPKs(gridstate);

                sql = BuildDataFetchSql(dtDataPks, gridstate);
            }

            DataSet ds = SqlHelper.ExecuteDataset(gridstate.ConnectionString, CommandType.Text, sql);
            
            result = ds.Tables[0].DefaultView;

            return result;
        }

        private static DataTable GetDataPKs(GridState gridstate)
        {
            // Every key up to the end of the page is fetched. For PageIndex 2 and PageSize 20 this
            // gives TOP 61, and BuildDataFetchSql skips the first 40 rows.
            int top = gridstate.StartIndex + gridstate.PageSize + 1;
            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("SELECT TOP {0} ", top);
            for (int i = 0; i < gridstate.PrimaryKeys.Count; i++)
            {
                if (i != 0) sb.Append(',');
                sb.Append(gridstate.PrimaryKeys[i]);
            }
            sb.Append(" ").Append(gridstate.FromSQL)
                .Append(" ").Append(gridstate.WhereSQL);


            // A sort expression replaces the query's own ORDER BY. The keyword is added only when
            // the text built so far does not already contain it.
            if (!String.IsNullOrEmpty(gridstate.SortExpression))
            {
                if( !sb.ToString().ToUpper().Contains("ORDER BY")) 
                    sb.Append(" ORDER BY ");
                sb.Append(ValidateSortExpression(gridstate.SortExpression));
            }
            else if (!String.IsNullOrEmpty(gridstate.OrderBySQL))
                sb.Append(" ").Append(gridstate.OrderBySQL);

            DataSet dsData = SqlHelper.ExecuteDataset(gridstate.ConnectionString, CommandType.Text, sb.ToString());
            // The rows hold just the key values, in the order the page window is read from.
            return dsData.Tables[0];
        }

        /// <summary>
        /// Builds the page query: with a single primary key the rows are selected
        /// with pk IN (x1,x2..); with a composite key one query per row is joined
        /// with UNION ALL.
        /// </summary>
        private static string BuildDataFetchSql(DataTable dtDataPks, GridState gridstate)
        {
            StringBuilder sb = new StringBuilder();

            if (gridstate.PrimaryKeys.Count == 1)
            {
                sb.Append(gridstate.SelectSQL).Append(" ");
                sb.Append(gridstate.FromSQL).Append(" ");

                string pk = gridstate.PrimaryKeys[0];
                // The quoting format depends on the key column's .NET type in the fetched table.
                string dataTypeFormat = GetDataTypeFormat(dtDataPks.Columns[pk].DataType);

                sb.Append(" WHERE ").Append(pk).Append(" IN (");
                // Takes at most PageSize keys starting at StartIndex. For example, StartIndex 40
                // with 45 key rows yields the last 5 keys.
                for (int i = gridstate.StartIndex, j = 0; i < dtDataPks.Rows.Count && j < gridstate.PageSize; i++, j++)
                {
                    if (j != 0) sb.Append(',');
                    sb.AppendFormat(dataTypeFormat, EscapeSqlValue(dtDataPks.Rows[i][pk]));
                }
                sb.Append(")");

                // The sort is applied again because an IN list does not return rows in the order
                // of the keys.
                if (!String.IsNullOrEmpty(gridstate.SortExpression))
                {
                    if (!sb.ToString().ToUpper().Contains("ORDER BY"))
                         sb.Append(" ORDER BY ");
                    sb.Append(ValidateSortExpression(gridstate.SortExpression));
                }
                else if (!String.IsNullOrEmpty(gridstate.OrderBySQL))
                    sb.Append(" ").Append(gridstate.OrderBySQL);

                return sb.ToString();
            }

            #region composite pk
            
            StringBuilder sbWhere = new StringBuilder();
            for (int i = 0; i < gridstate.PrimaryKeys.Count; i++)
            {
                if (i != 0) sbWhere.AppendFormat(" AND ");
                string pk = gridstate.PrimaryKeys[i];
                string dataTypeFormat = GetDataTypeFormat(dtDataPks.Columns[pk].DataType);
                // Each key's placeholder is renumbered to its own position. An int key a and a
                // string key b give "a={0} AND b='{1}'", which is filled per row from args.
                dataTypeFormat = dataTypeFormat.Replace("{0}", "{" + i + "}");

                sbWhere.Append(pk).Append("=").Append(dataTypeFormat);
            }

            string wherePkFormat = sbWhere.ToString();
            sbWhere = null;

            // Uses the same page window as the single-key path. Each row becomes a parenthesised
            // SELECT joined by UNION ALL, and no ORDER BY is added to the combined query.
            for (int i = gridstate.StartIndex, j = 0; i < dtDataPks.Rows.Count && j < gridstate.PageSize; i++, j++)
            {
                DataRow dr = dtDataPks.Rows[i];
                if (sb.Length != 0)
                    sb.Append(" UNION ALL ");

                sb.Append("(").Append(gridstate.SelectSQL).Append(" ");
                sb.Append(gridstate.FromSQL).Append(" WHERE ");

                System.Object[] args = new object[gridstate.PrimaryKeys.Count];
                for (int k = 0; k < gridstate.PrimaryKeys.Count; k++)
                    args[k] = EscapeSqlValue(dr[gridstate.PrimaryKeys[k]]);

                sb.AppendFormat(wherePkFormat, args);
                sb.Append(")");
            }

            #endregion

            return sb.ToString();
        }

        private static string GetDataTypeFormat(System.Type dataType)
        {
            // String, char, date and unique-identifier keys are quoted; numbers are written unquoted.
            if (dataType == typeof(string) || dataType == typeof(char) || dataType == typeof(DateTime) || dataType == typeof(Guid))
                return "'{0}'";
            else 
                return "{0}";
        }

        /// <summary>
        /// Each comma-separated item must be a word or bracketed name, optionally dot-qualified,
        /// with an optional ASC or DESC. "[Last Name] DESC, t.id" passes, while "LEN(name)" or an
        /// empty item between commas fails.
        /// </summary>
        private static readonly Regex sortItemRegex = new Regex(
            @"^\s*(\[[^\]]+\]|\w+)(\s*\.\s*(\[[^\]]+\]|\w+))*(\s+(ASC|DESC))?\s*\z",
            RegexOptions.IgnoreCase);

        /// <summary>
        /// Throws ArgumentException on the first item that fails the pattern. Otherwise the
        /// expression is returned unchanged and appended to the SQL as is.
        /// </summary>
        private static string ValidateSortExpression(string sortExpression)
        {
            foreach (string item in sortExpression.Split(','))
            {
                if (!sortItemRegex.IsMatch(item))
                    throw new ArgumentException("Invalid sort expression.", "sortExpression");
            }
            return sortExpression;
        }

        /// <summary>
        /// Doubling single quotes keeps a string or char inside its quoted literal. Dates use a
        /// fixed invariant-culture format, so the SQL text does not depend on the server's locale.
        /// Other values are returned unchanged and are formatted by AppendFormat.
        /// </summary>
        private static object EscapeSqlValue(object value)
        {
            if (value is string)
                return ((string)value).Replace("'", "''");
            if (value is char && (char)value == '\'')
                return "''";
            if (value is DateTime)
                return ((DateTime)value).ToString("yyyy-MM-ddTHH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture);
            return value;
        }

        #endregion
    }
}
