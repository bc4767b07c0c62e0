using System;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;
using System.Data;

namespace ECRIS.Court.BusinessLogic
{
    public class DossierObjectDetailsController
    {
        #region "Metode"

       
        /// <summary>
        /// Adaugă un obiect de tipul DosarObjectDetails  în baza de date.
        /// </summary>
        /// <param name="dosarObject">Obiectul de tip DosarObjectDetails care va fi salvat în baza de date.</param>
        public int Insert(DossierObjectDetails dosarObject)
        {
            try
            {
                SqlClientDossierObjectDetails sqlClientDosarObject = new SqlClientDossierObjectDetails();
                return sqlClientDosarObject.Insert(dosarObject);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Modifică un obiect de tipul DosarObjectDetails în baza de date.
        /// </summary>
        /// <param name="dosarObjectDetails">Obiectul de tip DosarObjectDetails ce conține datele actualizate</param>
        public int Update(DossierObjectDetails dosarObjectDetails)
        {
            try
            {
                SqlClientDossierObjectDetails sqlClientDosarObject = new SqlClientDossierObjectDetails();
                return sqlClientDosarObject.Update(dosarObjectDetails);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Șterge un obiect al dosarului din baza de date.
        /// </summary>
        /// <param name="dosarObjectDetails">Obiectul de tipul DosarObjectDetails care va fi șters.</param>
        public int Delete(DossierObjectDetails dosarObjectDetails)
        {
            try
            {
                SqlClientDossierObjectDetails sqlClientDosarObject = new SqlClientDossierObjectDetails();
                return sqlClientDosarObject.Delete(dosarObjectDetails);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        private DossierObjectDetails CreateDossierObjectDetailsFromRow(DataRow drow)
        {
            DossierObjectDetails dosarObject = new DossierObjectDetails();
            dosarObject.ID = Convert.ToInt64(drow["ID"]);
            dosarObject.Id_dosar_obiect = Convert.ToInt64(drow["id_dosar_obiect"]);
            dosarObject.N_ObjectAttribute_ID = (drow.IsNull("N_ObjectAttribute_ID") ? (int?)null : Convert.ToInt32(drow["N_ObjectAttribute_ID"]));
            return dosarObject;
        }
        #endregion
    }
}
