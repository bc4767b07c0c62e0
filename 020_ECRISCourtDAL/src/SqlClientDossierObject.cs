/*
 * Data access for dossier objects. Three read methods build fixed SQL text against views, pass the
 * ids as parameters and return a DataSet through the inherited ExecuteDataSet. The insert, update,
 * close-flag update and delete methods call stored procedures through the inherited
 * ExecuteProcedure, taking their values from a DossierObject. Insert, Update and Delete also send
 * the acting user id and IP. Every method rethrows any exception unchanged.
 */
using System;
using System.Data;
using System.Text;
using System.Data.SqlClient;
using ECRIS.Court.Entities;

namespace ECRIS.Court.DAL
{
    public class SqlClientDossierObject : SqlClientBase
    {

        #region dbo.v_Dosar_Obiect
        /// <summary>
        /// Returns the dossier's objects with columns renamed for grid binding, including
        /// HasAttributes from the extended view. Ordering by the aliased IsMainDossierObject
        /// descending lists objects flagged principal first, because a true bit sorts as 1 and a
        /// false one as 0.
        /// </summary>
        public DataSet GetByDossierIDForGrid(long dossierID)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("SELECT id_dosar_obiect as object_id, id_dosar as ParentID, ");
            strSql.Append("denumire as ObjectTypeName,obiectdosar as ObjectExtraInfo, principal as IsMainDossierObject, ");
            strSql.Append("obiectdosarart13cp as Art13CP,family_violence as FamilyViolence,Closed as IsClosed, ");
            strSql.Append("HasAttributes ");
            strSql.Append("FROM v_Dosar_Obiect_Informatii_Complete ");
            strSql.Append("WHERE id_dosar = @dossierID ORDER BY IsMainDossierObject DESC ");

            try
            {
                // The dossier id is bound as @dossierID, not written into the query text.
                return this.ExecuteDataSet(strSql.ToString(),
                    new SqlParameter("@dossierID", dossierID));
            }
            catch (Exception)
            {
                // A bare throw rethrows the caught exception with its original stack trace, so
                // callers see the database error as it was raised.
                throw;
            }
        }

        /// <summary>
        /// Reads the unaliased columns of v_Dosar_Obiect for one object id. Unlike the grid query,
        /// this includes id_tipobiectdosar.
        /// </summary>
        public DataSet GetByID(long dosarObiectID)
        {
            StringBuilder strSql = new StringBuilder();
            strSql.Append("SELECT principal ");
            strSql.Append(",obiectdosar ");
            strSql.Append(",id_tipobiectdosar ");
            strSql.Append(",id_dosar ");
            strSql.Append(",id_dosar_obiect ");
            strSql.Append(",obiectdosarart13cp ");
            strSql.Append(",family_violence ");
            strSql.Append(",Closed ");
            strSql.Append("FROM v_Dosar_Obiect ");
            strSql.Append("WHERE id_dosar_obiect = @dosarObiectID ");

            try
            {
                return this.ExecuteDataSet(strSql.ToString(),
                    new SqlParameter("@dosarObiectID", dosarObiectID));
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Uses the same column list as GetByID, but filters on dossier and object type together.
        /// It returns the objects of that type within that one dossier.
        /// </summary>
        public DataSet GetByIDDosarAndObjectType(long id_dosar, int idTipobiectdosar)
        {
            SqlParameter[] parameters = { 
                                        new SqlParameter("@id_dosar", id_dosar),
                                        new SqlParameter("@id_tipobiectdosar", idTipobiectdosar) 
                                        };

            StringBuilder strSql = new StringBuilder();
            strSql.Append("SELECT principal ");
            strSql.Append(",obiectdosar ");
            strSql.Append(",id_tipobiectdosar ");
            strSql.Append(",id_dosar ");
            strSql.Append(",id_dosar_obiect ");
            strSql.Append(",obiectdosarart13cp ");
            strSql.Append(",family_violence ");
            strSql.Append(",Closed ");
            strSql.Append("FROM v_Dosar_Obiect ");
            strSql.Append("WHERE id_dosar = @id_dosar AND id_tipobiectdosar=@id_tipobiectdosar");            

            try
            {
                return this.ExecuteDataSet(strSql.ToString(), parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }


        /// <summary>
        /// Adds an object through Dosar_Obiect_Adauga. It sends the entity's dossier id, type, both
        /// text fields and the family-violence flag, together with the acting user id and IP.
        /// Principal and Closed are not sent from here.
        /// </summary>
        public int Insert(DossierObject dossierObject, int userId,string ip)
        {
            SqlParameter[] parameters = { 
									new SqlParameter("@id_dosar", dossierObject.Id_dosar),
									new SqlParameter("@id_tipobiectdosar", dossierObject.Id_tipobiectdosar),
									new SqlParameter("@obiectdosar", dossierObject.Obiectdosar),
									new SqlParameter("@obiectdosarart13cp", dossierObject.Obiectdosarart13cp),
									new SqlParameter("@Family_violence", dossierObject.Family_violence),
                                    new SqlParameter("@userID", userId),
                                    new SqlParameter("@ip", ip),
                                    new SqlParameter("@numar_national_sursa", null),
                                    new SqlParameter("@addStatistics", SqlDbType.BigInt)                                    
                                    };
            try
            {
                return this.ExecuteProcedure("Dosar_Obiect_Adauga", parameters); 
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Changes only the Closed flag of the object matched by Id_dosar_obiect. Unlike Insert,
        /// Update and Delete, it sends no user id or IP.
        /// </summary>
        public int UpdateClosed(DossierObject dossierObject)
        {
            SqlParameter[] parameters = { 
									new SqlParameter("@id_dosar_obiect", dossierObject.Id_dosar_obiect),
                                    new SqlParameter("@IsClosed", dossierObject.Closed)
                                    };
            try 
            {
                return this.ExecuteProcedure("Dosar_Obiect_UpdateClosed", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Sends the same fields as Insert to Dosar_Obiect_Modifica, plus Id_dosar_obiect, which
        /// picks the row to change.
        /// </summary>
        public int Update(DossierObject dossierObject, int userId,string ip)
        {
            SqlParameter[] parameters = { 
									new SqlParameter("@id_dosar_obiect", dossierObject.Id_dosar_obiect),
									new SqlParameter("@id_dosar", dossierObject.Id_dosar),
									new SqlParameter("@id_tipobiectdosar", dossierObject.Id_tipobiectdosar),
									new SqlParameter("@obiectdosar", dossierObject.Obiectdosar),
									new SqlParameter("@obiectdosarart13cp", dossierObject.Obiectdosarart13cp),
									new SqlParameter("@Family_violence", dossierObject.Family_violence),
                                    new SqlParameter("@userID", userId),
                                    new SqlParameter("@ip", ip),
                                    };
            try
            {
                return this.ExecuteProcedure("Dosar_Obiect_Modifica", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Removes one object by Id_dosar_obiect. Id_dosar, the user id and the IP are passed to
        /// Dosar_Obiect_Sterge as well.
        /// </summary>
        public int Delete(DossierObject dossierObject, int userId, string ip)
        {
            SqlParameter[] parameters = { 
									new SqlParameter("@id_dosar_obiect", dossierObject.Id_dosar_obiect),
                                    new SqlParameter("@id_dosar", dossierObject.Id_dosar),
                                    new SqlParameter("@userID", userId),
                                    new SqlParameter("@ip", ip),
                                    };
            try
            {
                return this.ExecuteProcedure("Dosar_Obiect_Sterge", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion
    }
}
