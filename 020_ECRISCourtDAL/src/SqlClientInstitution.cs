/*
 * Reads institutions from the v_Institutie view: a list of Id and Nume, or the judicial entity
 * type of one institution. Both queries use NOLOCK, which reads without taking shared locks and so
 * can see uncommitted rows.
 */
using System;
using System.Data;
using System.Text;
using System.Data.SqlClient;

namespace ECRIS.Court.DAL
{
    public class SqlClientInstitution : SqlClientBase
    {
        #region [Institutie]
        
        /// <summary>
        /// Get functie: 
        /// 1. id != null - dupa id
        /// 2. id = null - fara conditii (pentru grid)
        /// </summary>
        public DataSet Get(int? id)
        {
            try {
                StringBuilder strSql = new StringBuilder();
                strSql.Append("SELECT Id, Nume ");
                strSql.Append("FROM v_Institutie WITH(NOLOCK) ");
                SqlParameter[] parameters = new SqlParameter[1];

                // Without an id the WHERE clause is skipped and every institution is returned.
                // With an id, the same query is narrowed to that id. Either way, the rows are
                // sorted by Nume.
                if (id.HasValue) {
                    strSql.Append("WHERE id = @id ");
                    parameters[0] = new SqlParameter("@id", id);
                }
                strSql.Append("ORDER BY Nume ");
                return this.ExecuteDataSet(strSql.ToString(), parameters);
            }
            catch (Exception) {
                throw;
            }
        }

        /// <summary>
        /// Returneaza tipul entitatii judiciare a institutiei
        /// </summary>
        /// <returns>id_tipentitatejudiciara sau 0</returns>
        public int GetTipEntitateJudiciara(int id) {
            try {
                StringBuilder strSql = new StringBuilder();
                // isnull turns a NULL type into 0. If the scalar itself comes back as null,
                // Convert.ToInt32 also yields 0, so callers receive 0 in both cases.
                strSql.Append("SELECT isnull(id_tipentitatejudiciara,0) as id_tipentitatejudiciara ");
                strSql.Append("FROM v_Institutie WITH(NOLOCK) ");
                SqlParameter[] parameters = new SqlParameter[1];
                strSql.Append("WHERE id = @id ");
                parameters[0] = new SqlParameter("@id", id);
                return Convert.ToInt32(this.ExecuteScalar(strSql.ToString(), parameters));
            }
            catch (Exception) {
                throw;
            }
        }

        #endregion

    }
}
