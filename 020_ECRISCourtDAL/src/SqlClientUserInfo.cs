/*
 * Reads staff rows from v_Personal, either one person by id_personal or, when userId is null,
 * everyone.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;

namespace ECRIS.Court.DAL
{
    public class SqlClientUserInfo : SqlClientBase
    {
        public DataSet Get(int? userId)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                SqlParameter[] arParms = new SqlParameter[1];

                sb.Append("SELECT id_personal, ");
                // FullName joins nume and prenume with one space; under SQL Server's default null
                // handling it is NULL when either part is NULL.
                sb.Append("nume +' '+ prenume AS FullName, ");
                sb.Append("nume, ");
                sb.Append("prenume, ");
                sb.Append("id_departament, ");
                sb.Append("utilizator, ");
                sb.Append("parola, ");
                sb.Append("camera, ");
                sb.Append("telefon, ");
                sb.Append("activ, ");
                sb.Append("id_functie ");
                sb.Append("FROM v_Personal ");
                
                if (userId != null)
                {
                    sb.Append("WHERE id_personal = @userId ");
                    arParms[0] = new SqlParameter("@userId", userId.Value);
                }
                // ORDER BY comes after the optional WHERE so the text is valid in both cases;
                // higher activ values come first, then rows sort by nume and prenume.
                sb.Append("ORDER BY activ DESC, nume, prenume ");

                return ExecuteDataSet(sb.ToString(), arParms);
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
