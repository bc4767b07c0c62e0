// Stands in for the Data Access Application Block's SqlHelper (Microsoft.ApplicationBlocks.Data):
// only the members and overloads the project calls, doing the work over System.Data.SqlClient.
// Null entries of a parameter array are skipped, null input values are sent as DBNull, and the
// parameters are detached from the command after the call, so the same objects can be reused
// and output/return values stay readable.
using System;
using System.Data;
using System.Data.SqlClient;

namespace Microsoft.ApplicationBlocks.Data
{
    public sealed class SqlHelper
    {
        private SqlHelper() { }

        private static SqlCommand PrepareCommand(SqlConnection connection, SqlTransaction transaction, CommandType commandType, string commandText, SqlParameter[] commandParameters)
        {
            SqlCommand command = new SqlCommand(commandText, connection, transaction);
            command.CommandType = commandType;
            if (commandParameters != null)
                foreach (SqlParameter p in commandParameters)
                {
                    if (p == null) continue;
                    if ((p.Direction == ParameterDirection.Input || p.Direction == ParameterDirection.InputOutput) && p.Value == null)
                        p.Value = DBNull.Value;
                    command.Parameters.Add(p);
                }
            return command;
        }

        // Runs work on the connection, opening it first and closing it after when it came closed.
        private static T Run<T>(SqlConnection connection, SqlTransaction transaction, CommandType commandType, string commandText, SqlParameter[] commandParameters, Func<SqlCommand, T> work)
        {
            bool mustClose = connection.State != ConnectionState.Open;
            if (mustClose) connection.Open();
            try
            {
                using (SqlCommand command = PrepareCommand(connection, transaction, commandType, commandText, commandParameters))
                {
                    try { return work(command); }
                    finally { command.Parameters.Clear(); }
                }
            }
            finally
            {
                if (mustClose) connection.Close();
            }
        }

        private static T Run<T>(string connectionString, CommandType commandType, string commandText, SqlParameter[] commandParameters, Func<SqlCommand, T> work)
        {
            using (SqlConnection connection = new SqlConnection(connectionString))
                return Run(connection, null, commandType, commandText, commandParameters, work);
        }

        private static DataSet Fill(SqlCommand command, DataSet dataSet, string[] tableNames)
        {
            using (SqlDataAdapter adapter = new SqlDataAdapter(command))
            {
                if (tableNames != null)
                    for (int i = 0; i < tableNames.Length; i++)
                        adapter.TableMappings.Add(i == 0 ? "Table" : "Table" + i, tableNames[i]);
                adapter.Fill(dataSet);
            }
            return dataSet;
        }

        public static int ExecuteNonQuery(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            return Run(connectionString, commandType, commandText, commandParameters, c => c.ExecuteNonQuery());
        }

        public static int ExecuteNonQuery(SqlConnection connection, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            return Run(connection, null, commandType, commandText, commandParameters, c => c.ExecuteNonQuery());
        }

        public static int ExecuteNonQuery(SqlTransaction transaction, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            return Run(transaction.Connection, transaction, commandType, commandText, commandParameters, c => c.ExecuteNonQuery());
        }

        public static DataSet ExecuteDataset(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            return Run(connectionString, commandType, commandText, commandParameters, c => Fill(c, new DataSet(), null));
        }

        public static object ExecuteScalar(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            return Run(connectionString, commandType, commandText, commandParameters, c => c.ExecuteScalar());
        }

        public static object ExecuteScalar(SqlTransaction transaction, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            return Run(transaction.Connection, transaction, commandType, commandText, commandParameters, c => c.ExecuteScalar());
        }

        public static void FillDataset(string connectionString, CommandType commandType, string commandText, DataSet dataSet, string[] tableNames, params SqlParameter[] commandParameters)
        {
            Run(connectionString, commandType, commandText, commandParameters, c => Fill(c, dataSet, tableNames));
        }

        public static void FillDataset(SqlConnection connection, CommandType commandType, string commandText, DataSet dataSet, string[] tableNames, params SqlParameter[] commandParameters)
        {
            Run(connection, null, commandType, commandText, commandParameters, c => Fill(c, dataSet, tableNames));
        }

        /// <summary>
        /// The reader owns the connection it opened: closing the reader closes it. Parameters are
        /// detached at once unless one of them still has to receive an output value.
        /// </summary>
        public static SqlDataReader ExecuteReader(string connectionString, CommandType commandType, string commandText, params SqlParameter[] commandParameters)
        {
            SqlConnection connection = new SqlConnection(connectionString);
            try
            {
                connection.Open();
                SqlCommand command = PrepareCommand(connection, null, commandType, commandText, commandParameters);
                SqlDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection);
                bool inputOnly = true;
                foreach (SqlParameter p in command.Parameters)
                    if (p.Direction != ParameterDirection.Input) inputOnly = false;
                if (inputOnly) command.Parameters.Clear();
                return reader;
            }
            catch
            {
                connection.Close();
                throw;
            }
        }
    }
}
