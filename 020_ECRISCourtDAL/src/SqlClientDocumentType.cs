/*
 * Looks up document types in the v_N_TipDocument view and in database functions, both as pick
 * lists and as yes/no checks for a single type id. The list methods share one pattern: active
 * types only, a reserved-filter condition, an incoming or outgoing flag, and a star before the
 * name when se_editeaza is set. The check methods run one query or procedure for a type id and
 * reduce the result to a bool or a small code. Every query goes through the base class's
 * ExecuteDataSet, ExecuteScalar or ExecuteProcedure.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Microsoft.ApplicationBlocks.Data;

// Raprezinta o clasa care permite accesul la baza de date pentru tipurile de documente
namespace ECRIS.Court.DAL
{
    public class SqlClientDocumentType : SqlClientBase
    {
        /// <summary>
        /// Codes returned by GetDocumentIncomingOutgoingType; the enum is backed by short and cast
        /// to byte on return.
        /// </summary>
        private enum DocumentFilterType : short
        {
            Incoming = 0,
            Outgoing = 1,
            Both = 2
        }

        public DataSet GetAll()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                strSQL.Append("SELECT id, nume ");
                strSQL.Append("FROM v_N_TipDocument NOLOCK ");
                // Keeps active types that have no reserved filter or are reserved for 'INS',
                // sorted by name.
                strSQL.Append("WHERE (filtru_rezervat IS NULL OR filtru_rezervat = 'INS') AND activ=1 ");
                strSQL.Append("ORDER BY nume");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Metoda care verifica daca un document este de tip intrare sau de tip iesire
        /// si intoarce valori diferite in consecinta
        /// </summary>
        /// <param name="documentTypeID">id tip document</param>
        /// <returns>null - nu exista documentul dat
        /// 0 - de tip entrie
        /// 1 - de tip outgoing
        /// </returns>
        public byte? GetDocumentIncomingOutgoingType(long documentTypeID)
        {
            // There is no try block here, so query exceptions propagate directly; the empty
            // DataSet created here is replaced by the query result.
            DataSet documentDataSet = new DataSet();
            StringBuilder strSQL = new StringBuilder();

            strSQL.Append("SELECT id, incoming, outgoing ");
            strSQL.Append("FROM v_N_TipDocument NOLOCK ");
            strSQL.AppendFormat("WHERE id={0}", documentTypeID);

            documentDataSet = this.ExecuteDataSet(strSQL.ToString());
            // A missing result, a missing table or no row for the id all give null, so null means
            // the type id was not found.
            if (documentDataSet == null || documentDataSet.Tables.Count == 0 || documentDataSet.Tables[0].Rows.Count == 0)
            {
                return null;
            }
            else
            {
                bool incomingValue = false;
                bool outgoingValue = false;

                // Both columns are cast straight to bool, so a DBNull in either throws
                // InvalidCastException.
                incomingValue = (bool)documentDataSet.Tables[0].Rows[0]["incoming"];
                outgoingValue = (bool)documentDataSet.Tables[0].Rows[0]["outgoing"];

                //daca are proprietatea incoming setata la true iar celelalte la false
                if (incomingValue && !outgoingValue)
                {
                    return (byte)DocumentFilterType.Incoming; //return 0
                }
                else
                {
                    // Reached for every other combination: a type with incoming and outgoing both
                    // true, or both false, also returns 1.
                    return (byte)DocumentFilterType.Outgoing; //return 1
                }
            }
        }

        public DataSet GetIncomingIns()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                // Types with a nonzero se_editeaza are shown with a leading '*', so 'Sentinta'
                // becomes '*Sentinta'; sorting uses vnume, the unprefixed name, so the star does
                // not move a type to the top of the list.
                strSQL.Append("SELECT id, CASE WHEN ISNULL(se_editeaza, 0) = 0 THEN nume ELSE '*' + nume  END AS nume, nume as vnume ");
                strSQL.Append("FROM v_N_TipDocument NOLOCK ");
                strSQL.Append("WHERE (filtru_rezervat IS NULL OR filtru_rezervat = 'INS') AND activ=1 ");
                strSQL.Append("AND incoming = 1 ORDER BY vnume");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetOutgoingIns()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                // Same list shape as GetIncomingIns, restricted to types whose outgoing flag is
                // set.
                strSQL.Append("SELECT id, CASE WHEN ISNULL(se_editeaza, 0) = 0 THEN nume ELSE '*' + nume  END AS nume, nume as vnume ");
                strSQL.Append("FROM v_N_TipDocument NOLOCK ");
                strSQL.Append("WHERE (filtru_rezervat IS NULL OR filtru_rezervat = 'INS') AND activ=1 ");
                strSQL.Append("AND outgoing = 1 ORDER BY vnume");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetIncomingExecutari()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                strSQL.Append("SELECT id, CASE WHEN ISNULL(se_editeaza, 0) = 0 THEN nume ELSE '*' + nume  END AS nume, nume as vnume ");
                strSQL.Append("FROM v_N_TipDocument NOLOCK ");
                // Besides unreserved types, keeps those whose filtru4 contains the pipe-delimited
                // tag |EXECUTARI| anywhere in the string.
                strSQL.Append("WHERE (filtru_rezervat IS NULL OR filtru4 LIKE '%|EXECUTARI|%') AND activ=1 ");
                strSQL.Append("AND incoming = 1 ORDER BY vnume");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetOutgoingExecutari()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                strSQL.Append("SELECT id, CASE WHEN ISNULL(se_editeaza, 0) = 0 THEN nume ELSE '*' + nume  END AS nume, nume as vnume ");
                strSQL.Append("FROM v_N_TipDocument NOLOCK ");
                // Unlike the incoming variant, this compares filtru_rezervat for equality with the
                // literal text shown and does no pattern matching.
                strSQL.Append("WHERE (filtru_rezervat IS NULL OR filtru_rezervat = '&|EXECUTARI|&') AND activ=1 ");
                strSQL.Append("AND outgoing = 1 ORDER BY vnume");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetIncomingIncheiere()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                strSQL.Append("SELECT id, ");
                strSQL.Append("CASE WHEN ISNULL(se_editeaza, 0) = 0 THEN nume ELSE '*' + nume  END AS nume, ");
                strSQL.Append("mainOrder ");
                // Candidates come from fn_BL_GetSolutionDocumentTypes called with null and 1; rows
                // with larger mainOrder values come first, then rows are ordered by name.
                strSQL.Append("FROM dbo.fn_BL_GetSolutionDocumentTypes(null, 1) ");
                strSQL.Append("WHERE incoming = 1 AND activ=1 ");
                strSQL.Append("ORDER BY mainOrder desc, nume");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetOutgoingIncheiere()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                strSQL.Append("SELECT id, ");
                strSQL.Append("CASE WHEN ISNULL(se_editeaza, 0) = 0 THEN nume ELSE '*' + nume  END AS nume, ");
                strSQL.Append("mainOrder ");
                strSQL.Append("FROM dbo.fn_BL_GetSolutionDocumentTypes(null, 1) ");
                // Same source and ordering as GetIncomingIncheiere, filtered on the outgoing flag
                // instead.
                strSQL.Append("WHERE outgoing = 1 AND activ=1 ");
                strSQL.Append("ORDER BY mainOrder desc, nume");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }

        public bool IsWarrantDocumentType(long documentTypeID)
        {
            try
            {
                SqlParameter[] oParam = new SqlParameter[1] { 
                    new SqlParameter("@documentTypeID", documentTypeID)
                };

                // The answer comes back as the procedure's return value, read afterwards from the
                // base ReturnValue; the value ExecuteProcedure returns is not used.
                // Convert.ToBoolean gives false for null and, for a numeric value, true when it is
                // nonzero.
                this.ExecuteProcedure("IsWarrantDocumentType", oParam);

                return Convert.ToBoolean(this.ReturnValue);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// metoda care intoarce true daca tipul de document este un document de iesire sau un document de tip ordonanta
        /// </summary>
        /// <param name="documentTypeID"></param>
        /// <returns></returns>
        public bool IsWithRegistryType(long documentTypeID)
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();
                // UNION removes duplicate (id, nume) pairs, so a type present in both the solution
                // and warrant lists counts once; any count above zero means the id is in at least
                // one list, e.g. an id found only among warrant types gives 1 and true.
                strSQL.Append("select count(*) from (SELECT id, nume FROM dbo.fn_BL_GetSolutionDocumentTypes(null,1) UNION ");
                strSQL.Append("SELECT id, nume FROM dbo.fn_BL_GetWarrantDocumentTypes(null,1)) x where id = " + documentTypeID);
                Int32 isWithRegistryTypeValue = Convert.ToInt32(this.ExecuteScalar(strSQL.ToString(), null).ToString());

                return (isWithRegistryTypeValue > 0);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public bool IsForMailSending(long documentTypeID, long tipObiectDosarID)
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();
                // EXISTS makes the scalar exactly 1 or 0, so the result is true only when a
                // SendMailXTipObiectDosar row pairs this document type with this dossier object
                // type.
                strSQL.AppendFormat("select case when exists(SELECT 1 FROM dbo.SendMailXTipObiectDosar where id_tipdocument = {0} and id_tipobiectdosar={1}) then 1 else 0 end", documentTypeID, tipObiectDosarID);
                Int32 isModelMailSendingValue = Convert.ToInt32(this.ExecuteScalar(strSQL.ToString(), null).ToString());

                return (isModelMailSendingValue > 0);

            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetDocumentTypesThatCloseADossier()
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                strSQL.Append("SELECT id ");
                // Returns only the id column of the types this argument-less function lists.
                strSQL.Append("FROM dbo.fn_BL_GetDocumentTypesThatCloseADossier() ");

                return this.ExecuteDataSet(strSQL.ToString());
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
