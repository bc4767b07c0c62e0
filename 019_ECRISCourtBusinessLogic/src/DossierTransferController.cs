using System;
using System.Collections.Generic;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;

namespace ECRIS.Court.BusinessLogic
{
    public class DossierTransferController
    {

        #region "Metode"

        /// <summary>
        /// Adaugă un obiect de tip DossierTransfer in tabela DossierTransfer şi un obiect de tip DossierTransferObject in tabela DossierTransferObject
        /// </summary>
        /// <param name="transfer">Obiectul de tip DossierTransfer care va fi introdus.</param>
        /// <param name="transferObject">Obiectul de tip DossierTransferObject care va fi introdus.</param>
        /// <param name="id_dosar_transfer">Id-ul dosarului transferat returnat ca out</param>
        public int Insert(DossierTransfer transfer, List<DossierTransferObject> transferObject, out long id_dosar_transfer)
        {
            try{
                SqlClientDossierTransfer sqlTransfer = new SqlClientDossierTransfer();
                DepartmentController departmentController = new DepartmentController();
                Department department = departmentController.GetDepartmentObjectById(transfer.Id_departament);
                MasterConfigController masterConfigCtrl = new MasterConfigController();
                MasterConfig masterConfig = masterConfigCtrl.GetParameters("are_modul_repartizare_dosare_sectie");
                if (masterConfig.Valoare_int == 1 && department.Este_registratura)
                    transfer.DistributePerDepartment = true;

                DossierTransferObject item = new DossierTransferObject();
                item.Id_tipobiectdosar = transfer.Id_tipobiect;
                item.Principal = true;
                transferObject.Add(item);
                return sqlTransfer.Insert(transfer, transferObject, out id_dosar_transfer);

            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Șterge transferul primit ca și parametru din tabela dosartransfer şi datele asociate acestuia.
        /// </summary>
        /// <param name="id_dosar_transfer">Id-ul transferului care va fi șters.</param>
        public void Delete(long id_dosar_transfer)
        {
            try
            {
                SqlClientDossierTransfer sqlTransfer = new SqlClientDossierTransfer();
                sqlTransfer.Delete(id_dosar_transfer);

            }
            catch (Exception exp)
            {
                throw;
            }
        }

        /// <summary>
        /// Seteaza statusul la Eroare și completează eroarea aferentă transferului în tabela dossiertransfer
        /// a dosarului.
        /// </summary>
        /// <param name="id_dosar_transfer">Id-ul transferului care va fi actualizat.</param>
        /// <param name="message">Mesajul de eroare care va fi inscris in baza de date</param>
        public void ErrorUpdate(long id_dosar_transfer, string message, int id_department)
        {
            try
            {
                SqlClientDossierTransfer sqlTransfer = new SqlClientDossierTransfer();
                sqlTransfer.Update(id_dosar_transfer, message, 2, id_department);

            }
            catch (Exception exp)
            {
                throw;
            }
        }
        #endregion
    }
}
