using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using System.Security.Cryptography;
using System.Text;

namespace ECRIS.Common {
    #region OptimizationCompletedEventHandler
    /// <summary> Represents the method that will handle the OptimizationCompleted events. </summary>
    /// <param name="sender">
    /// The source of the event. This is a QueryOptimizer object.
    /// </param>
    /// <param name="e">
    /// An OptimizationEventArgs object that contains event data.
    /// </param>
    public delegate void OptimizationCompletedEventHandler(object sender, OptimizationEventArgs e);
    #endregion
    #region OptimizationEventArgs
    /// <summary> Provides data for the OptimizationCompleted events. </summary>
    public class OptimizationEventArgs : EventArgs {
        /// <summary> Value indicating whether the procedure execution terminated successfully. </summary>
        private bool _optimized;

        /// <summary> Value indicating whether the procedure execution terminated successfully. </summary>
        public bool Optimized {
            get {
                return _optimized;
            }
            set {
                _optimized = value;
            }
        }
        
        /// <summary> Initializes a new instance of the OptimizationEventArgs class. </summary>
        /// <param name="optimized">
        /// Value indicating whether the procedure execution terminated successfully.
        /// </param>
        public OptimizationEventArgs(bool optimized) {
            _optimized = optimized;
        }
    }
    #endregion
    #region EcrisApplication
    /// <summary> Defines the possible values for an ECRIS application. </summary>
    public enum EcrisApplication {
        /// <summary> Courts predefined value. </summary>
        Courts = 0x0001,
        /// <summary> Prosecutors predefined value. </summary>
        Prosecutors = 0x0002
    }
    #endregion

    /// <summary>
    /// Represents the database query optimizer.
    /// </summary>
    public class QueryOptimizer {
        #region static
        /// <summary> The logger. </summary>
        private static readonly log4net.ILog log = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
        #endregion

        #region delegates

        /// <summary>
        /// The method that optimizes the database queries with parameters.
        /// </summary>
        /// <returns>true if all procedures, functions, and views from the database 
        /// have been sucessfully processed. false if there was any error.</returns>
        public delegate bool OptimizeCallback();
        #endregion
        #region events
        /// <summary> The event which occurs when the optimization process has just been completed. </summary>
        public event OptimizationCompletedEventHandler OptimizationCompleted;
        #endregion
        #region private variables
        /// <summary>
        /// The database connection string. 
        /// </summary>
        private string _connectionString;
        /// <summary>
        /// The application path. Base path for the optimized objects to be checked. 
        /// </summary>
        private string _applicationPath;
        /// <summary>
        /// ECRIS application enum value.
        /// </summary>
        private EcrisApplication _ecrisApplication;
        #endregion
        #region public properties
        /// <summary> The application path location. </summary>
        /// <value> The application path passed by the external application. </value>
        public string ApplicationPath {
            get {
                return _applicationPath;
            }
            set {
                _applicationPath = value;
            }
        }

        /// <summary> EcrisApplication enum value. </summary>
        /// <value> The value of EcrisApplication passed by the external application. </value>
        public EcrisApplication EcrisApplication {
            get {
                return _ecrisApplication;
            }
            set {
                _ecrisApplication = value;
            }
        }

        /// <summary> The connection string. </summary>
        /// <value> The connection string passed by the external application. </value>
        public string ConnectionString {
            get {
                return _connectionString;
            }
            set {
                _connectionString = value;
            }
        }
        #endregion
        #region public methods
        #region constructors
        /// <summary>
        /// Initializes a new instance of the QueryOptimizer class. 
        /// </summary>
        /// <param name="connectionString">
        /// The database connection string.
        /// </param>
        /// <param name="applicationPath">
        /// The application base path.
        /// </param>
        /// <param name="ecrisApplication">
        /// The EcrisApplication enum value.
        /// </param>
        public QueryOptimizer(string connectionString, string applicationPath, EcrisApplication ecrisApplication) {
            _connectionString = connectionString;
            _applicationPath = applicationPath;
            _ecrisApplication = ecrisApplication;
        }
        #endregion

        #region OptimizeAsync
        /// <summary> 
        /// Starts asynchronously the procedures, functions and views optimization process. 
        /// </summary>
        public void OptimizeAsync() {
            OptimizeCallback optimize = new OptimizeCallback(Optimize);            
            AsyncCallback getOptimizeResults = new AsyncCallback(GetOptimizeResultsOnCallback);

            // Optimize runs on a thread-pool thread, and the callback and the
            // OptimizationCompleted handlers run on that same thread, not the caller's.
            optimize.BeginInvoke(getOptimizeResults, null);
        }
        #endregion

        #region Optimize
        /// <summary> 
        /// Executes the procedures, functions and views optimization process. 
        /// </summary>
        /// <returns>true if all objects is valid. false if there any invalid objects .</returns>
        public bool Optimize() {
            // True until an object or the general signature fails, and false means the session has
            // been revoked.
            bool ret = true;
            SqlConnection sqlConnection = new SqlConnection(_connectionString);
            try {
                // signature calculator
                MD5CryptoServiceProvider md5Provider = new MD5CryptoServiceProvider();
                md5Provider.Initialize();

                SqlCommand getObjects = null;

                // make a query that gets the objects and the general signature
                string sqlQuery = "SELECT nume, tip, cheie FROM v_Obiecte WITH (NOLOCK) ORDER BY nume ASC;";
                // Courts and Prosecutors keep the general signature in different tables, and the
                // query appends a second result set for it.
                if(_ecrisApplication == EcrisApplication.Courts) {
                    sqlQuery += "SELECT valoare_str FROM v_Master_Config WITH (NOLOCK) WHERE nume_parametru='general_signature';";
                } else if(_ecrisApplication == EcrisApplication.Prosecutors) {
                    sqlQuery += "SELECT valoare_str FROM MasterConfig WITH (NOLOCK) WHERE nume_parametru='general_signature';";
                }

                getObjects = new SqlCommand(sqlQuery, sqlConnection);

                sqlConnection.Open();
                SqlDataReader drObjects = getObjects.ExecuteReader();

                // create a new connection that gets the stored procedures definitions
                SqlConnection sqlConnectionMD5 = null;
                sqlConnectionMD5 = new SqlConnection(_connectionString);

                StringBuilder sb = new StringBuilder();

                // create a new connection for the general signature calculation
                SqlConnection sqlConnectionGsc = new SqlConnection(_connectionString);
                sqlConnectionGsc.Open();
                
                // go through the list of objects
                while(drObjects.Read() && ret != false) {
                    String objName = drObjects.GetValue(0).ToString();
                    // Upper-cased so both "a" and "A" select the file branch. Every other type is
                    // read as database object text.
                    String objType = drObjects.GetValue(1).ToString().ToUpper();
                    String checkSum = drObjects.GetValue(2).ToString();

                    String objMD5 = String.Empty;

                    if(objType == "A") {
                        if(File.Exists(Path.Combine(_applicationPath, objName))) {
                            using(FileStream fs = new FileStream(Path.Combine(_applicationPath, objName), FileMode.Open, FileAccess.Read)) {
                                objMD5 = MD5ToString(md5Provider.ComputeHash(fs));
                            }
                        }
                    } else {
                        // get the SQL command text for checking valid signatures
                        StringBuilder objText = new StringBuilder();
                        SqlCommand spHelpText = new SqlCommand("sp_helptext", sqlConnectionMD5);
                        spHelpText.CommandType = CommandType.StoredProcedure;
                        spHelpText.Parameters.Add("@objname", SqlDbType.NVarChar, 776, "objname");
                        spHelpText.Parameters["@objname"].Value = objName;

                        // Opened per object on a second connection because drObjects keeps
                        // sqlConnection busy until it is closed. A connection with an open reader
                        // cannot run another command unless multiple active result sets are
                        // enabled.
                        sqlConnectionMD5.Open();
                        using(SqlDataReader objTextDr = spHelpText.ExecuteReader()) {
                            while(objTextDr.Read()) {
                                // The definition arrives as several rows that are joined in order.
                                // Any whitespace or line-break change in the stored object changes
                                // its hash.
                                objText.Append(objTextDr["Text"]);
                            }
                        }
                        sqlConnectionMD5.Close();

                        // Encoding.Default is the machine's ANSI code page, so the hash of
                        // non-ASCII definition text depends on the server running this check.
                        objMD5 = MD5ToString(md5Provider.ComputeHash(Encoding.Default.GetBytes(objText.ToString())));
                    }

                    // add the signatures to the general signature
                    sb.AppendFormat("{0}{1}", objName, objMD5);

                    // check the optimization status
                    if(objMD5.Length == 0 || checkSum != objMD5) {
                        log.ErrorFormat("Invalid object: {0}", objName);
                        ret = false;
                        break;
                    }
                }

                if(ret) {
                    // ComputeHash hashes only the bytes given in each call, so reusing md5Provider
                    // across objects does not mix their hashes.
                    byte[] generalSignatureBytes = md5Provider.ComputeHash(Encoding.Default.GetBytes(sb.ToString()));
                    // Moves to the second SELECT, the general signature. If _ecrisApplication is
                    // neither value, no second SELECT is added and signatureOnDb stays empty.
                    drObjects.NextResult();
                    String signatureOnDb = String.Empty;

                    // A missing row or NULL value leaves signatureOnDb empty, which can never
                    // equal a 32-character hash.
                    if(drObjects.Read() && !drObjects.IsDBNull(0)) {
                        signatureOnDb = drObjects.GetString(0);
                    }
                    drObjects.Close();

                    if(signatureOnDb != MD5ToString(generalSignatureBytes)) {
                        ret = false;
                        log.Error("Invalid general signature");
                    }
                }

                sqlConnectionGsc.Close();

                getObjects.Dispose();

                // Runs on any mismatch. An exception thrown by DeleteSession propagates out of
                // Optimize.
                if(!ret) {
                    DeleteSession();
                }
            } catch(SqlException sEx) {
                log.Error("Method:Optimize() SQL Error", sEx);
                // Rethrown after logging. Under OptimizeAsync the exception surfaces in EndInvoke,
                // where it is logged and OptimizationCompleted is not raised.
                throw;
            } catch(Exception ex) {
                log.Fatal("Method:Optimize() Error", ex);
                throw;
            } finally {
                if(sqlConnection != null && sqlConnection.State != ConnectionState.Closed) {
                    sqlConnection.Close();
                    sqlConnection.Dispose();
                }
            }
            return ret;
        }
        #endregion
        #endregion
        #region protected methods
        #region GetOptimizeResultsOnCallback
        /// <summary>
        /// Handles the end of the OptimizeAsync asynchronous operation.
        /// </summary>
        /// <param name="ar">The async result.</param>
        protected void GetOptimizeResultsOnCallback(IAsyncResult ar) {
            // The cast holds because the IAsyncResult passed here comes from the delegate's
            // BeginInvoke, which always supplies an AsyncResult.
            OptimizeCallback optimize = (OptimizeCallback)((System.Runtime.Remoting.Messaging.AsyncResult)ar).AsyncDelegate;

            try {
                // EndInvoke must be called to get the result and to surface any exception thrown
                // by Optimize.
                bool ret = optimize.EndInvoke(ar);
                OnOptimizationCompleted(new OptimizationEventArgs(ret));
            } catch(Exception ex) {
                log.Error("Method:GetOptimizeResultsOnCallback() Error", ex);
            }
        }
        #endregion
        #region OnOptimizationCompleted
        /// <summary> Raises the OptimizationCompleted event. </summary>
        protected virtual void OnOptimizationCompleted(OptimizationEventArgs e) {
            if(OptimizationCompleted != null)
                OptimizationCompleted(this, e);
        }
        #endregion
        #endregion
        #region private methods
        #region DeleteSession
        /// <summary>
        /// Delete the currents session.
        /// </summary>
        private void DeleteSession() {
            SqlConnection sqlConnection = new SqlConnection(_connectionString);
            // Takes no parameters. It is called only when a signature check fails and revokes the
            // current authorization.
            SqlCommand sqlCommand = new SqlCommand("Interventii_Neautorizare", sqlConnection);
            sqlCommand.CommandType = CommandType.StoredProcedure;
            try {
                sqlConnection.Open();
                sqlCommand.ExecuteNonQuery();
            } catch(SqlException sEx) {
                log.Error("Method:DeleteSession() SQL Error", sEx);
                throw;
            }finally {
                if(sqlConnection != null && sqlConnection.State != ConnectionState.Closed) {
                    sqlConnection.Close();
                    sqlConnection.Dispose();
                }
            }
        }
        #endregion
        #region MD5ToString
        /// <summary>
        /// Uppercase hex with no separators. For example, bytes 0x0A, 0xFF become "0A-FF" and then
        /// "0AFF", and an MD5 hash always gives 32 characters.
        /// </summary>
        private static String MD5ToString(byte[] md5) {
            return BitConverter.ToString(md5).Replace("-", String.Empty);
        }
        #endregion
        #endregion
    }
}
