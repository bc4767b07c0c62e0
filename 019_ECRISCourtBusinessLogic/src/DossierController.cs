using System;
using System.Data;
using System.Web;

using ECRIS.Court.Entities;
using ECRIS.Court.DAL;

namespace ECRIS.Court.BusinessLogic
{
    public class DossierController
    {
        #region "Metode"

        /// <summary>
        /// Returnează un obiect de tip Dossier pe baza rîndului de tip DataRow primit ca parametru.
        /// </summary>
        /// <param name="drow">Rîndul din baza de date care reprezintă datele acestui obiect.</param>
        /// <returns>Obiectul de tip Dossier.</returns>
        private Dossier CreateDossierFromRow(DataRow drow)
        {
            Dossier dosar = new Dossier();
            dosar.Id_dosar = Convert.ToInt64(drow["id_dosar"]);
            dosar.Numar = (drow.IsNull("numar") ? (int?)null : Convert.ToInt32(drow["numar"]));
            dosar.Numar_chr = drow["numar_chr"].ToString();
            dosar.Data = (drow.IsNull("data") ? (DateTime?)null : Convert.ToDateTime(drow["data"]));
            dosar.DataInitiala = (drow.IsNull("data_initiala") ? (DateTime?)null : Convert.ToDateTime(drow["data_initiala"]));
            dosar.Id_departament = Convert.ToInt32(drow["id_departament"]);
            dosar.Id_tipstadiuprocesual = Convert.ToInt32(drow["id_tipstadiuprocesual"]);
            dosar.Id_tipdecizie_finala = (drow.IsNull("id_tipdecizie_finala") ? (Int32?)null : Convert.ToInt32(drow["id_tipdecizie_finala"]));
            dosar.Data_solutionare = (drow.IsNull("data_solutionare") ? (DateTime?)null : Convert.ToDateTime(drow["data_solutionare"]));
            dosar.Numar_national = drow["numar_national"].ToString();
            dosar.Id_tipcategoriecaz = Convert.ToInt32(drow["id_tipcategoriecaz"]);
            dosar.Confidential = Convert.ToBoolean(drow["confidential"]);
            dosar.Obiect = drow["obiect"].ToString();
            dosar.Id_tipobiectdosar = (drow.IsNull("id_tipobiectdosar") ? (int?)null : Convert.ToInt32(drow["id_tipobiectdosar"]));
            dosar.JudecatorResponsabil = (drow.IsNull("judecator_responsabil") ? (int?)null : Convert.ToInt32(drow["judecator_responsabil"]));
            dosar.ActePrealabileFinalizate = (!drow.IsNull("acte_prealabile_finalizate") ? Convert.ToBoolean(drow["acte_prealabile_finalizate"]) : true);
            dosar.Obiectdosar = drow["obiectdosar"].ToString();
            dosar.Data_inregistrarii = (drow.IsNull("data_inregistrarii") ? (DateTime?)null : Convert.ToDateTime(drow["data_inregistrarii"]));
            dosar.Id_tiptermen = (drow.IsNull("id_tiptermen") ? (int?)null : Convert.ToInt32(drow["id_tiptermen"]));
            dosar.Complexitate = (drow.IsNull("complexitate") ? (int?)null : Convert.ToInt32(drow["complexitate"]));
            dosar.Automat = Convert.ToBoolean(drow["automat"]);
            dosar.Lista_complete_incompatibile = drow["lista_complete_incompatibile"].ToString();
            dosar.Data_repartizare = (drow.IsNull("data_repartizare") ? (DateTime?)null : Convert.ToDateTime(drow["data_repartizare"]));
            dosar.Motiv_repartizare = drow["motiv_repartizare"].ToString();
            dosar.Minori_arestati = drow["minori_arestati"].ToString();
            dosar.Obiectdosarart13cp = (drow.IsNull("obiectdosarart13cp") ? (bool?)null : Convert.ToBoolean(drow["obiectdosarart13cp"]));
            dosar.NumberOfComponents = (drow.IsNull("NumberOfComponents") ? (short?)null : Convert.ToInt16(drow["NumberOfComponents"]));
            dosar.NumberOfParties = (drow.IsNull("NumberOfParties") ? (short?)null : Convert.ToInt16(drow["NumberOfParties"]));
            dosar.Id_tipstadiuprocesual2 = (drow.IsNull("id_tipstadiuprocesual2") ? (int?)null : Convert.ToInt32(drow["id_tipstadiuprocesual2"]));
            dosar.DossierIsVisible = Convert.ToBoolean(drow["DossierIsVisible"]);
            dosar.CrimeObjects = Convert.ToBoolean(drow["CrimeObjects"]);
            dosar.CrimeObjectsText = drow["CrimeObjectsText"].ToString();
            dosar.ArchivingDate = (drow.IsNull("ArchivingDate") ? (DateTime?)null : Convert.ToDateTime(drow["ArchivingDate"]));
            dosar.Creator = (drow.IsNull("creator") ? (int?)null : Convert.ToInt32(drow["creator"]));
            dosar.StatisticalComplete = Convert.ToBoolean(drow["StatisticalComplete"]);
            dosar.Family_violence = (drow.IsNull("family_violence") ? (bool?)null : Convert.ToBoolean(drow["family_violence"]));
            return dosar;
        }

        /// <summary>
        /// Obține din baza de date un obiect de tip Dossier ce conține datele despre dosarul ce are id-ul primit ca paremtru.
        /// </summary>
        /// <param name="id_dosar">Id-ul dosarului pentru care se vor interoga datele.</param>
        /// <returns>Obiectul de tip Dosar ce contine datele despre dosarul solicitat.</returns>
        public Dossier GetDossierObjectById(long id_dosar)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.GetDosar(id_dosar);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Obține din baza de date un obiect de tip Dossier ce conține datele despre dosarul al cărui număr național
        /// este primit ca paremtru.
        /// </summary>
        /// <param name="numar_national">Numărul național al dosarului pentru care se vor interoga datele.</param>
        /// <returns>Obiectul de tip Dosar ce contine datele despre dosarul solicitat. Daca dosarul nu a fost gasit se va returna null.</returns>
        public Dossier GetDossierObjectByNumarNational(string numar_national)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                DataSet ds = sqlClientDossier.Get(numar_national);
                Dossier dosar = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    dosar = CreateDossierFromRow(ds.Tables[0].Rows[0]);
                }
                return dosar;
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Verifica daca exista un obiect in tabela arhiva de tip Dossier ce contine datele despre dosarul al cărui număr național
        /// este primit ca paremtru.
        /// </summary>
        /// <param name="numar_national">Numărul național al dosarului pentru care se vor interoga datele.</param>
        /// <returns>Returneaza true daca exista obiectul pentru acel numar national si false daca nu exista.</returns>
        public bool CheckArchiveDossierObjectByNumarNationalIfExists(string numar_national)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.CheckArchiveDossierObjectByNumarNationalIfExists(numar_national);
            }
            catch (Exception exp)
            {
                throw;
            }
        }
        
        /// <summary>
        /// Returnează true dacă s-a trimis un dosar cu acest număr național înainte.
        /// </summary>
        /// <param name="numar_national">Numărul național al dosarului.</param>
        /// <returns>True daca exista dosarul trimis.</returns>
        public bool CheckDossierAllreadySent(string numar_national)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.CheckDossierAllreadySent(numar_national);
            }
            catch (Exception exp)
            {
                return false;
            }
        }

        /// <summary>
        /// Returnează true dacă există un dosar nou cu acest număr național.
        /// </summary>
        /// <param name="numar_national">Numărul național al dosarului.</param>
        /// <returns>True daca exista dosarul nou.</returns>
        public bool CheckNewDossierExists(string numar_national)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.CheckNewDossierExists(numar_national);
            }
            catch (Exception exp)
            {
                return false;
            }
        }

        /// <summary>
        /// Returnează true dacă există un dosar în bd. de arhivă cu acest număr național.
        /// </summary>
        /// <param name="numar_national">Numărul național al dosarului.</param>
        /// <returns>True daca exista dosarul in arhiva.</returns>
        public bool CheckNewDossierExistsInArchiveDB(string numar_national)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.CheckArchiveDossierObjectByNumarNationalIfExists(numar_national);
            }
            catch (Exception exp)
            {
                return false;
            }
        }

        /// <summary>
        /// Obține din baza de date un obiect de tip Dossier ce conține datele despre dosarul al cărui id_dosar
        /// și id_departament sunt primite ca paremtru.
        /// </summary>
        /// <param name="id_dosar">id-ul dosarului pentru care se vor interoga datele.</param>
        /// <param name="id_departament">id-ul departamentului pentru care se vor interoga datele.</param>
        /// <returns>Obiectul de tip Dosar ce contine datele despre dosarul solicitat. Daca dosarul nu a fost gasit se va returna null.</returns>
        public Dossier GetDosarByDosarIDDepartmentID(long id_dosar, int id_departament)
        {
            try{
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                Dossier dosar = null;
                DataSet ds = sqlClientDossier.GetByDosarIDDepartmentID(id_dosar, id_departament);
                if (ds.Tables[0].Rows.Count > 0)
                {
                    dosar = CreateDossierFromRow(ds.Tables[0].Rows[0]);
                }
                return dosar;
            }
            catch (Exception exp)
            {
                throw;
            }
        }


        /// <summary>
        /// Verifica daca alinierile statistice sunt aprobate.
        /// </summary>
        /// <param name="dosar">Dosarul verificat.</param>
        /// <param name="IsHCCJ">Indica daca verificarea se face pentru instanta suprema.</param>
        /// <returns>True daca inchiderea dosarului este permisa.</returns>
        public bool IsStatisticalComplete(Dossier dosar, bool IsHCCJ)
        {
            try
            {
                bool ObjectsClosed, PartiesClosed, SolutionAllowed, ClosingAllowed;
                GetStatisticallyClosedStatuses(dosar.Id_dosar, IsHCCJ, out ObjectsClosed, out PartiesClosed, out SolutionAllowed, out ClosingAllowed);
                return ClosingAllowed;
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Verifica daca solutionarea si inchiderea dosarului sunt permise
        /// </summary>
        /// <param name="id_dosar">Id-ul dosarului verificat.</param>
        /// <param name="IsHCCJ">Indica daca verificarea se face pentru instanta suprema.</param>
        /// <param name="objectsClosed">True daca obiectele dosarului sunt inchise.</param>
        /// <param name="partiesClosed">True daca partile dosarului sunt inchise.</param>
        /// <param name="isSolutionAllowed">True daca solutionarea este permisa.</param>
        /// <param name="isClosingAllowed">True daca inchiderea este permisa.</param>
        public void GetStatisticallyClosedStatuses(long id_dosar, bool IsHCCJ, out bool objectsClosed, out bool partiesClosed, out bool isSolutionAllowed, out bool isClosingAllowed)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                sqlClientDossier.GetStatisticallyClosedStatuses(id_dosar, IsHCCJ, out objectsClosed, out partiesClosed, out isSolutionAllowed, out isClosingAllowed);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Actualizează datele unui dosar din baza de date și se returnează numărul de rînduri afectate.
        /// </summary>
        /// <param name="dosar">Obiectul de tip Dosar ce conține datele noi care vor fi actualizate în baza de date.</param>
        /// <returns>Numărul de rînduri afectate.</returns>
        public int Update(Dossier dosar, int id_user)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.Update(dosar, id_user);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Asociaza judecator responsabil pentru dosarele transmise ca si parametru.
        /// </summary>
        /// <param name="ids_dosar">Lista id-urilor de dosare.</param>
        /// /// <param name="judecator_responsabil">Id-ul judecatorului responsabil.</param>
        /// <returns>Numărul de rînduri afectate.</returns>
        public int AssociateResponsible(string ids_dosar, string alte_persoane_alertabile, int judecator_responsabil)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.AssociateResponsible(ids_dosar, alte_persoane_alertabile, judecator_responsabil);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Actualiza campul Complexitate al dosarelor transmise ca si parametru, prin adaugarea unei unitati noi.
        /// </summary>
        /// <param name="dosar">Obiectul de tip Dossier.</param>
        /// <returns>Numărul de rînduri afectate.</returns>
        public int UpdateComplexity(Dossier dosar)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.UpdateComplexity(dosar.Id_dosar);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Sterge dosarul primit ca parametru.
        /// </summary>
        /// <param name="dosar">Obiectul dosar care va fi sters.</param>
        /// <param name="id_user">Id-ul utilizatorului care efectueaza operatia.</param>
        /// <param name="reasonForDeletion">Motivul pentru care se sterge dosarul</param>
        /// <returns>Numărul de rînduri afectate.</returns>
        public int Delete(Dossier dosar, int id_user, string reasonForDeletion, char[] action)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.Delete(dosar.Id_dosar, id_user, reasonForDeletion, action);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Arhiveaza dosarul primit ca parametru.
        /// </summary>
        /// <param name="dosar">Obiectul dosar care va fi arhivat.</param>
        /// <param name="archivingPeriod">Perioada in care oricine are voie sa dezarhiveze dosarul.</param>
        /// <returns>Numărul de rînduri afectate.</returns>
        public int Archive(Dossier dosar, int archivingPeriod)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.Archive(dosar.Id_dosar, archivingPeriod);
            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Dezarhiveaza dosarul primit ca si parametru.
        /// </summary>
        /// <param name="dosar">Obiectul dosar care va fi dezarhivat.</param>
        /// <param name="archivingDate">Data arhivarii dosarului.</param>
        public int DeArchive(Dossier dosar, DateTime archivingDate)
        {
            try
            {
                SqlClientDossier sqlClientDossier = new SqlClientDossier();
                return sqlClientDossier.DeArchive(dosar.Id_dosar, archivingDate);
            }
            catch (Exception exp)
            {
                throw;
            }
        }
        #endregion
    }
}
