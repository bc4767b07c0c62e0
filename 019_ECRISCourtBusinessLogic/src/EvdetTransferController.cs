/*
 * Stores and reads records about sending penal executions to and from evdet. It talks to SQL
 * Server directly through SqlHelper, with no DAL class in between. Create passes 17 typed values
 * to a stored procedure and turns each null nullable argument into SQL NULL. The lookup reads a
 * fixed set of columns from a view and filters them by ID. Both members are static and share only
 * the configured connection string.
 */
using System;
using System.Data;
using System.Configuration;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;

using ECRIS.Court.Entities;

namespace ECRIS.Court.BusinessLogic
{
    public class EvdetTransferController
    {
         static string ConnectionString
        {
            // Read from configuration on each access. If no entry is named "ConnectionString", the
            // indexer returns null and this getter throws a NullReferenceException.
            get { return ConfigurationManager.ConnectionStrings["ConnectionString"].ConnectionString; }
        }

         /// <summary>
         /// Deliberately has no WHERE clause. GetExecutionPenalEvdetTransferById appends one, so
         /// the text must keep ending with the FROM clause.
         /// </summary>
         private static readonly string sqlSelect =
                        // Executions_Penal_Evdet_Transfer
                        "SELECT ID,s_Initiated_from_evdet,s_Initiated_date,s_Initiated_from_evdet_Date_Reply,s_PedingAnswer," +
                        "s_dest_institution_id,v_evdet_Record_ID,v_ConfirmingTheReception_Received,v_ConfirmingTheReception_Received_Date," +
                        "v_WarrantIsEnforced_Received,v_WarrantIsEnforced_Received_Date,v_PersonReleased_Received,v_PersonReleased_Received_Date," +
                        "v_document_id,s_NotificationStatus,s_CourtsUserID,s_Action_was_send" +
                        " FROM v_Executions_Penal_Evdet_Transfer";

        #region Metode publice

        /// <summary>
        /// Adaugă informaţiile de transfer a dosarului penal in baza de date
        /// </summary>
        public static void CreateExecutionPenalEvdetTransfer(
            long executionId,
            int notificationStatus, 
            bool initiatedFromEvdet, 
            DateTime initiationDate, 
            DateTime? initiatedFromEvdetDateReply, 
            bool pendingAnswer, 
            int destInstitutionId,
            int? evdetRecordId,
            bool receptionConfirmed, 
            DateTime? receptionConfirmationDate,
            bool warrantEnforcementReceived, 
            DateTime? warrantEnforcementReceptionDate, 
            bool personReleaseReceived,
            DateTime? personReleaseReceptionDate, 
            long? documentId, 
            int? courtsUserID,
            bool actionWasSent)            
        {
            // The array size must equal the number of parameters filled below, 17. An unfilled
            // slot would pass a null entry to SqlHelper.
            SqlParameter[] prm = new SqlParameter[17];

            prm[0] = new SqlParameter("@ExecutionID", executionId);
            prm[0].DbType = DbType.Int64;
            // The value named notificationStatus is sent under the procedure parameter
            // @TransferStatus.
            prm[1] = new SqlParameter("@TransferStatus", notificationStatus);
            prm[1].DbType = DbType.Int32;
            prm[2] = new SqlParameter("@InitiatedFromEvdet", initiatedFromEvdet);
            prm[2].DbType = DbType.Boolean;
            prm[3] = new SqlParameter("@InitiationDate", initiationDate);
            prm[3].DbType = DbType.DateTime;
            // A null date becomes DBNull.Value, so SQL NULL is sent. The cast to object gives both
            // sides of ?? a common type. DbType is set explicitly because it cannot be inferred
            // from DBNull.
            prm[4] = new SqlParameter("@InitiatedFromEvdetDateReply", initiatedFromEvdetDateReply ?? (object)DBNull.Value);
            prm[4].DbType = DbType.DateTime;
            prm[5] = new SqlParameter("@PendingAnswer", pendingAnswer);
            prm[5].DbType = DbType.Boolean;
            prm[6] = new SqlParameter("@DestInstitutionId", destInstitutionId);
            prm[6].DbType = DbType.Int32;

            prm[7] = new SqlParameter("@EvdetRecordId", evdetRecordId ?? (object)DBNull.Value);
            prm[7].DbType = DbType.Int32;
            prm[8] = new SqlParameter("@ReceptionConfirmed", receptionConfirmed);
            prm[8].DbType = DbType.Boolean;
            prm[9] = new SqlParameter("@ReceptionConfirmationDate", receptionConfirmationDate ?? (object)DBNull.Value);
            prm[9].DbType = DbType.DateTime;
            prm[10] = new SqlParameter("@WarrantEnforcementReceived", warrantEnforcementReceived);
            prm[10].DbType = DbType.Boolean;
            prm[11] = new SqlParameter("@WarrantEnforcementReceptionDate", warrantEnforcementReceptionDate ?? (object)DBNull.Value);
            prm[11].DbType = DbType.DateTime;
            prm[12] = new SqlParameter("@PersonReleaseReceived", personReleaseReceived);
            prm[12].DbType = DbType.Boolean;
            prm[13] = new SqlParameter("@PersonReleaseReceptionDate", personReleaseReceptionDate ?? (object)DBNull.Value);
            prm[13].DbType = DbType.DateTime;
            prm[14] = new SqlParameter("@DocumentId", documentId ?? (object)DBNull.Value);
            prm[14].DbType = DbType.Int64;

            prm[15] = new SqlParameter("@CourtsUserID", courtsUserID ?? (object)DBNull.Value);
            prm[15].DbType = DbType.Int32;

            prm[16] = new SqlParameter("@ActionWasSent", actionWasSent);
            prm[16].DbType = DbType.Boolean;
            
            // The affected-row count that ExecuteNonQuery returns is discarded. Errors raised by
            // the procedure surface as a SqlException to the caller.
            SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, "sp_ExecutionPenalEvdetTransfer_Create", prm);
        }

        public static DataSet GetExecutionPenalEvdetTransferById(long executionID)
        {
            // The numeric ID is appended as text to the query. If no row matches, the first table
            // of the returned DataSet is empty rather than null.
            DataSet dataSetNSJ = SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlSelect + " WHERE ID=" + executionID);

            return dataSetNSJ;
        }

        #endregion

    }
}
