/*
 * Reads links between penal executions and documents from the v_Document_Executions_Penal view and
 * returns id, id_execution and id_document as a DataSet. GetByDocumentID is a shortcut into Get,
 * which adds one filter clause per supplied key and runs the text through the base class.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.DAL
{
    public class SqlClientDocumentExecutionsPenal : SqlClientBase
    {
        /// <summary>
        /// Passing null for the execution leaves only the document filter, so every execution link
        /// of the document comes back.
        /// </summary>
        public DataSet GetByDocumentID(long documentID)
        {
            try
            {
                return Get(null, documentID);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet Get(long? executionID, long? documentID)
        {
            try
            {
                // Next free parameter slot: Get(null, 5) puts @documentID in slot 0, Get(3, 5)
                // puts it in slot 1, and unused slots stay null.
                short index = 0;
                StringBuilder strSQL = new StringBuilder();
                SqlParameter[] oParam = new SqlParameter[2];

                strSQL.Append("SELECT id,id_execution, id_document ");
                strSQL.Append("FROM v_Document_Executions_Penal ");
                strSQL.Append("WHERE 1=1 ");

                if (executionID.HasValue)
                {
                    strSQL.Append("AND id_execution = @executionID ");
                    oParam[index] = new SqlParameter("@executionID", executionID.Value);
                    index++;
                }

                if (documentID.HasValue)
                {
                    strSQL.Append("AND id_document = @documentID ");
                    oParam[index] = new SqlParameter("@documentID", documentID.Value);
                }


                return this.ExecuteDataSet(strSQL.ToString(), oParam);
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
