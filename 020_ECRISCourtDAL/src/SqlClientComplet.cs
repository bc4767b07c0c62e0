/*
 * Reads a complet's row from the v_Complet view by its id. The SELECT text is built with a fixed
 * column list and handed with its single parameter to the base class's ExecuteDataSet, whose
 * DataSet is returned unchanged.
 */
#region using
using System.Text;
using System.Data;
using System.Data.SqlClient;

using Microsoft.ApplicationBlocks.Data;

using ECRIS.Court.Entities;
#endregion

namespace ECRIS.Court.DAL
{
	/// <summary>
	/// Summary description for SqlClientComplet.
	/// </summary>
	internal class SqlClientComplet: SqlClientBase
	{

		#region methods

		/// <summary>
		/// Get complet: a DataSet
		/// </summary>
		public DataSet Get (int id_complet)
		{
			StringBuilder statementSql = new StringBuilder();
			SqlParameter [] param = new SqlParameter [1];

			statementSql.Append("SELECT ");
			statementSql.Append("id_complet, ");
			statementSql.Append("nume, ");
			statementSql.Append("ora, ");
			statementSql.Append("id_departament, ");
			statementSql.Append("urgenta, ");
			statementSql.Append("complexitate_cumulata, ");
			statementSql.Append("numar_dosare, ");
			statementSql.Append("minori_arestati, ");
			statementSql.Append("activ, ");
			statementSql.Append("ExcludeFromJudgedDossierDistribution ");
			statementSql.Append("FROM v_Complet ");
			statementSql.Append("WHERE id_complet = @id_complet ");

			// The id is bound through a parameter whose name must match the @id_complet
			// placeholder in the WHERE clause, so the value is never concatenated into the SQL
			// text.
			param[0] = new SqlParameter("@id_complet", id_complet);

			return this.ExecuteDataSet(statementSql.ToString(), param);
		}

		#endregion


	}
}
