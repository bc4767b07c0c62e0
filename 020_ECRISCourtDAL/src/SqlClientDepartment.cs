/*
 * Queries departments through the base class's ExecuteDataSet and returns the DataSet it produces.
 * Get reads rows from v_Departament: every row when no id is given, or only the row matching the
 * id. GetPersonalDepartment reads the departments linked to one user from v_Personal_Securitate,
 * sorted by department name. Both methods build their SQL with a StringBuilder and pass a one-slot
 * parameter array. Neither method keeps state between calls.
 */
#region using
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;

using Microsoft.ApplicationBlocks.Data;

using ECRIS.Court.Entities;
#endregion

namespace ECRIS.Court.DAL
{
    /// <summary>
    /// Summary description for SqlClientDepartment.
    /// </summary>
    public class SqlClientDepartment : SqlClientBase
    {
        #region methods


        /// <summary>
        /// Get department: a DataSet
        /// </summary>
        public DataSet Get(int? id_departament)
        {
            try
            {
                SqlParameter[] param = new SqlParameter[1];

                StringBuilder statementSql = new StringBuilder();

                statementSql.Append("SELECT ");
                statementSql.Append("id_departament, ");
                statementSql.Append("nume, ");
                statementSql.Append("stampila_citatie, ");
                statementSql.Append("citatie_cu_intampinare, ");
                statementSql.Append("citatie_cu_amenda, ");
                statementSql.Append("citatie_cu_termen, ");
                statementSql.Append("citatie_cu_info_nastere, ");
                statementSql.Append("citatie_cu_adresanecunoscuta, ");
                statementSql.Append("citatie_cu_copieactiune, ");
                statementSql.Append("citatie_cu_copiemotive, ");
                statementSql.Append("cu_nr_complet, ");
                statementSql.Append("cu_stampila_unitatii, ");
                statementSql.Append("text_stampila_unitatii, ");
                statementSql.Append("text_taxe, ");
                statementSql.Append("text_neprezentare, ");
                statementSql.Append("cu_text_neprezentare, ");
                statementSql.Append("nr_parti_adverse, ");
                statementSql.Append("tipcategoriecaz, ");
                statementSql.Append("este_registratura, ");
                statementSql.Append("procent_incarcare, ");
                statementSql.Append("adresa, ");
                statementSql.Append("localitate, ");
                statementSql.Append("cod_postal, ");
                statementSql.Append("minori_arestati, ");
                statementSql.Append("Phone, ");
                statementSql.Append("Fax, ");
                statementSql.Append("Email, ");
                statementSql.Append("CodeOfDataOperator ");
                statementSql.Append("FROM v_Departament ");
                // WHERE 1=1 lets the optional filter below be appended with a leading AND, whether
                // or not an id is supplied, without changing the rows returned.
                statementSql.Append("WHERE 1=1 ");

                // When id_departament is null, no filter is added and param[0] is left null. For
                // example, Get(null) asks for all departments, while Get(3) asks only for the
                // department with id 3.
                if (id_departament != null)
                {
                    statementSql.Append("AND id_departament = @id_departament ");
                    param[0] = new SqlParameter("@id_departament", id_departament);
                }

                return this.ExecuteDataSet(statementSql.ToString(), param);
            }
            catch (Exception)
            {
                // The catch only rethrows, so any exception from building or running the query
                // reaches the caller with its original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Get Personal Department
        /// </summary>
        /// <param name="id_user"></param>
        public DataSet GetPersonalDepartment(int id_user)
        {
            try
            {
                SqlParameter[] param = new SqlParameter[1];

                StringBuilder statementSql = new StringBuilder();

                statementSql.Append("SELECT id_departament, ");
                statementSql.Append("departament ");
                statementSql.Append("FROM v_Personal_Securitate NOLOCK ");
                statementSql.Append("WHERE id_personal = @id_user ");
                // Sorting by department name gives callers the user's departments in alphabetical
                // order.
                statementSql.Append("ORDER BY departament ");

                // @id_user binds to the id_personal filter above, even though the parameter name
                // differs from the column it is compared with.
                param[0] = new SqlParameter("@id_user", id_user);

                return this.ExecuteDataSet(statementSql.ToString(), param);
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion
    }
}
