using System;
using System.Collections.Generic;

namespace ECRIS.Court.DAL
{
    using System.Configuration;
    using System.Data;
    using System.Data.SqlClient;
    using Microsoft.ApplicationBlocks.Data;

    /// <summary>
    /// Base for data access classes. It holds the connection string, a lazily created connection
    /// and one shared return-value parameter that every stored procedure call appends.
    /// </summary>
    public class SqlClientBase
    {
        /// <summary>
        /// Connection string to be set by the inheriting class
        /// </summary>
        protected string _connectionString;

        /// <summary>
        /// Connection to be used by the inheriting class
        /// </summary>
        SqlConnection _connection;

        /// <summary>
        /// @ReturnValue parameter
        /// </summary>
        SqlParameter _returnValue;

        /// <summary>
        /// Read-only connection string accessor
        /// </summary>
        protected string ConnectionString
        {
            // The base constructor fills this from the "ConnectionString" entry. A derived
            // constructor may then overwrite it, because it runs after the base one.
            get { return _connectionString; }
        }

        /// <summary>
        /// Read-only connection accessor, created on first use
        /// </summary>
        protected SqlConnection Connection
        {
            get
            {
                // The connection is only created here, never opened.
                if (_connection == null)
                    _connection = new SqlConnection(_connectionString);
                return _connection;
            }
        }

        /// <summary>
        /// Read-only accessor for @ReturnValue parameter
        /// </summary>
        protected SqlParameter ParamReturnValue
        {
            get { return _returnValue; }
        }

        /// <summary>
        /// Read-only accessor for @ReturnValue value
        /// </summary>
        protected int ReturnValue
        {
            // Only meaningful after a procedure call has completed. Until then Value is null and
            // the cast throws.
            get { return (int)_returnValue.Value; }
        }

        /// <summary>
        /// Initializes the connection string and @ReturnValue parameter
        /// </summary>
        protected SqlClientBase()
        {
            // Initializes the connection string
            _connectionString = ConfigurationManager.ConnectionStrings["ConnectionString"].ConnectionString;

            // Initializes the @ReturnParameter variable used to trace error codes
            _returnValue = new SqlParameter();
            // ReturnValue direction makes ADO.NET fill this parameter with the procedure's RETURN
            // code once the call completes.
            _returnValue.Direction = ParameterDirection.ReturnValue;
            _returnValue.SqlDbType = SqlDbType.Int;
            _returnValue.ParameterName = "@RETURN_VALUE";
        }

        /// <summary>
        /// Custom messages for custom SQL Server error codes
        /// </summary>
        protected string CustomErrors(SqlErrorCollection sqlErr)
        {
            // Stays empty when no error falls in the range, so callers can test for an empty
            // string.
            string msg = string.Empty;
            foreach (SqlError err in sqlErr)
            {
                // Only numbers from 50000 to 52000 are kept. SQL Server reserves 50000 and up for
                // user-defined errors, so system errors are skipped.
                if (err.Number >= 50000 && err.Number <= 52000)
                {
                    // The fixed prefix is written once, before the first matching message. Later
                    // messages are appended directly, with no separator.
                    if (msg == string.Empty)
                        msg = "EROARE LA PROCESAREA DATELOR, ";
                    msg += err.Message;
                }
            }
            return msg;
        }

        /// <summary>
        /// Executes a stored procedure returning the value of @ReturnValue
        /// </summary>
        protected virtual int ExecuteProcedure(string procName, SqlParameter[] param)
        {
            // Copies the incoming parameters collection and adds the
            // return value parameter
            SqlParameter[] parameters = new SqlParameter[param.Length + 1];
            // The caller's array is copied, not modified. param must not be null, and an empty
            // array yields only the return-value parameter.
            param.CopyTo(parameters, 0);
            // The return-value parameter goes last, after all caller parameters.
            parameters[param.Length] = ParamReturnValue;
            // Executes the query
            try
            {
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, procName, parameters);
                return ReturnValue;
            }
            catch (Exception)
            {
                throw;
            }
        }

        protected virtual int ExecuteProcedure(SqlTransaction transaction, string procName, SqlParameter[] param)
        {
            // Copies the incoming parameters collection and adds the
            // return value parameter
            SqlParameter[] parameters = new SqlParameter[param.Length + 1];
            param.CopyTo(parameters, 0);
            parameters[param.Length] = ParamReturnValue;
            // Executes the query
            try
            {
                // Runs on the transaction's connection. Commit or rollback is left to the caller.
                SqlHelper.ExecuteNonQuery(transaction, CommandType.StoredProcedure, procName, parameters);
                return ReturnValue;
            }
            catch (Exception)
            {
                throw;
            }
        }

        protected virtual int ExecuteProcedure(string procName, SqlParameter[] param, params object[] output)
        {
            // Copies the incoming parameters collection and adds the
            // return value parameter
            SqlParameter[] parameters = new SqlParameter[param.Length + 1];
            param.CopyTo(parameters, 0);
            parameters[param.Length] = ParamReturnValue;
            // Executes the query
            try
            {
                SqlHelper.ExecuteNonQuery(ConnectionString, CommandType.StoredProcedure, procName, parameters);
                return ReturnValue;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Executes a query returning a record set
        /// </summary>
        protected virtual DataSet ExecuteDataSet(string query, SqlParameter param)
        {
            try
            {
                // Wraps the single parameter so both overloads share one execution path.
                return ExecuteDataSet(query, new SqlParameter[] { param });
            }
            catch (Exception)
            {
                throw;
            }
        }

        protected virtual DataSet ExecuteDataSet(string query)
        {
            return ExecuteDataSet(query, new SqlParameter[0]);
        }

        protected virtual DataSet ExecuteDataSet(string query, SqlParameter[] param)
        {
            try
            {
                return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, query, param);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Executes a query returning a cursor-based result set
        /// </summary>
        protected virtual SqlDataReader ExecuteReader(string query, SqlParameter[] param)
        {
            try
            {
                // The reader keeps its connection open until it is closed, so the caller must
                // close or dispose it.
                return SqlHelper.ExecuteReader(ConnectionString, CommandType.Text, query, param);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns a scalar value
        /// </summary>
        protected virtual object ExecuteScalar(string query, SqlParameter[] param)
        {
            try
            {
                return SqlHelper.ExecuteScalar(ConnectionString, CommandType.Text, query, param);
            }
            catch (Exception)
            {
                throw;
            }
        }

    }
}
