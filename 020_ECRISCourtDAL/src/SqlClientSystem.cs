/*
 * Inspects the database's own code: it lists user-made views, procedures and functions from
 * sys.objects (is_ms_shipped = 0 drops system objects), optionally only those modified on or after
 * a given time, and returns one object's source text through sp_helptext.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;

namespace ECRIS.Court.DAL
{
	public class SqlClientSystem: SqlClientBase
    {
        private static readonly string dbObjectsSql = @"select name, [type] from sys.objects
        where type in ('V','X','FS','FT','IF','TF','FN','P')
        and is_ms_shipped = 0
        order by [type]
        ";

        private static readonly string changedDbCodeSql = @"select name, [type], modify_date from sys.objects
        where type in ('V','X','FS','FT','IF','TF','FN','P') and modify_date >= @since
        and is_ms_shipped = 0
        order by [type]
        ";

        public DataSet GetChangedDatabaseCode(DateTime since)
        {
            // The parameter is typed as SQL datetime, so since must lie in that type's range,
            // which starts in 1753.
            SqlParameter prm = new SqlParameter("@since", SqlDbType.DateTime);
            prm.Value = since;
            return this.ExecuteDataSet(changedDbCodeSql, prm);
        }

		public DataSet GetDbObjectsList()
        {
			return ExecuteDataSet(dbObjectsSql, new SqlParameter[] {});
        }

		public string GetDatabaseObjectCode(string objectName)
        {
			StringBuilder code = new StringBuilder();
			DataSet ds = ExecuteDataSet("exec sp_helpText @objectName", new SqlParameter[] { new SqlParameter("@objectName", objectName) } );
			// sp_helptext returns the text as rows; each row is trimmed, blank ones are skipped,
			// and the rest are appended with no separator, so line breaks and indentation are not
			// kept.
			foreach (DataRow dr in ds.Tables[0].Rows) {
				string row = dr[0].ToString().Trim();
                if (!string.IsNullOrEmpty(row))
                {
                    code.Append(row);
                }
			}
			return code.ToString();
        }
	}
}
