/*
 * Turns attachment requests into calls on SqlClientAttachment, creating a new data-access object
 * per call. Lookups by document return the raw DataSet, while a lookup by attachment id maps the
 * first returned row to an Attachment through CreateAttachmentFromRow. Inserts and deletes pass
 * the entity's fields straight through, and one Insert overload runs inside the caller's
 * SqlTransaction so the row commits or rolls back with the caller's other statements. Every catch
 * block rethrows with throw;, so callers see the original exception.
 */
using System;
using System.Linq;
using ECRIS.Court.Entities;
using ECRIS.Court.DAL;
using System.Data;


namespace ECRIS.Court.BusinessLogic
{
     public class AttachmentController
    {       


          private Attachment CreateAttachmentFromRow(DataRow drow)
          {
              Attachment attach = new Attachment();

              attach.AttachmentId = Convert.ToInt64(drow["AttachmentId"]);
              attach.DocumentId = Convert.ToInt64(drow["DocumentId"]);
              attach.AttachmentName = drow["AttachmentName"].ToString();
              attach.MimeType = drow["MimeType"].ToString();
              attach.AttachmentSize = Convert.ToInt64(drow["AttachmentSize"]);
              // The content column must hold bytes: a DBNull value fails this direct cast with
              // InvalidCastException, whereas the string columns around it turn DBNull into an
              // empty string through ToString.
              attach.AttachmentContent = (byte[]) drow["AttachmentContent"];
              attach.DateCreated = Convert.ToDateTime(drow["DateCreated"]);
              attach.Description = drow["Description"].ToString();
              attach.Extension = drow["Extension"].ToString();

              return attach;
          }
                  

        /// <summary>
        /// Gets the attachments associated whith the document with id document
        /// </summary>
        /// <param name="id_documente">Document Id</param>
        /// <returns>A DataSet containing the attachments associated with a document</returns>
        public DataSet GetAttachments(long id_documente)
        {
            try
            {
                SqlClientAttachment sca = new SqlClientAttachment();                
                // The attachment id is passed as null, so the query is filtered by document only.
                return sca.Get(null,id_documente);
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Gets the attachment object from the database
        /// </summary>
        /// <param name="attachmentId">ID of the attachment</param>
        /// <returns>Attachment object</returns>
        public Attachment GetAttachmentObject(long attachmentId)
        {
            try
            {
                SqlClientAttachment sca = new SqlClientAttachment();
                DataSet ds = sca.Get(attachmentId, null);

                Attachment attachment = null;

                // Only the first row is mapped; when no row matches, the method returns null
                // rather than throwing.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    attachment = CreateAttachmentFromRow(ds.Tables[0].Rows[0]);
                }
                return attachment;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        public void Insert(Attachment attacment)
        {
             try
            {
                SqlClientAttachment sca = new SqlClientAttachment();
                // AttachmentId and DateCreated are not sent, so whatever values the entity holds
                // for them play no part in the insert.
                sca.Insert(attacment.DocumentId, attacment.AttachmentName, attacment.Extension, attacment.MimeType, attacment.AttachmentSize, attacment.AttachmentContent,attacment.Description);
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Same insert as the overload above, but run in the given transaction; the caller owns it
        /// and must commit or roll it back.
        /// </summary>
        public void Insert(System.Data.SqlClient.SqlTransaction tran, Attachment attacment)
        {
            try
            {
                SqlClientAttachment sca = new SqlClientAttachment();
                sca.Insert(tran, attacment.DocumentId, attacment.AttachmentName, attacment.Extension, attacment.MimeType, 
                    attacment.AttachmentSize, attacment.AttachmentContent, attacment.Description);
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        public void Delete(Attachment attachment)
        {
             try
            {
                SqlClientAttachment sca = new SqlClientAttachment();
                // Only AttachmentId is used; the entity's other fields play no part in the delete.
                sca.Delete(attachment.AttachmentId);
            }
            catch (Exception ex)
            {
              throw;
            }
        }      
    }
}
