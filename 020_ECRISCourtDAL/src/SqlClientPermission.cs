/*
 * Loads permission data into DataSets by calling SqlHelper.FillDataset directly with the inherited
 * ConnectionString instead of ExecuteDataSet, so each result set gets a fixed table name.
 * GetInterfaceTable fills one table; GetPermissionsTable runs four SELECTs in one batch and fills
 * four tables.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.DAL
{
    public class SqlClientPermission : SqlClientBase
    {
        public DataSet GetInterfaceTable()
        {
            try
            {
                DataSet ds = new DataSet();
                StringBuilder sb = new StringBuilder();

                sb.Append("SELECT id, fisiere_asoc, admin FROM v_local_interfaces ");

                SqlHelper.FillDataset(ConnectionString, CommandType.Text, sb.ToString(), ds, new string[] { "local_interfaces" });

                return ds;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetPermissionsTable(string personalID)
        {
            try
            {
                DataSet ds = new DataSet();
                StringBuilder sb = new StringBuilder();

                // The leading space on the next SELECT keeps @personalID from running into it;
                // only this first query is filtered by the user, while the other three return
                // every row of their views.
                sb.Append("SELECT id_personal, id_departament, id, model FROM v_local_personal_cfg where id_personal = @personalID");
                sb.Append(" SELECT id_personal_cfg, id_grup FROM v_local_personal_groups ");
                sb.Append("SELECT id_grup, id_interface, permisiuni FROM v_local_groups_interfaces ");
                sb.Append("SELECT id_personal_cfg, id_interface, permisiuni FROM v_local_personal_custom ");

                // FillDataset names the result sets in order, so the four names must stay in the
                // same order as the SELECTs.
                SqlHelper.FillDataset(ConnectionString, CommandType.Text, sb.ToString(), ds, new string[] { "local_personal_cfg", "local_personal_groups", "local_groups_interfaces", "local_personal_custom" }, new SqlParameter("@personalID", personalID));

                return ds;
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
