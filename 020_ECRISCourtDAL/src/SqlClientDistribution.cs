/*
 * Runs the dossier distribution stored procedures and one read query for postponement details.
 * AutomaticDistribution opens its own connection and runs its procedure in a transaction. It
 * commits when the return status is 0 and rolls back otherwise, then copies the output parameters
 * into out arguments. DistributeDossier works on the base class's shared Connection: it commits on
 * success and closes the connection on both paths. PostponeDistribution calls its procedure
 * without a local transaction. GetPostponeDetails returns a reader over one dossier combined with
 * one sitting and that sitting's complet.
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
    /// Summary description for SqlClientDistribution.
    /// </summary>
    public class SqlClientDistribution : SqlClientBase
    {
        /// <summary>
        /// Execute dossier's automatic distribution.
        /// </summary>
        /// <param name="departamentID"></param>
        /// <param name="personalID"></param>
        /// <param name="initialize"></param>
        /// <param name="counter"></param>
        /// <param name="problematicDossierID"></param>
        /// <param name="suggestedSedintaID"></param>
        /// <param name="currentSedintaComplx"></param>
        /// <param name="maxCompletComplx"></param>
        /// <param name="problematicDossierComplx"></param>
        /// <returns></returns>
        public int AutomaticDistribution(int departamentID, int personalID, bool initialize, out int counter, out long? problematicDossierID, out long? suggestedSedintaID, out int? currentSedintaComplx, out int? maxCompletComplx, out float? problematicDossierComplx)
        {
            // Slots 0-2 are inputs, and slots 3-8 are outputs filled by the procedure. The outputs
            // are read back after the connection has been disposed, because the SqlParameter
            // objects keep their values.
            SqlParameter[] param = new SqlParameter[9];

            param[0] = new SqlParameter("@id_departament", departamentID);
            param[1] = new SqlParameter("@id_personal", personalID);
            param[2] = new SqlParameter("@initialize", initialize);
            param[3] = new SqlParameter("@counter", SqlDbType.Int);
            param[3].Direction = ParameterDirection.Output;
            param[4] = new SqlParameter("@ProblematicDossierID", SqlDbType.BigInt);
            param[4].Direction = ParameterDirection.Output;
            // Slots 4 and 6-8 are marked nullable. Below, all five nullable out values, including
            // suggestedSedintaID at slot 5, are checked for DBNull whatever this flag says.
            param[4].IsNullable = true;
            param[5] = new SqlParameter("@suggestedSedintaID", SqlDbType.BigInt);
            param[5].Direction = ParameterDirection.Output;
            param[6] = new SqlParameter("@CurrentSedintaComplx", SqlDbType.Int);
            param[6].Direction = ParameterDirection.Output;
            param[6].IsNullable = true;
            param[7] = new SqlParameter("@MaxCompletComplx", SqlDbType.Int);
            param[7].Direction = ParameterDirection.Output;
            param[7].IsNullable = true;
            param[8] = new SqlParameter("@ProblematicDossierComplx", SqlDbType.Real);
            param[8].Direction = ParameterDirection.Output;
            param[8].IsNullable = true;

            // The transaction is declared outside the try so the catch can roll back one that was
            // already started. It stays null if creating or opening the connection fails before
            // BeginTransaction.
            SqlTransaction transaction = null;
            int status;
            try
            {
                using (SqlConnection Connection = new SqlConnection(this.ConnectionString))
                {
                    // A newly constructed SqlConnection starts in the Closed state, so at this
                    // point the connection is always opened.
                    if (Connection.State == ConnectionState.Closed)
                        Connection.Open();
                    transaction = Connection.BeginTransaction("AutomaticTransaction");

                    SqlCommand command = new SqlCommand();
                    command.Transaction = transaction;
                    command.CommandText = "AutomaticDistribution";
                    command.CommandType = CommandType.StoredProcedure;
                    command.Connection = Connection;
                    // 600 seconds gives the distribution procedure up to ten minutes before the
                    // command times out.
                    command.CommandTimeout = 600;
                    command.Parameters.AddRange(param);
                    // ParamReturnValue, a member of the base class, is added after the nine
                    // explicit parameters. Its Value is read below as the procedure's status.
                    command.Parameters.Add(ParamReturnValue);
                    command.ExecuteNonQuery();

                    status = (int)ParamReturnValue.Value;
                    // Status 0 commits the distribution, and any other value rolls it back. In
                    // both cases the method continues normally, so the status and the output
                    // values still reach the caller.
                    if (status == 0)
                        transaction.Commit();
                    else
                        transaction.Rollback();
                }

                // These reads run after the using block has disposed the connection. The parameter
                // objects still hold the values the procedure set.
                counter = Convert.ToInt32(param[3].Value);
                problematicDossierID = param[4].Value == DBNull.Value ? null : (long?)Convert.ToInt64(param[4].Value);
                suggestedSedintaID = param[5].Value == DBNull.Value ? null : (long?)Convert.ToInt64(param[5].Value);
                currentSedintaComplx = param[6].Value == DBNull.Value ? null : (int?)Convert.ToInt32(param[6].Value);
                maxCompletComplx = param[7].Value == DBNull.Value ? null : (int?)Convert.ToInt32(param[7].Value);
                // The Real output is turned into text and parsed back with float.Parse. For
                // example, a stored 2.5 becomes "2.5" and then 2.5f.
                problematicDossierComplx = param[8].Value == DBNull.Value ? null : (float?)float.Parse(param[8].Value.ToString());
                return status;
            }
            catch (Exception)
            {
                // The rollback runs only when a transaction was begun. The exception is then
                // rethrown unchanged to the caller.
                if (transaction != null)
                    transaction.Rollback();
                throw;
            }
        }

        /// <summary>
        /// Distribute dossier
        /// </summary>
        /// <param name="dosarID"></param>
        /// <param name="sedintaID"></param>
        /// <param name="departamentID"></param>
        /// <param name="personalID"></param>
        /// <returns></returns>
        public int DistributeDossier(long dosarID, long sedintaID, int departamentID, int personalID)
        {
            SqlParameter[] param = new SqlParameter[4];

            param[0] = new SqlParameter("@id_dosar", dosarID);
            param[1] = new SqlParameter("@id_sedinta", sedintaID);
            param[2] = new SqlParameter("@id_departament", departamentID);
            param[3] = new SqlParameter("@id_personal", personalID);

            // Connection here is the base class's shared connection and is opened only if it is
            // closed. AutomaticDistribution instead creates and disposes its own connection.
            if (Connection.State == ConnectionState.Closed)
                Connection.Open();
            SqlTransaction transaction = Connection.BeginTransaction("DistributeDossier");
            int status = 0;
            try
            {
                // The procedure's status is committed whatever its value. Only an exception leads
                // to the rollback in the catch, which differs from AutomaticDistribution's
                // status-based rollback.
                status = this.ExecuteProcedure(transaction, "DistributeDossier", param);
                transaction.Commit();
                Connection.Close();
            }
            catch (Exception)
            {
                // On failure the transaction is rolled back, the connection closed and the error
                // rethrown to the caller.
                transaction.Rollback();
                Connection.Close();
                throw;
            }
            // status keeps its initial 0 only if ExecuteProcedure throws, and in that case the
            // catch rethrows before this line is reached.
            return status;
        }

        /// <summary>
        /// Amana primul dosar din lista distributiei, cu ziua trimisa ca parametru
        /// </summary>
        /// <param name="dosarID"></param>
        /// <param name="numberOfDays"></param>
        /// <returns></returns>
        public int PostponeDistribution(long dosarID, int numberOfDays)
        {
            SqlParameter[] param = new SqlParameter[2];

            param[0] = new SqlParameter("@id_dosar", dosarID);
            param[1] = new SqlParameter("@number_of_days", numberOfDays);

            try
            {
                // The procedure runs without a local transaction, and its result is returned as
                // is. Exceptions pass straight through the rethrowing catch.
                return this.ExecuteProcedure("PostponeDistribution", param);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Reads the dossier's national number and term type, together with the sitting's date,
        /// time and complet name. The caller receives the SqlDataReader and should dispose it after
        /// reading.
        /// </summary>
        public SqlDataReader GetPostponeDetails(long dosarID, long sedintaID)
        {
            StringBuilder statementSql = new StringBuilder();

            statementSql.Append("SELECT ");
            statementSql.Append("D.numar_national, ");
            statementSql.Append("S.data, ");
            statementSql.Append("S.ora, ");
            statementSql.Append("C.Nume, ");
            statementSql.Append("D.id_tiptermen ");
            statementSql.Append("FROM ");
            statementSql.Append("v_Dosar D, ");
            // The comma joins v_Dosar to the sitting-complet join with no join condition of its
            // own. Only the two WHERE filters restrict the result to the given dossier and
            // sitting.
            statementSql.Append("v_Sedinta S INNER JOIN v_Complet C ON C.id_complet = S.id_complet ");
            statementSql.Append("WHERE D.id_dosar = @id_dosar ");
            statementSql.Append("AND S.id_sedinta = @id_sedinta ");

            SqlParameter[] param = new SqlParameter[2];

            param[0] = new SqlParameter("@id_dosar", dosarID);
            param[1] = new SqlParameter("@id_sedinta", sedintaID);

            try
            {
                return this.ExecuteReader(statementSql.ToString(), param);
            }
            catch (Exception)
            {
                // The catch only rethrows, so query failures reach the caller unchanged.
                throw;
            }
        }
    }
}
