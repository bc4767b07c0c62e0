/*
 * Reads the row set for a single id_sedinta from v_Sedinta through the inherited ExecuteDataSet.
 */
using System.Text;
using System.Data;
using System.Data.SqlClient;

namespace ECRIS.Court.DAL
{
    public class SqlClientSedinta : SqlClientBase
    {
        public DataSet Get(long id_sedinta)
        {
            StringBuilder sb = new StringBuilder();
            SqlParameter[] arParms = new SqlParameter[1];

            sb.Append("SELECT id_sedinta, ");
            sb.Append("data, ");
            sb.Append("id_complet, ");
            sb.Append("id_departament, ");
            sb.Append("ora, ");
            sb.Append("numar_dosare_nou_intrate, ");
            sb.Append("incarcare_dosare_nou_intrate, ");
            sb.Append("Private ");
            sb.Append("FROM v_Sedinta ");

            // The filter is always applied, so an unknown id gives a result with no rows; there is
            // no try/catch here, but exceptions still reach the caller the same way.
            sb.Append("WHERE id_sedinta = @id_sedinta ");
            arParms[0]=new SqlParameter ("@id_sedinta",id_sedinta);

            return ExecuteDataSet(sb.ToString(), arParms);
        }
    }
}
