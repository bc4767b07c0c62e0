using System;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;
using System.Data;

namespace ECRIS.Court.BusinessLogic
{
    public class DossierObjectController
    {
        #region "Metode"

        /// <summary>
        /// Obtine obiectele aferente unui Dosar primit ca id.
        /// </summary>
        /// <param name="dossierID">Id-ul dosarului pentru care se returnează obiectele.</param>
        public DataSet GetByDossierIDForGrid(long dossierID)
        {
            try
            {
                SqlClientDossierObject sqlDossierObject = new SqlClientDossierObject();
                return sqlDossierObject.GetByDossierIDForGrid(dossierID);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Obtine obiectul dosarului ce are id-ul primit ca parametru.
        /// </summary>
        /// <param name="tipObiectDosarID">Id-ul obiectului care se returnează.</param>
        /// <returns>Obiectul gasit sau null.</returns>
        public DossierObject GetByID(long tipObiectDosarID)
        {
            try
            {
                SqlClientDossierObject sqlDossierObjectByID = new SqlClientDossierObject();
                DossierObject dosarObject = null;
                DataSet ds = sqlDossierObjectByID.GetByID(tipObiectDosarID);
                if (ds.Tables[0].Rows.Count > 0)
                {
                    dosarObject = CreateDossierObjectFromRow(ds.Tables[0].Rows[0]);
                }
                return dosarObject;
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Obtine obiectul unui Dosar pe baza id-ului dosarului si a tipului de obiect.
        /// </summary>
        /// <param name="id_dosar">Id-ul dosarului pentru care se returnează obiectul.</param>
        /// <param name="idTipobiectdosar">Tipul obiectului cautat.</param>
        /// <returns>Obiectul gasit sau null.</returns>
        public DossierObject GetByIDDosarAndObjectType(long id_dosar, int idTipobiectdosar)
        {
            try
            {
                SqlClientDossierObject sqlDossierObjectByID = new SqlClientDossierObject();
                DossierObject dosarObject = null;
                DataSet ds = sqlDossierObjectByID.GetByIDDosarAndObjectType(id_dosar, idTipobiectdosar);
                if (ds.Tables[0].Rows.Count > 0)
                {
                    dosarObject = CreateDossierObjectFromRow(ds.Tables[0].Rows[0]);
                }
                return dosarObject;
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Adaugă un obiect de tipul DosarObject  în baza de date.
        /// </summary>
        /// <param name="dosarObject">Obiectul de tip DosarObject care va fi salvat în baza de date.</param>
        /// <param name="userId">Utilizatorul care executa actiunea.</param>
        /// <param name="ip">Ip-ul utilizatorului.</param>
        public int Insert(DossierObject dosarObject, int userId, string ip)
        {
            try
            {
                SqlClientDossierObject sqlClientDosarObject = new SqlClientDossierObject();
                return sqlClientDosarObject.Insert(dosarObject, userId, ip);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Modifică un obiect de tipul DosarObject în baza de date.
        /// </summary>
        /// <param name="dosarObject">Obiectul de tip DosarObject ce conține datele actualizate</param>
        /// <param name="userId">Id-ul utilizatorului trimis ca și parametru.</param>
        public int Update(DossierObject dosarObject, int userId, string ip)
        {
            try
            {
                SqlClientDossierObject sqlClientDosarObject = new SqlClientDossierObject();
                return sqlClientDosarObject.Update(dosarObject, userId, ip);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Seteaza un obiect ca fiind inchis.
        /// </summary>
        /// <param name="dosarObject">Obiectul de tip DosarObject ce conține datele actualizate</param>
        public int UpdateClosed(DossierObject dosarObject)
        {
            try
            {
                SqlClientDossierObject sqlClientDosarObject = new SqlClientDossierObject();
                return sqlClientDosarObject.UpdateClosed(dosarObject);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Șterge un obiect al dosarului din baza de date.
        /// </summary>
        /// <param name="dosarObject">Obiectul de tipul DosarObject care va fi șters.</param>
        /// <param name="userId">Id-ul utilizatorului care a facut ștergerea.</param>
        /// <param name="ip">Ip-ul utilizatorului.</param>
        public int Delete(DossierObject dosarObject, int userId, string ip)
        {
            try
            {
                SqlClientDossierObject sqlClientDosarObject = new SqlClientDossierObject();
                return sqlClientDosarObject.Delete(dosarObject, userId, ip);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        private DossierObject CreateDossierObjectFromRow(DataRow drow)
        {
            DossierObject dosarObject = new DossierObject();
            dosarObject.Id_dosar_obiect = Convert.ToInt64(drow["id_dosar_obiect"]);
            dosarObject.Id_tipobiectdosar = Convert.ToInt32(drow["id_tipobiectdosar"]);
            dosarObject.Obiectdosar = (!drow.IsNull("obiectdosar") ? Convert.ToString(drow["obiectdosar"]) : null);
            dosarObject.Principal = Convert.ToBoolean(drow["principal"]);
            dosarObject.Obiectdosarart13cp = (drow.IsNull("obiectdosarart13cp") ? (bool?)null : Convert.ToBoolean(drow["obiectdosarart13cp"]));
            dosarObject.Family_violence = (drow.IsNull("family_violence") ? (bool?)null : Convert.ToBoolean(drow["family_violence"]));
            dosarObject.Closed = Convert.ToBoolean(drow["Closed"]);
            return dosarObject;
        }
        #endregion

    }
}
