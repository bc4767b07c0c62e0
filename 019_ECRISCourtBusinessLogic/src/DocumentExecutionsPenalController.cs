/*
 * Reads the link between a document and a penal execution. Rows come from
 * SqlClientDocumentExecutionsPenal, either as a raw DataSet or mapped into a single
 * DocumentExecutionsPenal entity. Both readers query by document id and keep no state.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.BusinessLogic
{
    public class DocumentExecutionsPenalController
    {
        /// <summary>
        /// Maps the three id columns. A null in any of them makes Convert.ToInt64 throw.
        /// </summary>
        private DocumentExecutionsPenal CreateDocumentExecutionsPenalFromRow(DataRow drow)
        {
            DocumentExecutionsPenal documentExecutionsPenal = new DocumentExecutionsPenal()
            {
                Id = Convert.ToInt64(drow["id"]),
                Id_execution = Convert.ToInt64(drow["id_execution"]),
                Id_document = Convert.ToInt64(drow["id_document"])
            };
           
            return documentExecutionsPenal;
        }

        public DataSet GetDatasetByDocumentID(long documentID)
        {

            try
            {
                SqlClientDocumentExecutionsPenal sqlClientDocumentExecutionsPenal = new SqlClientDocumentExecutionsPenal();

                return sqlClientDocumentExecutionsPenal.GetByDocumentID(documentID);
                
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Only the first row is mapped, even when the query returns several. With no rows the
        /// method returns null, so callers must check before use.
        /// </summary>
        public DocumentExecutionsPenal GetByDocumentID(long documentID)
        {

            try
            {
                DocumentExecutionsPenal documentExecutionsPenal = null;

                SqlClientDocumentExecutionsPenal sqlClientDocumentExecutionsPenal = new SqlClientDocumentExecutionsPenal();
                DataSet ds = new DataSet();
                ds = sqlClientDocumentExecutionsPenal.GetByDocumentID(documentID);
                if (ds.Tables[0].Rows.Count > 0)
                {
                    documentExecutionsPenal = CreateDocumentExecutionsPenalFromRow(ds.Tables[0].Rows[0]);
                }

                return documentExecutionsPenal;
            }
            catch (Exception)
            {
                throw;
            }
        }

    }
}
