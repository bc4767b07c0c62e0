/*
 * Reads national reference lists from SQL views and maintains the TipDocument list through stored
 * procedures. Most Get_N_ methods pass a view name and a list of extra columns to
 * GetBaseNomenclature. That method builds a SELECT of id, nume and activ plus those columns, adds
 * optional id and activ filters as parameters, and appends caller-given ORDER BY items after each
 * passes CheckOrderColumn. Views with other column sets build the same shape of query inline. The
 * TipDocument insert, update and delete methods pass parameter arrays to ExecuteProcedure and
 * return its int result.
 */
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.DAL
{
    public class SqlClientNationalNomenclature : SqlClientBase
    {
        #region private variables
        /// <summary>
        /// Shared by the Get_N_ methods whose views have no extra fields; it stays empty.
        /// </summary>
        private string[] _fields;

        /// <summary>
        /// ORDER BY items are appended to the SQL text as written, so this pattern is what limits
        /// each one to a single column reference made of word characters, dots and square brackets,
        /// optionally followed by ASC or DESC. For example, "nume DESC" and "[dbo].[nume]" match,
        /// while "nume, id" or "nume;x" fail because of the comma, semicolon or extra word.
        /// </summary>
        private static readonly Regex OrderColumnPattern = new Regex(@"^\s*[\w\.\[\]]+(\s+(ASC|DESC))?\s*$", RegexOptions.IgnoreCase);
        #endregion

        #region constructor
        public SqlClientNationalNomenclature()
        {
            // An empty array rather than null, because GetBaseNomenclature reads fields.Length
            // before looping.
            _fields = new string[0];
        }
        #endregion

        #region Base nomenclatures
        /// <summary>
        /// Returns the column unchanged when it matches OrderColumnPattern and throws
        /// ArgumentException naming "order" when it does not; null or empty strings skip the check
        /// and are returned as they are.
        /// </summary>
        private static string CheckOrderColumn(string column)
        {
            if (!string.IsNullOrEmpty(column) && !OrderColumnPattern.IsMatch(column))
            {
                throw new ArgumentException("Invalid sort column.", "order");
            }
            return column;
        }

        /// <summary>
        /// The table and field names are written into the SQL text unchecked, and every caller in
        /// this class passes literal names; only the id and activ values go through parameters.
        /// </summary>
        private DataSet GetBaseNomenclature(int? id, bool? active, string table, string[] fields, string[] order)
        {
            try
            {
                StringBuilder sql = new StringBuilder();
                // Slot 0 holds @id and slot 1 holds @activ; a slot stays null when its filter is
                // absent, and the array is passed to ExecuteDataSet as it is.
                SqlParameter[] parms = new SqlParameter[2];
                sql.Append("SELECT id, ");
                sql.Append("nume, ");
                sql.Append("activ ");

                if (fields.Length > 0)
                {
                    foreach (string field in fields)
                    {
                        // Each extra field is prefixed with a comma because the fixed column list
                        // ends with "activ " and no trailing comma.
                        sql.AppendFormat(", {0} ", field);
                    }
                }

                sql.AppendFormat("FROM {0} ", table);
                // "WHERE 1=1" lets each optional filter start with AND whether or not an earlier
                // filter was added.
                sql.Append("WHERE 1=1 ");
                if (id != null)
                {
                    sql.Append("AND id = @id ");
                    parms[0] = new SqlParameter("@id", id);
                }
                if (active != null)
                {
                    sql.Append("AND activ = @activ ");
                    parms[1] = new SqlParameter("@activ", active.Value);
                }
                // A call with no order arguments gets an empty params array and no ORDER BY;
                // several arguments are joined with commas, one column per array element.
                if (order.Length > 0)
                {
                    sql.Append("ORDER BY ");
                    for (int i = 0; i < order.Length; i++)
                    {
                        sql.Append(CheckOrderColumn(order[i]));
                        if (i != order.Length - 1)
                        {
                            sql.Append(",");
                        }
                    }
                }
                // For example, Get_N_Judet(5, true, "nume") runs "SELECT id, nume, activ , prefix
                // , regiune_postala FROM v_N_Judet WHERE 1=1 AND id = @id AND activ = @activ ORDER
                // BY nume".
                return ExecuteDataSet(sql.ToString(), parms);
            }
            catch (Exception)
            {
                // A bare throw rethrows the same exception with its stack trace, so callers see
                // exactly what ExecuteDataSet or CheckOrderColumn raised.
                throw;
            }
        }
        #endregion

        #region Public CRUD
        public DataSet Get_N_TipCetatenie(int? id, bool? active, params string[] order)
        {
            // v_N_TipCetatenie is the only base list here read with the id_parinte column.
            return this.GetBaseNomenclature(id, active, "v_N_TipCetatenie", new string[] { "id_parinte" }, order);
        }

        public DataSet Get_N_TipAntecedente(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_TipAntecedente", _fields, order);
        }

        public DataSet Get_N_TipCategorieCaz(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_TipCategorieCaz", _fields, order);
        }

        public DataSet Get_N_Judet(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_Judet", new string[] { "prefix", "regiune_postala" }, order);
        }

        public DataSet Get_N_Professions(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_Professions", _fields, order);
        }

        public DataSet Get_N_Languages(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_Languages", _fields, order);
        }

        public DataSet Get_N_Institutie(int? id, bool? active, params string[] order)
        {
            // The institution query reads the "Informatii_Complete" view and adds ten columns
            // after id, nume and activ.
            string[] fields = new string[] {
                "ECRIS_dbserver", "ECRIS_appserver", "ECRIS_replserver",            
                "id_judet", "id_localitate", "id_tipinstitutie",
                "id_tipentitatejudiciara", "id_tipierarhiejudiciara", "adresa", "cod_postal" };
            return this.GetBaseNomenclature(id, active, "v_N_Institutie_Informatii_Complete", fields, order);
        }

        public DataSet Get_N_Localitate(int? id, bool? active, params string[] order)
        {
            string[] fields = new string[] { "id_judet", "filtru1", "filtru2", "filtru3", "filtru4" };
            return this.GetBaseNomenclature(id, active, "v_N_Localitate", fields, order);
        }

        /// <summary>
        /// Built inline because this view has the participant and se_citeaza flags; each non-null
        /// flag adds an equality filter, so passing true for both returns only rows where both are
        /// set.
        /// </summary>
        public DataSet Get_N_TipParteInDosar(int? id, bool? active, bool? participant, bool? se_citeaza, params string[] order)
        {
            try
            {
                StringBuilder sql = new StringBuilder();
                // Fixed slots: 0 for @id, 1 for @participant, 2 for @se_citeaza and 3 for @activ,
                // with unused slots left null.
                SqlParameter[] parms = new SqlParameter[4];
                sql.Append("SELECT id, ");
                sql.Append("nume, ");
                sql.Append("participant, ");
                sql.Append("se_citeaza, ");
                sql.Append("activ ");
                sql.Append("FROM v_N_TipParteInDosar ");
                sql.Append("WHERE 1=1 ");
                if (id != null)
                {
                    sql.Append("AND id = @id ");
                    parms[0] = new SqlParameter("@id", id);
                }
                if (participant != null)
                {
                    sql.Append("AND participant = @participant ");
                    parms[1] = new SqlParameter("@participant", participant);
                }
                if (se_citeaza != null)
                {
                    sql.Append("AND se_citeaza = @se_citeaza ");
                    parms[2] = new SqlParameter("@se_citeaza", se_citeaza);
                }
                if (active != null)
                {
                    sql.Append("AND activ = @activ ");
                    parms[3] = new SqlParameter("@activ", active.Value);
                }
                if (order.Length > 0)
                {
                    sql.Append("ORDER BY ");
                    for (int i = 0; i < order.Length; i++)
                    {
                        sql.Append(CheckOrderColumn(order[i]));
                        if (i != order.Length - 1)
                        {
                            sql.Append(",");
                        }
                    }
                }
                return ExecuteDataSet(sql.ToString(), parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet Get_N_Tara(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_Tara", _fields, order);
        }

        public DataSet Get_N_TipDocument(int? id, bool? active, params string[] order)
        {
            // tip_incheiere is written by Insert and Update but is not in this list.
            string[] fields = new string[] { "cale_fisier", "se_editeaza", "necesita_confirmare",
                "id_tipcategoriecaz", "tip_petitie", "tip_in_dosar", "tip_cerere", 
                "tip_genereaza_dosar", "id_institutie", "filtru_rezervat", "filtru4", "incoming", "outgoing" };
           
            return this.GetBaseNomenclature(id, active, "v_N_TipDocument", fields, order);
        }

        /// <summary>
        /// Calls the N_TipDocument_Adauga procedure with twelve parameters, including
        /// tip_incheiere, and returns what ExecuteProcedure returns; the nullable flags and
        /// id_institutie are passed as they are, null included.
        /// </summary>
        public int Insert_N_TipDocument(string nume, string caleFisier, bool? se_editeaza, bool? necesita_confirmare,
            bool? tip_petitie, bool? tip_in_dosar, bool? tip_cerere, int? id_institutie, bool tip_incheiere, byte activ, bool incoming, bool outgoing)
        {
            SqlParameter[] parms = new SqlParameter[12];
            parms[0] = new SqlParameter("@nume", nume);
            parms[1] = new SqlParameter("@cale_fisier", caleFisier);
            parms[2] = new SqlParameter("@se_editeaza", se_editeaza);
            parms[3] = new SqlParameter("@tip_incheiere", tip_incheiere);
            parms[4] = new SqlParameter("@necesita_confirmare", necesita_confirmare);
            parms[5] = new SqlParameter("@tip_petitie", tip_petitie);
            parms[6] = new SqlParameter("@tip_in_dosar", tip_in_dosar);
            parms[7] = new SqlParameter("@tip_cerere", tip_cerere);
            parms[8] = new SqlParameter("@id_institutie", id_institutie);
            // The activity byte is bound under the name @active, not the @activ used by the SELECT
            // filters.
            parms[9] = new SqlParameter("@active", activ);
            parms[10] = new SqlParameter("@incoming", incoming);
            parms[11] = new SqlParameter("@outgoing", outgoing);
            try
            {
                return ExecuteProcedure("N_TipDocument_Adauga", parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public int Update_N_TipDocument(int id, string nume, string caleFisier, bool? se_editeaza, bool? necesita_confirmare,
            bool? tip_petitie, bool? tip_in_dosar, bool? tip_cerere, int? id_institutie, bool tip_incheiere, byte activ, bool incoming, bool outgoing)
        {
            SqlParameter[] parms = new SqlParameter[13];
            parms[0] = new SqlParameter("@id", id);
            parms[1] = new SqlParameter("@nume", nume);
            parms[2] = new SqlParameter("@cale_fisier", caleFisier);
            parms[3] = new SqlParameter("@se_editeaza", se_editeaza);
            parms[4] = new SqlParameter("@tip_incheiere", tip_incheiere);
            parms[5] = new SqlParameter("@necesita_confirmare", necesita_confirmare);
            parms[6] = new SqlParameter("@tip_petitie", tip_petitie);
            parms[7] = new SqlParameter("@tip_in_dosar", tip_in_dosar);
            parms[8] = new SqlParameter("@tip_cerere", tip_cerere);
            parms[9] = new SqlParameter("@id_institutie", id_institutie);
            parms[10] = new SqlParameter("@active", activ);
            parms[11] = new SqlParameter("@incoming", incoming);
            parms[12] = new SqlParameter("@outgoing", outgoing);
            try
            {
                return ExecuteProcedure("N_TipDocument_Modifica", parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public int Delete_N_TipDocument(int id)
        {
            try
            {
                SqlParameter[] parms = new SqlParameter[1];
                parms[0] = new SqlParameter("@id", id);
                return ExecuteProcedure("N_TipDocument_Sterge", parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet Get_N_TipStadiuProcesual(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_TipStadiuProcesual", _fields, order);
        }

        /// <summary>
        /// This view uses id_tipobiectdosar as its key and denumire as its name column, so order
        /// arguments must use those names, not id or nume; unlike the base lists, it has no
        /// try/catch.
        /// </summary>
        public DataSet Get_N_TipObiectDosar(int? id, bool? active, params string[] order)
        {
            SqlParameter[] parms = new SqlParameter[2];
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT id_tipobiectdosar, ");
            sql.Append("denumire, ");
            sql.Append("activ, ");
            sql.Append("id_tiptermen, ");
            sql.Append("id_tipcategoriecaz, ");
            sql.Append("complexitate, ");
            sql.Append("perioda_archivare, ");
            sql.Append("family_violence ");
            sql.Append("FROM v_N_TipObiectDosar ");
            sql.Append("WHERE 1=1 ");
            if (id != null)
            {
                // The @id parameter is compared with id_tipobiectdosar.
                sql.Append("AND id_tipobiectdosar = @id ");
                parms[0] = new SqlParameter("@id", id);
            }
            if (active != null)
            {
                sql.Append("AND activ = @activ ");
                parms[1] = new SqlParameter("@activ", active.Value);
            }
            if (order.Length > 0)
            {
                sql.Append("ORDER BY ");
                for (int i = 0; i < order.Length; i++)
                {
                    sql.Append(CheckOrderColumn(order[i]));
                    if (i != order.Length - 1)
                    {
                        sql.Append(",");
                    }
                }
            }
            return ExecuteDataSet(sql.ToString(), parms);
        }

        public DataSet Get_N_Studii(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_Studii", _fields, order);
        }

        public DataSet Get_N_QualityOfAccusedParty(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_QualityOfAccusedParty", _fields, order);
        }

        /// <summary>
        /// Returns the raw scalar from the id lookup, not a bool, so callers must test the object
        /// themselves to decide whether the type is in the view.
        /// </summary>
        public object Get_N_TipObiectDosar_IsRelatedToProfession(int id)
        {
            try
            {
                StringBuilder sql = new StringBuilder();
                SqlParameter[] parms = new SqlParameter[1];
                sql.Append("SELECT id ");
                sql.Append("FROM v_N_TipObiectDosar_IsRelatedToProfession ");
                sql.Append("WHERE id = @id ");
                parms[0] = new SqlParameter("@id", id);
                return ExecuteScalar(sql.ToString(), parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Built inline because the view exposes name and description instead of the base column
        /// set.
        /// </summary>
        public DataSet Get_N_ModeOfParticipation(int? id, bool? active, params string[] order)
        {
            SqlParameter[] parms = new SqlParameter[2];
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT id, ");
            // Aliasing name to nume makes the first three columns match the base lists; SQL Server
            // also accepts the alias nume in ORDER BY.
            sql.Append("name AS nume, ");
            sql.Append("activ, ");
            sql.Append("description ");
            sql.Append("FROM v_N_ModeOfParticipation ");
            sql.Append("WHERE 1=1 ");
            if (id != null)
            {
                sql.Append("AND id = @id ");
                parms[0] = new SqlParameter("@id", id);
            }
            if (active != null)
            {
                sql.Append("AND activ = @activ ");
                parms[1] = new SqlParameter("@activ", active.Value);
            }
            if (order.Length > 0)
            {
                sql.Append("ORDER BY ");
                for (int i = 0; i < order.Length; i++)
                {
                    sql.Append(CheckOrderColumn(order[i]));
                    if (i != order.Length - 1)
                    {
                        sql.Append(",");
                    }
                }
            }
            return ExecuteDataSet(sql.ToString(), parms);
        }

        /// <summary>
        /// Same query shape as Get_N_ModeOfParticipation, on v_N_ModeOfInfractions, with name
        /// aliased to nume and description added.
        /// </summary>
        public DataSet Get_N_ModeOfInfractions(int? id, bool? active, params string[] order)
        {
            SqlParameter[] parms = new SqlParameter[2];
            StringBuilder sql = new StringBuilder();
            sql.Append("SELECT id, ");
            sql.Append("name AS nume, ");
            sql.Append("activ, ");
            sql.Append("description ");
            sql.Append("FROM v_N_ModeOfInfractions ");
            sql.Append("WHERE 1=1 ");
            if (id != null)
            {
                sql.Append("AND id = @id ");
                parms[0] = new SqlParameter("@id", id);
            }
            if (active != null)
            {
                sql.Append("AND activ = @activ ");
                parms[1] = new SqlParameter("@activ", active.Value);
            }
            if (order.Length > 0)
            {
                sql.Append("ORDER BY ");
                for (int i = 0; i < order.Length; i++)
                {
                    sql.Append(CheckOrderColumn(order[i]));
                    if (i != order.Length - 1)
                    {
                        sql.Append(",");
                    }
                }
            }
            return ExecuteDataSet(sql.ToString(), parms);
        }

        /// <summary>
        /// A base list with no extra columns, read like the other _fields callers.
        /// </summary>
        public DataSet Get_N_TipClass(int? id, bool? active, params string[] order)
        {
            return this.GetBaseNomenclature(id, active, "v_N_TipClass", _fields, order);
        }
        #endregion
    }
}
