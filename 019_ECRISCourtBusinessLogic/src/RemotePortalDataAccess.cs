/*
 * Serves remote portal requests by unpacking fields from the first row of the first table of an
 * incoming DataSet. Each public method turns those fields into typed values and calls a private
 * overload that runs a stored procedure through SqlHelper with typed parameters, then returns the
 * resulting DataSet. A null input, an input with no tables or an input with no first row returns
 * an empty DataSet without touching the database. The connection string is read from configuration
 * on every call.
 */
using System;
using System.Configuration;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.BusinessLogic
{
    public class RemotePortalDataAccess
    {
        private static string ConnectionString
        {
            get
            {
                // The value is read from configuration on each access. A missing
                // "ConnectionString" entry makes the indexer return null, and reading
                // ConnectionString from it then throws NullReferenceException.
                return ConfigurationManager.ConnectionStrings["ConnectionString"].ConnectionString;
            }
        }

        /// <summary>
        /// DoRemoteLogin
        /// </summary>
        public static DataSet DoRemoteLogin(DataSet dsData)
        {
            string username = null;
            string password = null;

            if (dsData == null || dsData.Tables.Count == 0 || dsData.Tables[0].Rows.Count == 0)
            {
                return new DataSet();
            }

            // Both columns must exist and hold strings. A DBNull value makes the cast throw before
            // the empty check below is reached.
            username = (string)dsData.Tables[0].Rows[0]["Username"];
            password = (string)dsData.Tables[0].Rows[0]["Password"];

            // An empty username or password returns an empty DataSet instead of calling the
            // procedure.
            if (string.IsNullOrEmpty(username) || string.IsNullOrEmpty(password))
            {
                return new DataSet();
            }

            return DoRemoteLogin(username, password);        

        }
        private static DataSet DoRemoteLogin(string username, string password)
        {
            // Credentials are sent as typed parameters rather than concatenated into SQL text.
            SqlParameter usernameParameter = new SqlParameter("@Username", username);
            usernameParameter.DbType = DbType.String;
            SqlParameter passwordParameter = new SqlParameter("@Password", password);
            passwordParameter.DbType = DbType.String;

            DataSet ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.StoredProcedure, "sp_PortalLogin", new SqlParameter[] {usernameParameter, passwordParameter});

            return ds;
        }

        /// <summary>
        /// DoDocumentSearch
        /// </summary>
        public static DataSet DoDocumentSearch(DataSet dsData)
        {
            int? stageId = null;
            int? lawFieldId = null;
            int? primaryObjectId = null;
            string keywords = null;
            string dossierNumber = null;
            string documentNumber = null;
            DateTime? dateFrom = null;
            DateTime? dateTo = null;

            if (dsData == null || dsData.Tables.Count == 0 || dsData.Tables[0].Rows.Count == 0)
            {
                return new DataSet();
            }

            // Optional filters stay null when the column holds DBNull and reach the procedure as
            // SQL NULL.
            if (!dsData.Tables[0].Rows[0].IsNull("stageId"))
            {
                stageId = (int)dsData.Tables[0].Rows[0]["stageId"];
            }

            if (!dsData.Tables[0].Rows[0].IsNull("lawFieldId"))
            {
                lawFieldId = (int)dsData.Tables[0].Rows[0]["lawFieldId"];
            }

            if (!dsData.Tables[0].Rows[0].IsNull("primaryObjectId"))
            {
                primaryObjectId = (int)dsData.Tables[0].Rows[0]["primaryObjectId"];
            }

            // The paging and ordering fields are required. Each cast unboxes directly, so a DBNull
            // value or a different boxed type, such as a long in pageNumber, throws
            // InvalidCastException.
            int pageNumber = (int)dsData.Tables[0].Rows[0]["pageNumber"];
            int pageSize = (int)dsData.Tables[0].Rows[0]["pageSize"];
            string orderColumn = (string)dsData.Tables[0].Rows[0]["orderColumn"];
            bool ascOrder = (bool)dsData.Tables[0].Rows[0]["ascOrder"];

            if (!dsData.Tables[0].Rows[0].IsNull("Keywords"))
            {
                keywords = (string)dsData.Tables[0].Rows[0]["Keywords"];
            }

            if (!dsData.Tables[0].Rows[0].IsNull("DossierNumber"))
            {
                dossierNumber = (string)dsData.Tables[0].Rows[0]["DossierNumber"];
            }

            if (!dsData.Tables[0].Rows[0].IsNull("documentNumber"))
            {
                documentNumber = (string)dsData.Tables[0].Rows[0]["documentNumber"];
            }

            if (!dsData.Tables[0].Rows[0].IsNull("DateFrom"))
            {
                dateFrom = (DateTime)dsData.Tables[0].Rows[0]["DateFrom"];
            }

            if (!dsData.Tables[0].Rows[0].IsNull("DateTo"))
            {
                dateTo = (DateTime)dsData.Tables[0].Rows[0]["DateTo"];
            }

            return DoDocumentSearch(stageId, lawFieldId, primaryObjectId, keywords, dossierNumber,
                documentNumber, dateFrom, dateTo, pageNumber, pageSize, orderColumn, ascOrder);

        }

        private static DataSet DoDocumentSearch(int? stageId, int? lawFieldId, int? primaryObjectId, string keywords, string dossierNumber,
            string documentNumber, DateTime? dateFrom, DateTime? dateTo, int pageNumber, int pageSize, string orderColumn, bool ascOrder)
        {            
            // Each null optional value is replaced with DBNull.Value so that the procedure
            // receives an explicit SQL NULL.
            SqlParameter dossierNumberParameter = new SqlParameter("@DossierNumber", dossierNumber ?? (object)System.DBNull.Value);
            dossierNumberParameter.DbType = DbType.String;
            SqlParameter stageIdParameter = new SqlParameter("@stageId", stageId ?? (object)System.DBNull.Value);
            stageIdParameter.DbType = DbType.Int32;
            SqlParameter lawFieldIdParameter = new SqlParameter("@lawFieldId", lawFieldId ?? (object)System.DBNull.Value);
            lawFieldIdParameter.DbType = DbType.Int32;
            SqlParameter primaryObjectIdParameter = new SqlParameter("@primaryObjectId", primaryObjectId ?? (object)System.DBNull.Value);
            primaryObjectIdParameter.DbType = DbType.Int32;
            // Keywords are passed as is, without the DBNull substitution used for the other
            // optional values.
            SqlParameter keywordsParameter = new SqlParameter("@keywords", keywords);
            keywordsParameter.DbType = DbType.String;
            SqlParameter documentNumberParameter = new SqlParameter("@DocumentNumber", documentNumber ?? (object)System.DBNull.Value);
            documentNumberParameter.DbType = DbType.String;
            SqlParameter dateFromParameter = new SqlParameter("@DateFrom", dateFrom ?? (object)System.DBNull.Value);
            dateFromParameter.DbType = DbType.DateTime;
            SqlParameter dateToParameter = new SqlParameter("@DateTo", dateTo ?? (object)System.DBNull.Value);
            dateToParameter.DbType = DbType.DateTime;
            SqlParameter pageNumberParameter = new SqlParameter("@pageNumber", pageNumber);
            pageNumberParameter.DbType = DbType.Int32;
            SqlParameter pageSizeParameter = new SqlParameter("@pageSize", pageSize);
            pageSizeParameter.DbType = DbType.Int32;
            SqlParameter orderColumnParameter = new SqlParameter("@orderColumn", orderColumn);
            orderColumnParameter.DbType = DbType.String;
            SqlParameter ascOrderParameter = new SqlParameter("@ascOrder", ascOrder);
            ascOrderParameter.DbType = DbType.Boolean;
                       

            // Parameters are passed as one array in the same order as the private overload's
            // arguments.
            DataSet ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.StoredProcedure, "sp_DocumentSearch", 
                new SqlParameter[] {dossierNumberParameter, stageIdParameter, lawFieldIdParameter, primaryObjectIdParameter, 
                    keywordsParameter, documentNumberParameter, dateFromParameter, dateToParameter, 
                    pageNumberParameter, pageSizeParameter, orderColumnParameter, ascOrderParameter});            

            return ds;
        }

        /// <summary>
        /// DoDocumentRetrieval
        /// </summary>
        public static DataSet DoDocumentRetrieval(DataSet dsData)
        {
            if (dsData == null || dsData.Tables.Count == 0 || dsData.Tables[0].Rows.Count == 0)
            {
                return new DataSet();
            }

            // The direct unbox requires the column to hold an Int64. An Int32 or DBNull value
            // throws InvalidCastException.
            long documentID = (long)dsData.Tables[0].Rows[0]["DocumentID"];

            return DoDocumentRetrieval(documentID);    
        }

        private static DataSet DoDocumentRetrieval(long documentID)
        {
            SqlParameter documentIDParameter = new SqlParameter("@DocumentID", documentID);
            // The id is sent as a typed Int64 parameter to the retrieval procedure, and the
            // procedure's DataSet is returned unchanged.
            documentIDParameter.DbType = DbType.Int64;

            DataSet ds = SqlHelper.ExecuteDataset(ConnectionString, CommandType.StoredProcedure, "sp_DocumentRetrieval", new SqlParameter[] {documentIDParameter});

            return ds;
        }
    }
}
