/*
 * Writes the attribute details of a dossier object through three stored procedures. Each method
 * takes its values from a DossierObjectDetails, returns the inherited ExecuteProcedure result and
 * rethrows any failure unchanged.
 */
using System;
using System.Data.SqlClient;
using ECRIS.Court.Entities;

namespace ECRIS.Court.DAL
{
    public class SqlClientDossierObjectDetails: SqlClientBase
    {
        #region dbo.v_Dosar_ObiectDetails

        /// <summary>
        /// Add links the new detail to its parent object through Id_dosar_obiect and to its
        /// attribute through N_ObjectAttribute_ID.
        /// </summary>
        public int Insert(DossierObjectDetails dossierObjectDetails)
        {
            SqlParameter[] parameters = new SqlParameter[15];
            parameters[0] = new SqlParameter("@id_dosar_obiect", dossierObjectDetails.Id_dosar_obiect);
            parameters[14] = new SqlParameter("@N_ObjectAttribute_ID", dossierObjectDetails.N_ObjectAttribute_ID);

            try
            {
                return this.ExecuteProcedure("Dosar_ObiectDetails_Add", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Update selects the detail row by its own ID, not by the parent object id.
        /// </summary>
        public int Update(DossierObjectDetails dossierObjectDetails)
        {
            SqlParameter[] parameters = new SqlParameter[15];
            parameters[0] = new SqlParameter("@ID", dossierObjectDetails.ID);
            parameters[14] = new SqlParameter("@N_ObjectAttribute_ID", dossierObjectDetails.N_ObjectAttribute_ID);

            try
            {
                return this.ExecuteProcedure("Dosar_ObiectDetails_Update", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Delete reads only the detail's ID; no other field of the entity is sent.
        /// </summary>
        public int Delete(DossierObjectDetails dossierObjectDetails)
        {
            SqlParameter[] parameters = { 
                                        new SqlParameter("@ID", dossierObjectDetails.ID)
                                        };

            try
            {
                return this.ExecuteProcedure("Dosar_ObiectDetails_Delete", parameters);
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion
    }
}
