/*
 * Records one close-and-reopen entry for a document by packing seven values into named parameters
 * and running the DocumentReopeningHistory_Add stored procedure through the inherited
 * ExecuteProcedure, returning the integer it gives back.
 */
using System;
using System.Data.SqlClient;

namespace ECRIS.Court.DAL
{
    public class SqlClientDocumentReopeningHistory : SqlClientBase
    {
        public int Insert(long id_Document, int? id_personal_Inchidere, DateTime? data_Inchidere, int? id_personal_ReDeschidere, DateTime? data_Redeschidere, string motiv_Redeschidere, bool is_reopening)
        {
            SqlParameter[] pars = new SqlParameter[7]
            {
                new SqlParameter("@Id_Document", id_Document),
                new SqlParameter("@Id_personal_Inchidere", id_personal_Inchidere),
                new SqlParameter("@Data_Inchidere", data_Inchidere),
                new SqlParameter("@Id_personal_ReDeschidere", id_personal_ReDeschidere),
                new SqlParameter("@Data_Redeschidere", data_Redeschidere),
                new SqlParameter("@Motiv_Redeschidere", motiv_Redeschidere),
                new SqlParameter("@is_reopening", is_reopening)
            };

            try
            {
                return ExecuteProcedure("DocumentReopeningHistory_Add", pars);
            }
            catch (Exception)
            {
                // The bare throw rethrows the same exception with its stack trace intact, so
                // callers see exactly what ExecuteProcedure raised.
                throw;
            }
        }
    }
}
