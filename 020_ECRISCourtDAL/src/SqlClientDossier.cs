/*
 * Reads and writes court dossier records in SQL Server. Each read rebuilds a fixed query on the
 * v_Dosar view in the shared _select builder through PrepareSelect, then appends "AND" filters
 * after its "WHERE 1=1" base. GetDosar maps the first row into a Dossier with
 * CreateDosarFromReader, which reads by column position and so depends on PrepareSelect's column
 * order. Most writes and checks call stored procedures through the inherited ExecuteProcedure. The
 * archive lookup opens its own connection, and Archive/DeArchive go through ExecuteCommand so they
 * can read the procedure's return value.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Configuration;
using System.Text;
using System.Globalization;
using Microsoft.ApplicationBlocks.Data;
using ECRIS.Court.Entities;

namespace ECRIS.Court.DAL
{
    /// <summary>
    /// Data access for dossiers. It holds one query builder per instance, so concurrent calls on
    /// the same instance would overwrite each other's query text.
    /// </summary>
    public class SqlClientDossier : SqlClientBase
    {
        /// <summary>
        /// Query text for the current read. PrepareSelect replaces it on every call, so any filters
        /// appended by an earlier call are dropped.
        /// </summary>
        private StringBuilder _select;

        public SqlClientDossier()
        {

        }

        /// <summary>
        /// Runs Dossier_Closing for one dossier and returns four flags through bit output
        /// parameters. The catch rethrows unchanged, so any failure leaves the out values
        /// unassigned and reaches the caller.
        /// </summary>
        public void GetStatisticallyClosedStatuses(long id_dosar,
            bool IsHCCJ, out bool objectsClosed, out bool partiesClosed,
            out bool isSolutionAllowed, out bool isClosingAllowed)
        {
            SqlParameter[] par = new SqlParameter[6];
            par[0] = new SqlParameter("@DossierID", id_dosar);
            par[1] = new SqlParameter("@HCCJ", IsHCCJ);
            // The outputs carry no input value, so Dossier_Closing must set each one before the
            // method can read it.
            par[2] = new SqlParameter("@IsPartiesClosed", SqlDbType.Bit);
            par[2].Direction = ParameterDirection.Output;
            par[3] = new SqlParameter("@IsObjectsClosed", SqlDbType.Bit);
            par[3].Direction = ParameterDirection.Output;
            par[4] = new SqlParameter("@IsSolutionAllowed", SqlDbType.Bit);
            par[4].Direction = ParameterDirection.Output;
            par[5] = new SqlParameter("@IsClosingAllowed", SqlDbType.Bit);
            par[5].Direction = ParameterDirection.Output;
            try
            {
                ExecuteProcedure("Dossier_Closing", par);

                // The outputs are mapped by parameter name, not by the method's argument order:
                // @IsPartiesClosed (index 2) fills partiesClosed even though objectsClosed comes
                // first in the signature. A NULL output becomes DBNull, and Convert.ToBoolean
                // throws InvalidCastException on that value.
                partiesClosed = Convert.ToBoolean(par[2].Value);
                objectsClosed = Convert.ToBoolean(par[3].Value);
                isSolutionAllowed = Convert.ToBoolean(par[4].Value);
                isClosingAllowed = Convert.ToBoolean(par[5].Value);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the matching v_Dosar rows as a DataSet. With a null id no filter is added, so
        /// the whole view comes back.
        /// </summary>
        public DataSet Get(Int64? id_dosar)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[1];
                PrepareSelect();
                if (id_dosar != null)
                {
                    // For id 42 the text ends "WHERE 1=1 AND id_dosar = @id_dosar ". The trailing
                    // space keeps any later clause separate.
                    _select.Append("AND id_dosar = @id_dosar ");
                    par[0] = new SqlParameter("@id_dosar", id_dosar);
                }
                return ExecuteDataSet(_select.ToString(), par);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns true when a transfer for this national number, in state 0 or 2, was started at
        /// most 10 minutes ago. Any exception, including a null argument, is swallowed and gives
        /// false.
        /// </summary>
        public bool CheckDossierAllreadySent(string numar_national)
        {
            StringBuilder sqlSelect = new StringBuilder();
            try
            {
                SqlParameter[] par = new SqlParameter[1];
                PrepareSelect();
                // An empty national number leaves the query text empty. A null one throws here and
                // ends up as false in the catch.
                if (!numar_national.Equals(string.Empty))
                {
                    sqlSelect.Append(@"SELECT id_dosar_transfer FROM v_Dosar_Transfer NOLOCK ");
                    // datediff(mi) counts minute boundaries crossed. A transfer started at
                    // 09:55:59 and checked at 10:05:00 gives 10, so it still counts as recent.
                    sqlSelect.Append(" WHERE (stare = 0 OR stare = 2 ) and datediff(mi, data_initiere_transfer , getdate() ) <=10");
                    sqlSelect.Append(" AND numar_national = @numar_national ");
                    par[0] = new SqlParameter("@numar_national", numar_national);
                }
                // Only a null result means no match. Any other value, DBNull included, counts as
                // found.
                var val = ExecuteScalar(sqlSelect.ToString(),par);
                if (val == null)
                    return false;
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Asks sp_CheckNewDossierExists about the national number. Only a result of exactly 1
        /// means true; any other value or an exception gives false.
        /// </summary>
        public bool CheckNewDossierExists(string numar_national)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[1];
                par[0] = new SqlParameter("@numar_national", numar_national);
                long result = ExecuteProcedure("sp_CheckNewDossierExists", par);
                return (result == 1 ? true : false);
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Loads one dossier as a Dossier object. When no row matches, it returns a new empty
        /// Dossier rather than null, so callers must tell "not found" apart from the object's
        /// contents.
        /// </summary>
        public Dossier GetDosar(Int64? id_dosar)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[1];
                PrepareSelect();
                if (id_dosar != null)
                {
                    _select.Append("AND id_dosar = @id_dosar ");
                    par[0] = new SqlParameter("@id_dosar", id_dosar);
                }
                // The reader is closed in the finally even when mapping a row throws, for example
                // on an unexpected NULL in a non-nullable column.
                SqlDataReader dr= ExecuteReader(_select.ToString(), par);
                Dossier dosar = new Dossier();
                try
                {
                    if (dr.HasRows)
                    {
                        dr.Read();
                        dosar = CreateDosarFromReader(dr);
                    }
                }
                finally
                {
                    // Only the first row is read.
                    dr.Close();
                }
                return dosar;
            }
            catch (Exception)
            {
                throw;
            }
        }        

         /// <summary>
         /// Both filters are always applied, so a row must match the dossier id and the department
         /// id together.
         /// </summary>
         public DataSet GetByDosarIDDepartmentID(Int64 id_dosar, int id_departament)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[2];
                PrepareSelect();
                _select.Append("AND id_dosar = @id_dosar ");
                _select.Append("AND id_departament = @id_departament ");
                par[0] = new SqlParameter("@id_dosar", id_dosar);
                par[1] = new SqlParameter("@id_departament", id_departament);
                return ExecuteDataSet(_select.ToString(), par);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// An empty national number adds no filter and returns every row of the view. A null
        /// argument throws in Equals and is rethrown.
        /// </summary>
        public DataSet Get(string numar_national)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[1];
                PrepareSelect();
                if (!numar_national.Equals(string.Empty))
                {
                    _select.Append("AND numar_national = @numar_national ");
                    par[0] = new SqlParameter("@numar_national", numar_national);
                }
                return ExecuteDataSet(_select.ToString(), par);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Checks the archive database directly, outside the base helpers, using the
        /// ConnectionStringArchive connection string with a 60-second connect timeout appended.
        /// </summary>
        public bool CheckArchiveDossierObjectByNumarNationalIfExists(string numar_national)
        {
            string conString = ConfigurationManager.ConnectionStrings["ConnectionStringArchive"].ConnectionString + ";Connection Timeout=60;";
            SqlConnection connection = new SqlConnection(conString);
            long? id_dosar = null;
            try
            {
                SqlCommand cmd = new SqlCommand("Select id_dosar from Arhiva_Dosar where numar_national = @numar_national");
                cmd.CommandType = System.Data.CommandType.Text;
                cmd.Connection = connection;
                // The parameter is declared as VarChar of size 25, so a longer input string is cut
                // to 25 characters before it is sent.
                cmd.Parameters.Add("@numar_national", System.Data.SqlDbType.VarChar, 25).Value = numar_national;

                connection.Open();
                // ExecuteScalar returns null when no row matches, and that casts to an empty
                // long?. The unboxing cast needs a bigint column; any other numeric type throws
                // InvalidCastException.
                id_dosar = (long?)cmd.ExecuteScalar();
                connection.Close();

                if (id_dosar.HasValue)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // Closes the connection only when an exception skipped the explicit Close above.
                if (connection.State == System.Data.ConnectionState.Open)
                {
                    connection.Close();
                }
            }
        }

        /// <summary>
        /// Runs Dossier_Complexity_Update for one dossier and returns ExecuteProcedure's result.
        /// </summary>
        public int UpdateComplexity(long dosarID)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[2];
                par[0] = new SqlParameter("@id_dosar", dosarID);
                return ExecuteProcedure("Dossier_Complexity_Update", par);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Runs Dosar_Asociaza_Responsabil with the dossier ids and the alert list as single
        /// strings, passed unchanged. Their format is whatever the procedure parses.
        /// </summary>
        public int AssociateResponsible(string ids_dosar, string alte_persoane_alertabile,int judecator_responsabil)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[3];
                par[0] = new SqlParameter("@ids_dosar", ids_dosar);
                par[1] = new SqlParameter("@alte_persoane_alertabile", alte_persoane_alertabile);
                par[2] = new SqlParameter("@judecator_responsabil", judecator_responsabil);
                return ExecuteProcedure("Dosar_Asociaza_Responsabil", par);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Saves a Dossier through Dosar_Modifica using 34 named parameters, one per stored field
        /// plus the acting user and the archive database name. It returns ExecuteProcedure's
        /// result.
        /// </summary>
        public int Update(Dossier dosar, int id_user)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[34];
                par[0] = new SqlParameter("@id", dosar.Id_dosar);
                par[1] = new SqlParameter("@id_departament", dosar.Id_departament);
                par[2] = new SqlParameter("@numar", dosar.Numar);
                par[3] = new SqlParameter("@numar_chr", dosar.Numar_chr);
                // Data is sent as text in the ISO 8601 date-time format and DataInitiala in the
                // yyyyMMdd date format, both independent of culture. A missing date goes as an empty string,
                // so the procedure has to accept both forms.
                par[4] = new SqlParameter("@data", dosar.Data.HasValue ? dosar.Data.Value.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) : string.Empty);
                par[5] = new SqlParameter("@data_initiala", dosar.DataInitiala.HasValue ? dosar.DataInitiala.Value.ToString("yyyyMMdd", CultureInfo.InvariantCulture) : string.Empty);
                par[6] = new SqlParameter("@id_stadiu_procesual", dosar.Id_tipstadiuprocesual);
                par[7] = new SqlParameter("@id_categorie_caz", dosar.Id_tipcategoriecaz);
                par[8] = new SqlParameter("@confidential", dosar.Confidential);
                par[9] = new SqlParameter("@minori_arestati", dosar.Minori_arestati);
                par[10] = new SqlParameter("@id_tipobiect", dosar.Id_tipobiectdosar);
                par[11] = new SqlParameter("@obiectdosar", dosar.Obiectdosar);
                par[12] = new SqlParameter("@id_user", id_user);
                par[13] = new SqlParameter("@obiectdosarart13cp", dosar.Obiectdosarart13cp);
                par[14] = new SqlParameter("@DossierIsVisible", dosar.DossierIsVisible);
                par[15] = new SqlParameter("@CrimeObjects", dosar.CrimeObjects);
                par[16] = new SqlParameter("@CrimeObjectsText", dosar.CrimeObjectsText);
                par[17] = new SqlParameter("@id_tipstadiuprocesual2", dosar.Id_tipstadiuprocesual2);
                par[18] = new SqlParameter("@family_violence", dosar.Family_violence);
                par[19] = new SqlParameter("@ArchivingDate", dosar.ArchivingDate);
                par[20] = new SqlParameter("@StatisticalComplete", dosar.StatisticalComplete);
                // This connection is never opened. It exists only to read the database name from
                // the archive connection string and pass it to the procedure.
                SqlConnection con = new SqlConnection(ConfigurationManager.ConnectionStrings["ConnectionStringArchive"].ConnectionString);
                par[21] = new SqlParameter("@DBArchiveName", con.Database);
                // A missing party or component count is sent as 0, so the procedure cannot tell it
                // apart from a real zero.
                par[22] = new SqlParameter("@NumberOfParties", dosar.NumberOfParties.HasValue ? dosar.NumberOfParties.Value : (short)0);
                par[23] = new SqlParameter("@NumberOfComponents", dosar.NumberOfComponents.HasValue ? dosar.NumberOfComponents.Value : (short)0);
                par[24] = new SqlParameter("@judecator_responsabil", dosar.JudecatorResponsabil);
                par[25] = new SqlParameter("@acte_prealabile_finalizate", dosar.ActePrealabileFinalizate);
                par[26] = new SqlParameter("@texte_lege", dosar.Texte_lege);
                par[27] = new SqlParameter("@continut_sesizare", dosar.Continut_sesizare);
                par[28] = new SqlParameter("@cuvinte_cheie", dosar.Cuvinte_cheie);
                par[29] = new SqlParameter("@id_departs", dosar.Id_departamente);
                par[30] = new SqlParameter("@procedura_filtru_finalizate", dosar.ProceduraFiltruFinalizate);
                par[31] = new SqlParameter("@camera_preliminara_finalizate", dosar.CameraPreliminaraFinalizate);
                par[32] = new SqlParameter("@rejudecare_ncpp", dosar.Rejudecare_ncpp);
                par[33] = new SqlParameter("@alte_persoane_alertabile", dosar.AltePersoaneAlertabile);
                return ExecuteProcedure("Dosar_Modifica", par);
            }
            catch (Exception)
            {
                throw;
            }
           
        }

        /// <summary>
        /// Runs Dosar_Sterge with the user, a reason text and an action code. A char[] value is
        /// inferred as NVarChar, so the action arrives as a string.
        /// </summary>
        public int Delete(Int64 id_dosar, int id_user,string reasonForDeletion,char[] action)
        {
            try
            {
                SqlParameter[] par = new SqlParameter[4];
                par[0] = new SqlParameter("@id_dosar", id_dosar);
                par[1] = new SqlParameter("@id_user", id_user);
                par[2] = new SqlParameter("@reasonForDeletion", reasonForDeletion);
                par[3] = new SqlParameter("@action", action);
                return ExecuteProcedure("Dosar_Sterge", par);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Executa o comanda de insert/update si transmite ca parametru si parametru retur in care va fi retinuta valoarea ce se returneaza
        /// de catre procedura 
        /// </summary>
        /// <param name="command">Commanda pe care vrem sa o executam</param>
        /// <returns>Returneaza valoarea intoarsa de procedura</returns>
        protected int ExecuteCommand(SqlCommand command)
        {
            // Uses its own connection built from ConnectionString, and the using block disposes it
            // on every path. The 60-second connect timeout is separate from the 120-second command
            // timeout set below.
            string conString = ConfigurationManager.ConnectionStrings["ConnectionString"].ConnectionString + "; Connection Timeout=60;";
            using (SqlConnection connection = new SqlConnection(conString))
            {
                SqlParameter returnParam = new SqlParameter();
                // The ReturnValue parameter captures the procedure's RETURN value. It is read only
                // after ExecuteNonQuery has finished.
                returnParam.Direction = ParameterDirection.ReturnValue;
                returnParam.SqlDbType = SqlDbType.Int;
                returnParam.ParameterName = "@RETURN_VALUE";

                command.Connection = connection;
                command.Parameters.Add(returnParam);
                command.CommandTimeout = 120;
                connection.Open();
                command.ExecuteNonQuery();
                return (int)returnParam.Value;
            }
        }

        /// <summary>
        /// Executa o comanda de insert/update si transmite ca parametru si parametru retur in care va fi retinuta valoarea ce se returneaza
        /// de catre procedura 
        /// </summary>
        /// <param name="command">Commanda pe care vrem sa o executam</param>
        /// <param name="connection">Conexiunea pe care se executa comanda</param>
        /// <returns>Returneaza valoarea intoarsa de procedura</returns>
        protected int ExecuteCommand(SqlCommand command, SqlConnection connection)
        {
            // Same as the overload above, but on the caller's connection. That connection must be
            // closed on entry, because Open on an open connection throws, and it stays open
            // afterwards, so the caller owns closing it.
            SqlParameter returnParam = new SqlParameter();
            returnParam.Direction = ParameterDirection.ReturnValue;
            returnParam.SqlDbType = SqlDbType.Int;
            returnParam.ParameterName = "@RETURN_VALUE";

            command.Connection = connection;
            command.Parameters.Add(returnParam);
            command.CommandTimeout = 120;
            connection.Open();
            command.ExecuteNonQuery();
            return (int)returnParam.Value;
        }

        /// <summary>
        /// Runs Arhiva_Adauga to archive a dossier for the given period. The archive database name
        /// comes from the DBArchiveName app setting, while Update takes it from the
        /// ConnectionStringArchive connection string. A missing setting throws
        /// NullReferenceException on ToString.
        /// </summary>
        public int Archive(Int64 id_dosar, int archivingPeriod)
        {
            SqlCommand command = new SqlCommand("Arhiva_Adauga");
            command.CommandType = CommandType.StoredProcedure;
            command.Parameters.Add(new SqlParameter("@id_dosar", id_dosar));
            command.Parameters.Add(new SqlParameter("@perioada_arhivare", archivingPeriod));
            command.Parameters.Add(new SqlParameter("@BD_Archive", ConfigurationManager.AppSettings["DBArchiveName"].ToString()));
            return ExecuteCommand(command);
        }

        /// <summary>
        /// Runs Arhiva_Sterge to take a dossier out of the archive, identified together with its
        /// archiving date. It returns the procedure's RETURN value.
        /// </summary>
        public int DeArchive(Int64 id_dosar, DateTime archivingDate)
        {
            SqlCommand command = new SqlCommand("Arhiva_Sterge");
            command.CommandType = CommandType.StoredProcedure;
            command.Parameters.Add(new SqlParameter("@id_dosar", id_dosar));
            command.Parameters.Add(new SqlParameter("@ArchivingDate", archivingDate));
            return ExecuteCommand(command);
        }


        /// <summary>
        /// Maps the reader's current row to a Dossier by column position. Each index must match the
        /// column order in PrepareSelect; adding or reordering a column means changing both methods
        /// together.
        /// </summary>
        private Dossier CreateDosarFromReader(SqlDataReader dr)
        {
            Dossier dosar = new Dossier();

            // Columns read without an IsDBNull check, here and at positions 5–7, 17, 18, 22 and
            // 27, 28, 32, are assumed non-null. A NULL in any of them throws
            // SqlNullValueException.
            dosar.Id_dosar = dr.GetInt64(0);
            dosar.Numar = dr.IsDBNull(1) ? (int?)null : dr.GetInt32(1);
            dosar.Numar_chr = !dr.IsDBNull(2) ? dr.GetString(2) : null;
            dosar.Data = (dr.IsDBNull(3)) ? (DateTime?)null : dr.GetDateTime(3);
            dosar.DataInitiala = (dr.IsDBNull(4)) ? (DateTime?)null : dr.GetDateTime(4);
            dosar.Id_departament = dr.GetInt32(5);
            dosar.Id_tipstadiuprocesual = dr.GetInt32(6);
            dosar.Id_tipcategoriecaz = dr.GetInt32(7);
            dosar.Id_tipobiectdosar = dr.IsDBNull(8) ? (int?)null : dr.GetInt32(8);
            dosar.Numar_national = !dr.IsDBNull(9) ? dr.GetString(9) : null;
            dosar.Obiect = !dr.IsDBNull(10) ? dr.GetString(10) : null;
            dosar.Obiectdosar = !dr.IsDBNull(11) ? dr.GetString(11) : null;
            dosar.Id_tipdecizie_finala = dr.IsDBNull(12) ? (int?)null : dr.GetInt32(12);
            dosar.Data_solutionare = (dr.IsDBNull(13)) ? (DateTime?)null : dr.GetDateTime(13);
            dosar.Complexitate = dr.IsDBNull(14) ? (int?)null : dr.GetInt32(14);
            dosar.Id_tiptermen = dr.IsDBNull(15) ? (int?)null : dr.GetInt32(15);
            dosar.Data_inregistrarii = (dr.IsDBNull(16)) ? (DateTime?)null : dr.GetDateTime(16);
            dosar.Confidential = dr.GetBoolean(17);
            dosar.Automat = dr.GetBoolean(18);
            dosar.Minori_arestati = !dr.IsDBNull(19) ? dr.GetString(19) : null;
            dosar.Motiv_repartizare = !dr.IsDBNull(20) ? dr.GetString(20) : null;
            dosar.Data_repartizare = (dr.IsDBNull(21)) ? (DateTime?)null : dr.GetDateTime(21);
            dosar.Lista_complete_incompatibile = !dr.IsDBNull(22) ? dr.GetString(22) : null;
            dosar.Obiectdosarart13cp = dr.IsDBNull(23) ? (bool?)null : dr.GetBoolean(23);
            dosar.NumberOfComponents = dr.IsDBNull(24) ? (short?)null : dr.GetInt16(24);
            dosar.NumberOfParties = dr.IsDBNull(25) ? (short?)null : dr.GetInt16(25);
            dosar.Id_tipstadiuprocesual2 = dr.IsDBNull(26) ? (int?)null : dr.GetInt32(26);
            dosar.DossierIsVisible = dr.GetBoolean(27);
            dosar.CrimeObjects = dr.GetBoolean(28);
            dosar.CrimeObjectsText = !dr.IsDBNull(29) ? dr.GetString(29) : null;
            dosar.ArchivingDate = (dr.IsDBNull(30)) ? (DateTime?)null : dr.GetDateTime(30);
            dosar.Creator = dr.IsDBNull(31) ? (int?)null : dr.GetInt32(31);
            dosar.StatisticalComplete = dr.GetBoolean(32);
            dosar.Family_violence = dr.IsDBNull(33) ? (bool?)null : dr.GetBoolean(33);
            dosar.JudecatorResponsabil = dr.IsDBNull(34) ? (int?)null : dr.GetInt32(34);
            // A NULL here defaults to true, while the NULL flags at positions 40–42 default to
            // false.
            dosar.ActePrealabileFinalizate = !dr.IsDBNull(35) ? dr.GetBoolean(35) : true;
            dosar.Texte_lege = !dr.IsDBNull(36) ? dr.GetString(36) : null;
            dosar.Continut_sesizare = !dr.IsDBNull(37) ? dr.GetString(37) : null;
            dosar.Cuvinte_cheie = !dr.IsDBNull(38) ? dr.GetString(38) : null;
            dosar.Id_departamente = !dr.IsDBNull(39) ? dr.GetString(39) : null;
            dosar.ProceduraFiltruFinalizate = !dr.IsDBNull(40) ? dr.GetBoolean(40) : false;
            dosar.CameraPreliminaraFinalizate = !dr.IsDBNull(41) ? dr.GetBoolean(41) : false;
            dosar.Rejudecare_ncpp = !dr.IsDBNull(42) ? dr.GetBoolean(42) : false;
            dosar.AltePersoaneAlertabile = !dr.IsDBNull(43) ? dr.GetString(43) : null;

            return dosar;
        }

        #region Aux. Sql Methods

        /// <summary>
        /// Rebuilds the base query from scratch. "WHERE 1=1" lets every caller append its filters
        /// as "AND ..." without checking whether it is the first condition.
        /// </summary>
        private void PrepareSelect()
        {
            _select = new StringBuilder();
            _select.Append("SELECT id_dosar, ");
            _select.Append("numar, ");
            _select.Append("numar_chr, ");
            _select.Append("data, ");
            _select.Append("data_initiala, ");
            _select.Append("id_departament, ");
            _select.Append("id_tipstadiuprocesual, ");
            _select.Append("id_tipcategoriecaz, ");
            _select.Append("id_tipobiectdosar, ");
            _select.Append("numar_national, ");
            _select.Append("obiect, ");
            _select.Append("obiectdosar, ");
            _select.Append("id_tipdecizie_finala, ");
            _select.Append("data_solutionare, ");
            _select.Append("complexitate, ");
            _select.Append("id_tiptermen, ");
            _select.Append("data_inregistrarii, ");
            _select.Append("confidential, ");
            _select.Append("automat, ");
            _select.Append("minori_arestati, ");
            _select.Append("motiv_repartizare, ");
            _select.Append("data_repartizare, ");
            _select.Append("lista_complete_incompatibile, ");
            _select.Append("obiectdosarart13cp, ");
            _select.Append("NumberOfComponents, ");
            _select.Append("NumberOfParties, ");
            _select.Append("id_tipstadiuprocesual2, ");
            _select.Append("DossierIsVisible, ");
            _select.Append("CrimeObjects, ");
            _select.Append("CrimeObjectsText, ");
            _select.Append("ArchivingDate, ");
            _select.Append("creator, ");
            _select.Append("StatisticalComplete, ");
            _select.Append("family_violence, ");
            _select.Append("judecator_responsabil, ");
            _select.Append("acte_prealabile_finalizate, ");
            _select.Append("texte_lege, ");
            _select.Append("continut_sesizare, ");
            _select.Append("cuvinte_cheie, ");
            _select.Append("id_departamente, ");
            _select.Append("procedura_filtru_finalizate, ");
            _select.Append("camera_preliminara_finalizate, ");
            _select.Append("rejudecare_ncpp, ");
            // The last column has no trailing comma, so any column added after it must also put a
            // comma here.
            _select.Append("alte_persoane_alertabile ");
            _select.Append("FROM v_Dosar ");
            _select.Append("WHERE 1=1 ");
        }
        #endregion
    }
}
