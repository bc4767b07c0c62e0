/*
 * Manages days excluded from distribution. Get reads from the v_ExcludedDistributionDays view with
 * any mix of optional filters. Insert, Update and Delete call their stored procedures. Get runs
 * through SqlHelper with the inherited ConnectionString, while the writes use the inherited
 * ExecuteProcedure, and all of them rethrow failures unchanged.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;


namespace ECRIS.Court.DAL
{
    public class SqlClientExcludedDistributionDays: SqlClientBase
    {
        #region [proceduri excluded days pentru distributie]
      
        /// <summary>
        /// Get functie: 
        /// 1. id, null - fara conditii
        /// </summary>
        public DataSet Get(int? id, DateTime? excludedDay, string reason)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("SELECT id");
            strSql.Append(",ExcludedDay");
            strSql.Append(",Reason");
            strSql.Append(",CreationDate ");
            // WHERE 1=1 lets each optional filter below be appended as "AND ..." without tracking
            // which filter comes first. With all three arguments null, every row of the view is
            // returned.
            strSql.Append("FROM [dbo].[v_ExcludedDistributionDays] WHERE 1=1 ");

            List<SqlParameter> parameters = new List<SqlParameter>();

            // The id is an int, so it is written into the text as a plain number; for example, id
            // 7 adds "AND id = 7 ".
            if (id.HasValue)
                strSql.AppendFormat("AND id = {0} ", id.Value);

            if (excludedDay.HasValue)
            {
                strSql.Append("AND ExcludedDay = @ExcludedDay ");
                // Only the date part of the argument is sent, so any time of day the caller passes
                // is dropped before the comparison.
                parameters.Add(new SqlParameter("@ExcludedDay", excludedDay.Value.Date));
            }

            // A null reason adds no filter on Reason; any other string is compared with =.
            if (reason != null)
            {
                strSql.Append("AND Reason = @Reason ");
                parameters.Add(new SqlParameter("@Reason", reason));
            }

            DataSet ds;
            try 
            {
                ds = SqlHelper.ExecuteDataset(this.ConnectionString, System.Data.CommandType.Text, strSql.ToString(), parameters.ToArray());
            }
            catch (Exception) 
            {
                throw;
            }
            return ds;
        }

        /// <summary>
        /// Insert takes no id. Update and Delete pick their row by the id column that Get returns.
        /// </summary>
        public int Insert(DateTime excludedDay, string reason)
        {            
            SqlParameter[] parameters = {
                                            new SqlParameter("@ExcludedDay", excludedDay),
                                            new SqlParameter("@Reason", reason)
                                        };

            try
            {
                return this.ExecuteProcedure("ExcludedDistributionDays_Insert", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public int Update(int id, DateTime excludedDay, string reason)
        {
            SqlParameter[] parameters = {
                                            new SqlParameter("@id", id),
                                            new SqlParameter("@ExcludedDay", excludedDay),
                                            new SqlParameter("@Reason", reason)
                                        };


            try
            {
                return this.ExecuteProcedure("ExcludedDistributionDays_Update", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public int Delete(int id)
        {
            SqlParameter[] parameters = {
                                            new SqlParameter("@id", id)                                            
                                        };


            try
            {
                return this.ExecuteProcedure("ExcludedDistributionDays_Delete", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion
    }
}
