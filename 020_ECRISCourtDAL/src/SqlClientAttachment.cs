/*
 * Reads, inserts and deletes file attachments that belong to documents. Get builds an
 * optional-filter query over v_Attachment and returns the stored file content with the metadata.
 * Inserts and deletes go through the InsertAttachment and DeleteAttachment stored procedures. One
 * Insert overload opens its own connection; the other runs inside a transaction the caller
 * supplies.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using System.Text;


namespace ECRIS.Court.DAL
{
    public class SqlClientAttachment : SqlClientBase
    {
        /// <summary>
        /// Either id, both or neither may be given. With neither, every attachment is returned,
        /// including the AttachmentContent column for each row.
        /// </summary>
        public DataSet Get(long? attacmentId, long? documentId)
        {
            try
            {
                StringBuilder sqlText = new StringBuilder();
                // Slot 0 holds the attachment filter and slot 1 the document filter. A slot whose
                // filter is absent stays null, and SqlHelper skips null entries.
                SqlParameter[] prmtr = new SqlParameter[2];
                sqlText.Append("SELECT AttachmentId, ");
                sqlText.Append("DocumentId, ");
                sqlText.Append("AttachmentName, ");
                sqlText.Append("MimeType, ");
                sqlText.Append("AttachmentSize, ");
                sqlText.Append("AttachmentContent, ");
                sqlText.Append("Description, ");
                sqlText.Append("DateCreated, ");
                sqlText.Append("Extension ");
                sqlText.Append("FROM v_Attachment ");
                // The always-true condition lets each optional filter be appended starting with
                // AND.
                sqlText.Append("WHERE 1=1 ");
                if (attacmentId.HasValue)
                {
                    sqlText.Append("AND AttachmentId = @attachmentId ");
                    prmtr[0] = new SqlParameter("@attachmentId", attacmentId.Value);
                }
                if (documentId.HasValue)
                {
                    sqlText.Append("AND DocumentId = @documentId ");
                    prmtr[1] = new SqlParameter("@documentId", documentId.Value);
                }
                return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlText.ToString(), prmtr);
            }
            catch (Exception)
            {

                throw;
            }
        }

        /// <summary>
        /// AttachmentSize is taken from the caller as given, not computed from attachmentContent,
        /// so the two can disagree if the caller passes mismatched values.
        /// </summary>
        public void Insert(long documentId, string attachmentName, string extension, string mimeType, long attachmentSize, byte[] attachmentContent, string description)
        {
            try
            {
                SqlParameter[] sqlParams = new SqlParameter[7];
                sqlParams[0] = new SqlParameter("@AttachmentName", attachmentName);
                sqlParams[1] = new SqlParameter("@Extension", extension);
                sqlParams[2] = new SqlParameter("@MimeType", mimeType);
                sqlParams[3] = new SqlParameter("@AttachmentSize", attachmentSize);
                sqlParams[4] = new SqlParameter("@AttachmentContent", attachmentContent);
                sqlParams[5] = new SqlParameter("@Description", description);
                sqlParams[6] = new SqlParameter("@DocumentId", documentId);

                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "InsertAttachment", sqlParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Runs on the connection that owns tran, so the insert commits or rolls back with the
        /// caller's other work. The caller opens, commits and disposes the transaction.
        /// </summary>
        public void Insert(SqlTransaction tran, long documentId, string attachmentName, string extension, string mimeType, long attachmentSize, byte[] attachmentContent, string description)
        {
            try
            {
                SqlParameter[] sqlParams = new SqlParameter[7];
                sqlParams[0] = new SqlParameter("@AttachmentName", attachmentName);
                sqlParams[1] = new SqlParameter("@Extension", extension);
                sqlParams[2] = new SqlParameter("@MimeType", mimeType);
                sqlParams[3] = new SqlParameter("@AttachmentSize", attachmentSize);
                sqlParams[4] = new SqlParameter("@AttachmentContent", attachmentContent);
                sqlParams[5] = new SqlParameter("@Description", description);
                sqlParams[6] = new SqlParameter("@DocumentId", documentId);

                SqlHelper.ExecuteNonQuery(tran, CommandType.StoredProcedure, "InsertAttachment", sqlParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The procedure receives only the attachment id.
        /// </summary>
        public void Delete(long attachmentId)
        {
            try
            {
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "DeleteAttachment", new SqlParameter("@AttachmentId", attachmentId));
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
