/*
 * Reads and writes court document rows in SQL Server for one data-access class. Writes go through
 * the base class's ExecuteProcedure with positional SqlParameter arrays: inserts call
 * Document_Adauga, updates call Document_Modifica and deletes call Document_Sterge. Reads build
 * parameterised text queries over document views and return either a DataSet for the caller to
 * read by column name, or a single Document mapped by column ordinal in CreateDocumentFromReader.
 * GetDocumentById and that mapper must agree on column order. IsClosingDocument combines a
 * GetByDocumentId lookup with two further queries to decide whether a document closed its dossier
 * through a session.
 */
#region

using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using ECRIS.Court.Entities;
using Microsoft.ApplicationBlocks.Data;

#endregion

namespace ECRIS.Court.DAL
{
    /// <summary>
    /// Holds no fields of its own, so each call builds its own parameters and query and one
    /// instance can be reused between calls; connection details come from the inherited
    /// ConnectionString.
    /// </summary>
    public class SqlClientDocument : SqlClientBase
    {
        #region Constructors

        public SqlClientDocument()
        {
        }

        #endregion

        #region Private Methods >>>

        /// <summary>
        /// Maps the current row of a reader into a Document by column position, not by name, so it
        /// only works for a query that returns columns in the order GetDocumentById selects them.
        /// </summary>
        private Document CreateDocumentFromReader(SqlDataReader dr)
        {
            // Ordinal 23 (se_editeaza in GetDocumentById) is skipped. Nullable columns become
            // null, while the five flag columns 15 to 19 fall back to false when NULL.
            // IsDocumentTransferred at 22 has no null check, so that column must come back
            // non-null or GetBoolean throws.
            return new Document
                   {
                       Id_document = dr.GetInt64(0),
                       Id_dosar = dr.GetInt64(1),
                       Id_departament = dr.IsDBNull(2) ? (int?) null : dr.GetInt32(2),
                       Id_tipdocument = dr.GetInt32(3),
                       Id_parte = dr.IsDBNull(4) ? null : dr.GetString(4),
                       Id_cale_fisier = dr.IsDBNull(5) ? (short?) null : dr.GetInt16(5),
                       Id_personal_redactare = dr.IsDBNull(6) ? (int?) null : dr.GetInt32(6),
                       Numar = dr.IsDBNull(7) ? null : dr.GetString(7),
                       NumarInt = dr.IsDBNull(8) ? (int?) null : dr.GetInt32(8),
                       Numar_exemplare = dr.IsDBNull(9) ? (short?) null : dr.GetInt16(9),
                       Tip = dr.IsDBNull(10) ? (byte?) null : dr.GetByte(10),
                       Data = dr.IsDBNull(11) ? (DateTime?) null : dr.GetDateTime(11),
                       Data_redactare = dr.IsDBNull(12) ? (DateTime?) null : dr.GetDateTime(12),
                       Descriere = dr.IsDBNull(13) ? null : dr.GetString(13),
                       Inchis = dr.IsDBNull(14) ? (bool?) null : dr.GetBoolean(14),
                       Principal_penalty = dr.IsDBNull(15) ? false : dr.GetBoolean(15),
                       Complementary_penalty = dr.IsDBNull(16) ? false : dr.GetBoolean(16),
                       ComunicareaHotarari = dr.IsDBNull(17) ? false : dr.GetBoolean(17),
                       ConfirmareaInceperii =  dr.IsDBNull(18) ? false : dr.GetBoolean(18),
                       Genereaza_dosar = dr.IsDBNull(19) ? false : dr.GetBoolean(19),
                       Data_conceptei = dr.IsDBNull(20) ? (DateTime?) null : dr.GetDateTime(20),
                       ReasonForDelayedEditing = dr.IsDBNull(21) ? null : dr.GetString(21),
                       IsDocumentTransferred = dr.GetBoolean(22),
                       SedintaID = dr.IsDBNull(24) ? (long?) null : dr.GetInt64(24),
                       Numar_full = dr.IsDBNull(25) ? null : dr.GetString(25),
                       RedactorID = dr.IsDBNull(26) ? (int?) null : dr.GetInt32(26),
                       Id_sediu_instanta = dr.IsDBNull(27) ? (int?)null : dr.GetInt32(27),
                       CodECLI = dr.IsDBNull(28) ? null : dr.GetString(28)
                   };
        }

        #endregion

        #region Data access methods >>>

        /// <summary>
        /// Adds a document through Document_Adauga from loose values, without asking the procedure
        /// for the new document's id.
        /// </summary>
        public int Insert(long id_dosar, long id_tipdocument, int? id_departament, string numar, DateTime? data,
                          bool genereaza_dosar, string id_parte, bool? inchis, string descriere, DateTime? data_redactare,
                          int? id_personal_redactare, short? tip, short? numar_exemplare, bool principal_penalty,
                          bool complementary_penalty, bool? comunicareaHotarari, bool? confirmareaInceperii,
                          DateTime? data_conceptei, string reasonForDelayedEditing, int? creator_id_personal,
                          long? sedintaID)
        {
            // The 21 parameters are matched to the procedure by name, so their order in the array
            // does not matter. A null nullable argument boxes to null rather than DBNull.Value, so
            // that parameter is sent as not supplied rather than as an explicit SQL NULL.
            SqlParameter[] parameters = new SqlParameter[21];
            parameters[0] = new SqlParameter("@id_dosar", id_dosar);
            parameters[1] = new SqlParameter("@id_tipdocument", id_tipdocument);
            parameters[2] = new SqlParameter("@id_departament", id_departament);
            parameters[3] = new SqlParameter("@numar", numar);
            parameters[4] = new SqlParameter("@data", data);
            parameters[5] = new SqlParameter("@genereaza_dosar", genereaza_dosar);
            parameters[6] = new SqlParameter("@id_parte", id_parte);
            parameters[7] = new SqlParameter("@inchis", inchis);
            parameters[8] = new SqlParameter("@descriere", descriere);
            parameters[9] = new SqlParameter("@data_redactare", data_redactare);
            parameters[10] = new SqlParameter("@id_personal_redactare", id_personal_redactare);
            parameters[11] = new SqlParameter("@tip", tip);
            parameters[12] = new SqlParameter("@numar_exemplare", numar_exemplare);
            parameters[13] = new SqlParameter("@principal_penalty", principal_penalty);
            parameters[14] = new SqlParameter("@complementary_penalty", complementary_penalty);
            parameters[15] = new SqlParameter("@ComunicareaHotarari", comunicareaHotarari);
            parameters[16] = new SqlParameter("@ConfirmareaInceperii", confirmareaInceperii);
            parameters[17] = new SqlParameter("@data_conceptei", data_conceptei);
            parameters[18] = new SqlParameter("@reasonForDelayedEditing", reasonForDelayedEditing);
            parameters[19] = new SqlParameter("@creator_id_personal", creator_id_personal);
            parameters[20] = new SqlParameter("@sedintaID", sedintaID);
            
            // The catch only rethrows with a bare throw, so callers get the original exception and
            // stack trace exactly as if there were no try block; the same pattern repeats in the
            // methods below.
            try
            {
                return ExecuteProcedure("Document_Adauga", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Same insert as the overload above, except that creator_id_personal is required and the
        /// new document's id comes back through id_document.
        /// </summary>
        public int Insert(long id_dosar, long id_tipdocument, int? id_departament, string numar, DateTime? data,
                          bool genereaza_dosar, string id_parte, bool? inchis, string descriere, DateTime? data_redactare,
                          int? id_personal_redactare, short? tip, short? numar_exemplare, bool principal_penalty,
                          bool complementary_penalty, bool? comunicareaHotarari, bool? confirmareaInceperii,
                          DateTime? data_conceptei, string reasonForDelayedEditing, int creator_id_personal,
                          out long id_document, long? sedintaID)
        {
            SqlParameter[] parameters = new SqlParameter[22];
            parameters[0] = new SqlParameter("@id_dosar", id_dosar);
            parameters[1] = new SqlParameter("@id_tipdocument", id_tipdocument);
            parameters[2] = new SqlParameter("@id_departament", id_departament);
            parameters[3] = new SqlParameter("@numar", numar);
            parameters[4] = new SqlParameter("@data", data);
            parameters[5] = new SqlParameter("@genereaza_dosar", genereaza_dosar);
            parameters[6] = new SqlParameter("@id_parte", id_parte);
            parameters[7] = new SqlParameter("@inchis", inchis);
            parameters[8] = new SqlParameter("@descriere", descriere);
            parameters[9] = new SqlParameter("@data_redactare", data_redactare);
            parameters[10] = new SqlParameter("@id_personal_redactare", id_personal_redactare);
            parameters[11] = new SqlParameter("@tip", tip);
            parameters[12] = new SqlParameter("@numar_exemplare", numar_exemplare);
            parameters[13] = new SqlParameter("@principal_penalty", principal_penalty);
            parameters[14] = new SqlParameter("@complementary_penalty", complementary_penalty);
            parameters[15] = new SqlParameter("@ComunicareaHotarari", comunicareaHotarari);
            parameters[16] = new SqlParameter("@ConfirmareaInceperii", confirmareaInceperii);
            parameters[17] = new SqlParameter("@data_conceptei", data_conceptei);
            parameters[18] = new SqlParameter("@reasonForDelayedEditing", reasonForDelayedEditing);
            parameters[19] = new SqlParameter("@creator_id_personal", creator_id_personal);
            // Declared as a BigInt output parameter with no input value, so the procedure fills it
            // and the code reads it back after execution.
            parameters[20] = new SqlParameter
                             {
                                 ParameterName = "@id_document",
                                 SqlDbType = SqlDbType.BigInt,
                                 Size = 8,
                                 Direction = ParameterDirection.Output,
                                 IsNullable = false,
                                 SourceColumn = "id_document"
                             };
            parameters[21] = new SqlParameter("@sedintaID", sedintaID);            

            try
            {
                // Output parameter values are only filled in once the procedure has run, so the id
                // is read from slot 20 after ExecuteProcedure returns; if the call throws,
                // id_document is never assigned and the exception propagates.
                int result = ExecuteProcedure("Document_Adauga", parameters);
                id_document = Convert.ToInt64(parameters[20].Value);
                return result;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Convenience form of the Document-based insert with no execution link; it passes null for
        /// id_execution, which leads to the 24-parameter layout.
        /// </summary>
        public int Insert(Document document, out long id_document)
        {
            try
            {
                return Insert(document, null, out id_document);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Inserts a Document through Document_Adauga and returns the new id through id_document.
        /// It also sends redactorID and id_sediu, which the loose-value overloads do not, and it
        /// sends id_execution only when a value is given.
        /// </summary>
        public int Insert(Document document, long? id_execution, out long id_document)
        {           
            SqlParameter[] parameters;
            // The array is sized so that the last two slots always hold @sedintaID and @id_sediu.
            // An execution id adds one extra slot at 22 before them.
            if (id_execution.HasValue)
            {
                parameters = new SqlParameter[25];
            }
            else
            {
                parameters = new SqlParameter[24];
            }
            parameters[0] = new SqlParameter("@id_dosar", document.Id_dosar);
            parameters[1] = new SqlParameter("@id_tipdocument", document.Id_tipdocument);
            parameters[2] = new SqlParameter("@id_departament", document.Id_departament);
            parameters[3] = new SqlParameter("@numar", document.Numar);
            parameters[4] = new SqlParameter("@data", document.Data);
            parameters[5] = new SqlParameter("@genereaza_dosar", document.Genereaza_dosar);
            parameters[6] = new SqlParameter("@id_parte", document.Id_parte);
            parameters[7] = new SqlParameter("@inchis", document.Inchis);
            parameters[8] = new SqlParameter("@descriere", document.Descriere);
            parameters[9] = new SqlParameter("@data_redactare", document.Data_redactare);
            parameters[10] = new SqlParameter("@id_personal_redactare", document.Id_personal_redactare);
            parameters[11] = new SqlParameter("@tip", document.Tip);
            parameters[12] = new SqlParameter("@numar_exemplare", document.Numar_exemplare);
            parameters[13] = new SqlParameter("@principal_penalty", document.Principal_penalty);
            parameters[14] = new SqlParameter("@complementary_penalty", document.Complementary_penalty);
            parameters[15] = new SqlParameter("@ComunicareaHotarari", document.ComunicareaHotarari);
            parameters[16] = new SqlParameter("@ConfirmareaInceperii", document.ConfirmareaInceperii);
            parameters[17] = new SqlParameter("@data_conceptei", document.Data_conceptei);
            parameters[18] = new SqlParameter("@reasonForDelayedEditing", document.ReasonForDelayedEditing);
            // Creator_id_personal is taken from the entity as is; this overload has no separate
            // creator argument.
            parameters[19] = new SqlParameter("@creator_id_personal", document.Creator_id_personal);
            parameters[20] = new SqlParameter
                             {
                                 ParameterName = "@id_document",
                                 SqlDbType = SqlDbType.BigInt,
                                 Size = 8,
                                 Direction = ParameterDirection.Output,
                                 IsNullable = false,
                                 SourceColumn = "id_document"
                             };
            parameters[21] = new SqlParameter("@redactorID", document.RedactorID);
            // When id_execution is null, no @id_execution parameter is added at all, as opposed to
            // sending a null value.
            if (id_execution.HasValue)
            {
                parameters[22] = new SqlParameter("@id_execution", id_execution.Value);
            }
            // Indexing from the end keeps both layouts filled without gaps. With an execution id,
            // Length is 25, so sedintaID goes to 23 and id_sediu to 24. Without one, Length is 24,
            // so they go to 22 and 23. In both cases every slot from 0 up is set.
            parameters[parameters.Length - 2] = new SqlParameter("@sedintaID", document.SedintaID);
            parameters[parameters.Length - 1] = new SqlParameter("@id_sediu", document.Id_sediu_instanta);

            try
            {
                int result = ExecuteProcedure("Document_Adauga", parameters);
                // Slot 20 is fixed in both layouts, so the generated id is always read from the
                // same index.
                id_document = Convert.ToInt64(parameters[20].Value);
                return result;
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Changes an existing document through Document_Modifica from loose values. Unlike
        /// Update(Document), it also sends id_execution, redactorID and, when one is given, an ECLI
        /// code.
        /// </summary>
        public int Update(long id_document, int id_tipdocument, string numar, DateTime? data, bool genereaza_dosar,
                          string id_parte, bool? inchis, string descriere, DateTime? data_redactare,
                          int? id_personal_redactare, short? numar_exemplare, short? tip, bool principal_penalty,
                          bool complementary_penalty, bool? comunicareaHotarari, bool? confirmareaInceperii,
                          DateTime? data_conceptei, string reasonForDelayedEditing, long? id_execution, 
                          long? sedintaID, int? redactorID, int? sediuID, string codECLI)
        {           
            try
            {
                // The 22-slot array is replaced by a 23-slot one only for a non-empty codECLI. A
                // null or empty code therefore omits @codECLI entirely, instead of sending a value
                // that would clear it.
                SqlParameter[] parameters = new SqlParameter[22];
                if (!string.IsNullOrEmpty(codECLI))
                {
                    parameters = new SqlParameter[23];
                }
                parameters[0] = new SqlParameter("@id_document", id_document);
                parameters[1] = new SqlParameter("@id_tipdocument", id_tipdocument);
                parameters[2] = new SqlParameter("@numar", numar);
                parameters[3] = new SqlParameter("@data", data);
                parameters[4] = new SqlParameter("@genereaza_dosar", genereaza_dosar);
                parameters[5] = new SqlParameter("@id_parte", id_parte);
                parameters[6] = new SqlParameter("@inchis", inchis);
                parameters[7] = new SqlParameter("@descriere", descriere);
                parameters[8] = new SqlParameter("@data_redactare", data_redactare);
                parameters[9] = new SqlParameter("@id_personal_redactare", id_personal_redactare);
                parameters[10] = new SqlParameter("@tip", tip);
                parameters[11] = new SqlParameter("@numar_exemplare", numar_exemplare);
                parameters[12] = new SqlParameter("@principal_penalty", principal_penalty);
                parameters[13] = new SqlParameter("@complementary_penalty", complementary_penalty);
                parameters[14] = new SqlParameter("@ComunicareaHotarari", comunicareaHotarari);
                parameters[15] = new SqlParameter("@ConfirmareaInceperii", confirmareaInceperii);
                parameters[16] = new SqlParameter("@data_conceptei", data_conceptei);
                parameters[17] = new SqlParameter("@reasonForDelayedEditing", reasonForDelayedEditing);
                // Unlike the insert, @id_execution is always added here, with a null value when no
                // execution id is given.
                parameters[18] = new SqlParameter("@id_execution", id_execution);
                parameters[19] = new SqlParameter("@sedintaID", sedintaID);
                parameters[20] = new SqlParameter("@redactorID", redactorID);
                parameters[21] = new SqlParameter("@id_sediu", sediuID);
                if (!string.IsNullOrEmpty(codECLI))
                {
                    // Slot 22 exists only in the 23-slot array, so this guard must keep matching
                    // the sizing check above or the assignment would go out of range.
                    parameters[22] = new SqlParameter("@codECLI", codECLI);
                }
                return ExecuteProcedure("Document_Modifica", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public int Update(Document document)
        {        
            try
            {
                SqlParameter[] parameters = new SqlParameter[20];
                parameters[0] = new SqlParameter("@id_document", document.Id_document);
                parameters[1] = new SqlParameter("@id_tipdocument", document.Id_tipdocument);
                parameters[2] = new SqlParameter("@numar", document.Numar);
                parameters[3] = new SqlParameter("@data", document.Data);
                parameters[4] = new SqlParameter("@genereaza_dosar", document.Genereaza_dosar);
                parameters[5] = new SqlParameter("@id_parte", document.Id_parte);
                parameters[6] = new SqlParameter("@inchis", document.Inchis);
                parameters[7] = new SqlParameter("@descriere", document.Descriere);
                parameters[8] = new SqlParameter("@data_redactare", document.Data_redactare);
                parameters[9] = new SqlParameter("@id_personal_redactare", document.Id_personal_redactare);
                parameters[10] = new SqlParameter("@tip", document.Tip);
                parameters[11] = new SqlParameter("@numar_exemplare", document.Numar_exemplare);
                parameters[12] = new SqlParameter("@principal_penalty", document.Principal_penalty);
                parameters[13] = new SqlParameter("@complementary_penalty", document.Complementary_penalty);
                parameters[14] = new SqlParameter("@ComunicareaHotarari", document.ComunicareaHotarari);
                parameters[15] = new SqlParameter("@ConfirmareaInceperii", document.ConfirmareaInceperii);
                parameters[16] = new SqlParameter("@data_conceptei", document.Data_conceptei);
                parameters[17] = new SqlParameter("@reasonForDelayedEditing", document.ReasonForDelayedEditing);
                parameters[18] = new SqlParameter("@sedintaID", document.SedintaID);
                parameters[19] = new SqlParameter("@id_sediu", document.Id_sediu_instanta);

                return ExecuteProcedure("Document_Modifica", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Removes a document by id through Document_Sterge; the value returned is whatever
        /// ExecuteProcedure gives back for that procedure.
        /// </summary>
        public int Delete(long id_document)
        {
            try
            {
                var parameters = new SqlParameter[1];
                parameters[0] = new SqlParameter("@id_document", id_document);
                return ExecuteProcedure("Document_Sterge", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion

        #region Select Methods >>> Obtine date din baza

        /// <summary>
        /// Returns one document row as a DataSet. Its column order differs from the one
        /// CreateDocumentFromReader expects, so callers read it by column name; IsClosingDocument
        /// reads id_tipdocument this way.
        /// </summary>
        public DataSet GetByDocumentId(long documentId)
        {
            try
            {
                SqlParameter[] parameters = new SqlParameter[1];

                StringBuilder selectQuery = new StringBuilder();
                selectQuery.Append("SELECT v_Document.id_document, ");
                selectQuery.Append("id_dosar, ");
                selectQuery.Append("id_tipdocument, ");
                selectQuery.Append("numar, ");
                selectQuery.Append("numar_int, ");
                selectQuery.Append("id_departament, ");
                selectQuery.Append("data, ");
                selectQuery.Append("genereaza_dosar, ");
                selectQuery.Append("id_parte, ");
                selectQuery.Append("inchis, ");
                selectQuery.Append("descriere, ");
                selectQuery.Append("data_redactare, ");
                selectQuery.Append("id_personal_redactare, ");
                selectQuery.Append("id_cale_fisier, ");
                selectQuery.Append("tip, ");
                selectQuery.Append("numar_exemplare, ");
                selectQuery.Append("principal_penalty, ");
                selectQuery.Append("complementary_penalty, ");
                selectQuery.Append("ComunicareaHotarari, ");
                selectQuery.Append("ConfirmareaInceperii, ");
                selectQuery.Append("data_conceptei, ");
                selectQuery.Append("reasonForDelayedEditing, ");
                selectQuery.Append("IsDocumentTransferred, ");
                selectQuery.Append("v_N_TipDocument.se_editeaza, ");
                selectQuery.Append("SedintaID, ");
                selectQuery.Append("RedactorID, ");
                selectQuery.Append("v_Document.numar_full ");
                selectQuery.Append("FROM v_Document ");
                // The left outer join keeps a document whose type has no match in v_N_TipDocument,
                // in which case se_editeaza comes back NULL.
                selectQuery.Append("LEFT OUTER JOIN v_N_TipDocument ON v_Document.id_tipdocument = v_N_TipDocument.id ");
                selectQuery.Append("WHERE id_document = @documentId ");

                parameters[0] = new SqlParameter("@documentId", documentId);

                return ExecuteDataSet(selectQuery.ToString(), parameters);                
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Lists the documents of one dossier, newest id first. It adds display columns such as
        /// tipdocument and sectia, plus a computed IsExecutionDocument flag.
        /// </summary>
        public DataSet GetByDossierId(long dossierId)
        {
            try
            {
                SqlParameter[] parameters = new SqlParameter[1];

                StringBuilder selectQuery = new StringBuilder();
                // DISTINCT applies to the whole selected row, so two rows for the same id_document
                // that differ in any column would both remain.
                selectQuery.Append("SELECT distinct id_document, ");
                selectQuery.Append("id_dosar, ");
                selectQuery.Append("id_tipdocument, ");
                selectQuery.Append("numar, ");
                selectQuery.Append("id_departament, ");
                selectQuery.Append("data, ");
                selectQuery.Append("genereaza_dosar, ");
                selectQuery.Append("id_parte, ");
                selectQuery.Append("inchis, ");
                selectQuery.Append("descriere, ");
                selectQuery.Append("data_redactare, ");
                selectQuery.Append("id_personal_redactare, ");
                selectQuery.Append("tip, ");
                selectQuery.Append("numar_exemplare, ");
                selectQuery.Append("IsDocumentTransferred, ");
                selectQuery.Append("tipdocument, ");
                // ISNULL turns a missing se_editeaza into 0, so callers get 0 or the stored value,
                // never NULL.
                selectQuery.Append("ISNULL(se_editeaza, 0) AS se_editeaza, ");
                selectQuery.Append("SedintaID, ");
                selectQuery.Append("sectia, ");
                selectQuery.Append("v_Document_Informatii_Complete.numar_full, ");
                selectQuery.Append("data_inchidere, ");
                selectQuery.Append("RedactorID, ");
                // The EXISTS subquery only tests whether any v_Document_Executions_Penal row has
                // this document id. Its select list does not matter, and the result is 1 when at
                // least one exists, else 0.
                selectQuery.Append("CASE WHEN EXISTS(SELECT v_Document_Executions_Penal.id_document, ");
                selectQuery.Append("data_inchidere ");
                selectQuery.Append("FROM v_Document_Executions_Penal ");
                selectQuery.Append("WHERE v_Document_Informatii_Complete.id_document = v_Document_Executions_Penal.id_document) ");
                selectQuery.Append("THEN 1 ELSE 0 END As IsExecutionDocument ");
                selectQuery.Append("FROM v_Document_Informatii_Complete ");
                // The NOLOCK table hint reads without taking shared locks, so the result can
                // include uncommitted changes from other transactions.
                selectQuery.Append("WITH (NOLOCK) ");
                selectQuery.Append("WHERE id_dosar = @dossierId");
                // Sorting by id_document descending puts the most recently created ids first,
                // assuming ids grow with each insert.
                selectQuery.Append(" order by id_document desc  ");

                parameters[0] = new SqlParameter("@dossierId", dossierId);

                return ExecuteDataSet(selectQuery.ToString(), parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Lists the documents linked to one execution. Its column set follows GetByDossierId but
        /// has no RedactorID and puts data_inchidere last.
        /// </summary>
        public DataSet GetByExecutionId(long executionId)
        {
            try
            {
                SqlParameter[] parameters = new SqlParameter[1];

                StringBuilder selectQuery = new StringBuilder();
                selectQuery.Append("SELECT v_Document_Informatii_Complete.id_document, ");
                selectQuery.Append("id_dosar, ");
                selectQuery.Append("id_tipdocument, ");
                selectQuery.Append("numar, ");
                selectQuery.Append("id_departament, ");
                selectQuery.Append("data, ");
                selectQuery.Append("genereaza_dosar, ");
                selectQuery.Append("id_parte, ");
                selectQuery.Append("inchis, ");
                selectQuery.Append("descriere, ");
                selectQuery.Append("data_redactare, ");
                selectQuery.Append("id_personal_redactare, ");
                selectQuery.Append("tip, ");
                selectQuery.Append("numar_exemplare, ");
                selectQuery.Append("IsDocumentTransferred, ");
                selectQuery.Append("tipdocument, ");
                selectQuery.Append("ISNULL(se_editeaza, 0) AS se_editeaza, ");
                selectQuery.Append("SedintaID, ");
                selectQuery.Append("sectia, ");
                selectQuery.Append("v_Document_Informatii_Complete.numar_full, ");
                // The flag is a constant 1 here because every row returned is matched to an
                // execution by the WHERE clause.
                selectQuery.Append("1 IsExecutionDocument, ");
                selectQuery.Append("data_inchidere ");
                selectQuery.Append("FROM v_Document_Informatii_Complete ");
                selectQuery.Append("WITH (NOLOCK) ");
                // The WHERE test on v_Document_Executions_Penal.id_execution drops unmatched rows,
                // so despite the outer join only documents with an execution row for @executionId
                // are returned.
                selectQuery.Append("LEFT OUTER JOIN v_Document_Executions_Penal ON v_Document_Informatii_Complete.id_document = v_Document_Executions_Penal.id_document ");
                selectQuery.Append("WHERE v_Document_Executions_Penal.id_execution = @executionId");

                parameters[0] = new SqlParameter("@executionId", executionId);
                
                return ExecuteDataSet(selectQuery.ToString(), parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Lists a dossier's documents together with their external flow entries. It has no try
        /// block, but exceptions propagate the same way as in the other methods.
        /// </summary>
        public DataSet GetDocumentWithFlux(long dossierId)
        {
            SqlParameter[] parameters = new SqlParameter[1];

            StringBuilder selectQuery = new StringBuilder();
            selectQuery.Append("SELECT dic.tipdocument, ");
            selectQuery.Append("dic.numar, ");
            selectQuery.Append("dic.data, ");
            selectQuery.Append("dic.id_dosar, ");
            selectQuery.Append("dic.id_document, ");
            selectQuery.Append("dic.tip, ");
            selectQuery.Append("dic.numar_exemplare, ");
            selectQuery.Append("dic.inchis, ");
            selectQuery.Append("ISNULL(se_editeaza, 0) AS se_editeaza, ");
            selectQuery.Append("dic.id_parte, ");
            selectQuery.Append("flux.id_document_flux_extern, ");
            selectQuery.Append("flux.denumire, ");
            selectQuery.Append("flux.numar_adresa, ");
            selectQuery.Append("flux.institutie, ");
            selectQuery.Append("flux.data, ");
            selectQuery.Append("flux.data_confirmare, ");
            selectQuery.Append("flux.destination_date, ");
            selectQuery.Append("flux.data_adresa, ");
            selectQuery.Append("dic.SedintaID, ");
            selectQuery.Append("dic.numar_full, ");
            selectQuery.Append("dic.data_inchidere ");
            selectQuery.Append("FROM v_Document_Informatii_Complete dic WITH (NOLOCK) ");
            // The left outer join keeps documents with no flow entry, with NULL flow columns. A
            // document with several flow entries appears once per entry.
            selectQuery.Append("LEFT OUTER JOIN v_Document_Flux_Extern_Informatii_Complete flux ON flux.id_document = dic.id_document ");
            selectQuery.Append("WHERE id_dosar = @dossierId");

            parameters[0] = new SqlParameter("@dossierId", dossierId);

            return ExecuteDataSet(selectQuery.ToString(), parameters);
        }

        /// <summary>
        /// Loads a single document as an entity. An id with no matching row still returns a
        /// Document, in its default state rather than null, so callers cannot rely on a null check
        /// to detect absence.
        /// </summary>
        public Document GetDocumentById(long documentId)
        {
            try
            {
                SqlParameter[] parameters = new SqlParameter[1];

                // The order of these 29 columns is the ordinal contract for
                // CreateDocumentFromReader, from id_document at 0 to codECLI at 28. Inserting,
                // removing or reordering a column here shifts every later ordinal in the mapper.
                StringBuilder selectQuery = new StringBuilder();
                selectQuery.Append("SELECT v_Document.id_document, ");
                selectQuery.Append("id_dosar, ");
                selectQuery.Append("id_departament, ");
                selectQuery.Append("id_tipdocument, ");
                selectQuery.Append("id_parte, ");
                selectQuery.Append("id_cale_fisier, ");
                selectQuery.Append("id_personal_redactare, ");
                selectQuery.Append("numar, ");
                selectQuery.Append("numar_int, ");
                selectQuery.Append("numar_exemplare, ");
                selectQuery.Append("tip, ");
                selectQuery.Append("data, ");
                selectQuery.Append("data_redactare, ");
                selectQuery.Append("descriere, ");
                selectQuery.Append("inchis, ");
                selectQuery.Append("principal_penalty, ");
                selectQuery.Append("complementary_penalty, ");
                selectQuery.Append("ComunicareaHotarari, ");
                selectQuery.Append("ConfirmareaInceperii, ");
                selectQuery.Append("genereaza_dosar, ");
                selectQuery.Append("data_conceptei, ");
                selectQuery.Append("reasonForDelayedEditing, ");
                selectQuery.Append("IsDocumentTransferred, ");
                selectQuery.Append("v_N_TipDocument.se_editeaza, ");
                selectQuery.Append("SedintaID, ");
                selectQuery.Append("v_Document.numar_full, ");
                selectQuery.Append("RedactorID, ");                
                selectQuery.Append("id_sediu, codECLI ");
                selectQuery.Append("FROM v_Document ");
                selectQuery.Append("LEFT OUTER JOIN v_N_TipDocument ON v_Document.id_tipdocument = v_N_TipDocument.id ");
                selectQuery.Append("WHERE id_document = @documentId ");

                parameters[0] = new SqlParameter("@documentId", documentId);

                // The reader is opened here and closed once the row has been mapped, or when
                // there is none.
                SqlDataReader dr = SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, selectQuery.ToString(), parameters);
                // The new Document is the value returned when no row matches.
                Document doc = new Document();
                try
                {
                    // Only the first row is read; because id_document is the filter, more than one
                    // row would be ignored after the first.
                    if (dr.HasRows)
                    {
                        dr.Read();
                        doc = CreateDocumentFromReader(dr);
                    }
                }
                finally
                {
                    dr.Close();
                }
                return doc;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Looks up the session id for a document over all document types, by passing false for the
        /// closing-types filter.
        /// </summary>
        public long? GetDocumentSedintaID(long documentId)
        {
            try
            {
                return GetDocumentSedintaID(documentId, false);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the session (id_sedinta) linked to a document, or null when there is none. When
        /// closingDocumentTypesOnly is true, only documents whose type is in the set of
        /// dossier-closing types can match.
        /// </summary>
        public long? GetDocumentSedintaID(long documentId, bool closingDocumentTypesOnly)
        {
            try
            {
                long? sedintaId = null;

                SqlParameter[] parameters = new SqlParameter[1];

                StringBuilder selectQuery = new StringBuilder();
                selectQuery.Append("SELECT id_sedinta ");
                selectQuery.Append("FROM v_Sedinta_Dosar_Document_Informatii_Complete WITH (NOLOCK) ");
                selectQuery.Append("WHERE id_document = @documentId ");
                if (closingDocumentTypesOnly)
                {
                    // The closing types come from the database function
                    // fn_BL_GetDocumentTypesThatCloseADossier, the same source IsClosingDocument
                    // uses.
                    selectQuery.Append("AND id_tipdocument IN (SELECT id FROM dbo.fn_BL_GetDocumentTypesThatCloseADossier())");
                }

                parameters[0] = new SqlParameter("@documentId", documentId);

                // ExecuteScalar yields the first column of the first row. The as long? cast gives
                // null for no row, DBNull or any value that is not a boxed 64-bit integer. For
                // example, a boxed int 5 would also give null rather than 5.
                sedintaId = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, selectQuery.ToString(), parameters) as long?;

                return sedintaId;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Answers true only when the document's type is one of the dossier-closing types and the
        /// document is also linked to a session; a closing document with no session gives false.
        /// </summary>
        public bool IsClosingDocument(long documentId)
        {
            // Id 0 is answered as false at once, with no database call.
            if (documentId == 0)
            {
                return false;
            }

            try
            {
                bool isClosingDocument = false;
                bool dossierIsClosed = false;
                
                // The document row is fetched first to learn its type. An id with no row makes
                // Rows[0] throw, and the (int) cast requires id_tipdocument to come back as a
                // 32-bit integer.
                DataSet documentDS = GetByDocumentId(documentId);     
                int dosc = (int)documentDS.Tables[0].Rows[0]["id_tipdocument"];     

                // All closing types are loaded and compared in memory against the first column of
                // each row. For example, if the function returns types 5 and 9 and the document's
                // type is 9, the loop stops at the second row with isClosingDocument set.
                DataSet ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, "SELECT * FROM dbo.fn_BL_GetDocumentTypesThatCloseADossier()");
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    if ((int)row[0] == dosc)
                    {
                        isClosingDocument = true;

                        break;
                    }
                }
                if (isClosingDocument == true) //daca e documentul de inchidere, verificam daca are o sedinta atasata (pentru a marca dosarul ca fiind inchis)
                {

                    // The scalar is the document's own id if it has a row in
                    // v_Sedinta_Dosar_Document, or null when it has none.
                    object obj = SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, @"SELECT id_document FROM v_Sedinta_Dosar_Document WHERE id_document=@DocumentID",
                    new SqlParameter("DocumentID", documentId));

                    long closedbySession;
                    // The guard turns null, DBNull, unparsable and non-positive results into "no
                    // session". Only a positive parsed id marks the dossier as closed.
                    if (obj != DBNull.Value && obj != null && long.TryParse(obj.ToString(), out closedbySession) && closedbySession > 0)
                    {
                        dossierIsClosed = true;
                    }
                }

                // Both flags must hold; dossierIsClosed can only become true inside the
                // closing-type branch, so a non-closing type always returns false.
                return isClosingDocument && dossierIsClosed;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Tells whether any MailSending row references the given document.
        /// </summary>
        public bool IsHavingMail(long documentID)
        {                
            try
            {              
                StringBuilder strBld = new StringBuilder();
                // The id is written into the SQL text with AppendFormat instead of being passed as
                // a parameter. Because documentID is a long, only digits and an optional minus
                // sign can appear. The CASE WHEN EXISTS form always returns exactly one row
                // holding 1 or 0.
                strBld.AppendFormat("select case when exists(SELECT 1 FROM dbo.MailSending where id_document = {0}) then 1 else 0 end", documentID);

                // The scalar goes through ToString and then Convert.ToInt32, so the 1 or 0 result
                // becomes true or false whatever numeric type the driver returns.
                int result = Convert.ToInt32((ExecuteScalar(strBld.ToString(), null)).ToString());

                return result > 0;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion        
    }
}
