/*
 * Reads engine configuration entries from the v_Master_Config view, either one named parameter or
 * all of them. Both methods fill a new DataSet through SqlHelper.FillDataset with the inherited
 * ConnectionString, and any failure is rethrown unchanged.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.DAL
{
    public class SqlClientMasterConfig: SqlClientBase
    {


        #region [ ENGINE CONFIG]
        public DataSet GetParameters(string nume_parametru)
        {
            DataSet ds;
            StringBuilder strSql;
            DataSet dsRet;
            try
            {
                ds = new DataSet();
                strSql = new StringBuilder();
                strSql.Append("SELECT valoare_str, valoare_data, valoare_int, descriere, tip_valoare ");
                strSql.Append("FROM v_Master_Config ");
                strSql.Append("WHERE nume_parametru = @nume_parametru ");

                // The result table is named "Parameters", so callers look it up by that name. Each
                // row carries valoare_str, valoare_data and valoare_int side by side, along with
                // descriere and tip_valoare.
                SqlHelper.FillDataset(this.ConnectionString, CommandType.Text,
                    strSql.ToString(), ds, new string[] { "Parameters" },
                    new SqlParameter("@nume_parametru", nume_parametru));

                dsRet = ds;
            }
            catch (Exception)
            {
                throw;
            }

            return dsRet;
        }

        public DataSet GetParameters()
        {
            DataSet ds;
            StringBuilder strSql;
            DataSet dsRet;
            try
            {
                ds = new DataSet();
                strSql = new StringBuilder();
                // Unlike the single-name query, this one also returns nume_parametru, because the
                // rows are no longer identified by a filter.
                strSql.Append("SELECT nume_parametru, valoare_str, valoare_data, valoare_int, descriere, tip_valoare ");
                strSql.Append("FROM v_Master_Config ");

                SqlHelper.FillDataset(this.ConnectionString, CommandType.Text,
                    strSql.ToString(), ds, new string[] { "Parameters" });

                dsRet = ds;
            }
            catch (Exception)
            {
                throw;
            }

            return dsRet;
        }
        #endregion
    
    }
}
