/*
 * Reads and writes info kiosk configuration parameters against the database named by the
 * InfoKioskConnectionString entry. Reads select from v_Master_Config into one table named
 * Parameters: every row, or only the row matching an id. Writes go through the save and delete
 * stored procedures.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using System.Configuration;

namespace ECRIS.Court.DAL.InfoKiosk
{
	public class SqlClientMasterConfig : SqlClientBase
	{
		/// <summary>
		/// GetParameter appends its own WHERE clause to this text, so the text must stay a plain
		/// SELECT with no WHERE or ORDER BY.
		/// </summary>
		public static readonly string SelectSQL = "SELECT id_parametru,nume_parametru,titlu,descriere FROM v_Master_Config";

		public SqlClientMasterConfig() : base()
		{
			// Runs after the base constructor, so this value replaces whatever connection string
			// the base set.
			_connectionString = ConfigurationManager.ConnectionStrings["InfoKioskConnectionString"].ConnectionString;
		}

		/// <summary>
		/// Metoda returneaza o pozitie dintr-o tabela de configurari
		/// </summary>
		/// <param name="id">Id-ul pozitiei</param>
		public DataSet GetParameter(int id)
		{
			DataSet ds;
			try
			{
				ds = new DataSet();
				SqlParameter[] prmt = new SqlParameter[]{
															  new SqlParameter("@id",id)
														  };

				// The table name array names the result table Parameters instead of the default
				// Table. An id with no match gives an empty table, not an error.
				SqlHelper.FillDataset(ConnectionString,CommandType.Text,SelectSQL + " WHERE id_parametru=@id",
					ds,new string[]{"Parameters"},prmt);

				return ds;
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Metoda returneaza pozitiile dintr-o tabela de configurari
		/// </summary>
		public DataSet GetParameters()
		{
			try
			{
				DataSet ds = new DataSet();
				SqlHelper.FillDataset(ConnectionString,CommandType.Text,SelectSQL,ds,new string[]{"Parameters"});

				return ds;
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Metoda insereaza si actualizeaza parametrii configurarii
		/// </summary>
		public void SaveParameter(int? id,string name,string title,string description)
		{
			try
			{
				// A null id is sent as DBNull.Value. The cast to object is needed because int and
				// DBNull have no common type for the conditional operator.
				SqlHelper.ExecuteNonQuery(ConnectionString,CommandType.StoredProcedure,"uspMasterConfig_Save",
					new SqlParameter[]{new SqlParameter("@id",id.HasValue?(object)id.Value:DBNull.Value),
										  new SqlParameter("@name",name),
										  new SqlParameter("@title",title),
										  new SqlParameter("@description",description)
									  });
			}
			catch (Exception e)
			{
				throw e;
			}
		}

		/// <summary>
		/// Metoda sterge un parametru din tabela de configurari
		/// </summary>
		/// <param name="id">Id-ul parametrului</param>
		public void DeleteParameter(int id)
		{
			try
			{
				SqlHelper.ExecuteNonQuery(
					ConnectionString,
					CommandType.StoredProcedure,
					"uspMasterConfig_Delete",
					new SqlParameter("@id",id)
				);
			}
			catch (Exception e)
			{
				throw e;
			}
		}
	}
}
