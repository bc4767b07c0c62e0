/*
 * Reads and writes competence records in the InfoKiosk database. The two read methods run
 * SelectSQL against v_Competenta and fill a table named "Competences". The save and delete methods
 * call stored procedures. The constructor overrides the connection string that the base class
 * chose.
 */
using System;

namespace ECRIS.Court.DAL.InfoKiosk
{
    using System.Data;
    using System.Data.SqlClient;
    using Microsoft.ApplicationBlocks.Data;

    public class SqlClientCompetence:SqlClientBase
    {
        /// <summary>
        /// GetCompetence appends a WHERE clause to this text, so it must stay a bare SELECT with no
        /// filter or ordering.
        /// </summary>
        public static readonly string SelectSQL = @"SELECT id_competenta,nume,descriere FROM v_Competenta";

        public SqlClientCompetence()
        {
            // The base constructor runs first and sets the "ConnectionString" entry. This line
            // replaces it, so every call in this class goes to InfoKioskConnectionString.
            _connectionString = System.Configuration.ConfigurationManager.ConnectionStrings["InfoKioskConnectionString"].ConnectionString;
        }

        public DataSet GetCompetence(int id)
        {
            try
            {
                DataSet ds = new DataSet();

                // The id is bound as @id, not concatenated. An unknown id yields an empty
                // "Competences" table, not an exception.
                SqlHelper.FillDataset(ConnectionString, CommandType.Text, SelectSQL + " WHERE id_competenta=@id", ds, new string[] { "Competences" }, new SqlParameter("@id", id));

                return ds;
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }

        public DataSet GetCompetences()
        {
            try
            {
                DataSet ds = new DataSet();

                SqlHelper.FillDataset(ConnectionString, CommandType.Text, SelectSQL, ds, new string[] { "Competences" });

                return ds;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// A null id is passed as DBNull.Value, because a null parameter value would be treated as
        /// not supplied. How the procedure handles it is decided in SQL.
        /// </summary>
        public void SaveCompetence(int? id, string name, string description)
        {
            try
            {
                SqlHelper.ExecuteNonQuery(ConnectionString,
                                        CommandType.StoredProcedure,
                                        "uspCompetenta_Save",
                                        new SqlParameter("@id", id.HasValue ? (object)id.Value : DBNull.Value),
                                        new SqlParameter("@name", name),
                                        new SqlParameter("@description", description)
                                        );
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        public void DeleteCompetence(int id)
        {
            try
            {
                SqlHelper.ExecuteNonQuery(ConnectionString,
                                        CommandType.StoredProcedure,
                                        "uspCompetenta_Delete",
                                        new SqlParameter("@id", id)
                                        );
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
