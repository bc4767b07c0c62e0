/*
 * Records transfers of a dossier between institutions, each with a list of transferred objects.
 * Insert and Delete open the instance's Connection if it is closed and start a transaction. They
 * run the main procedure and then the object procedure inside it, then commit or roll back and
 * close the connection, so the transfer and its objects are saved or removed together.
 * InsertObject and DeleteObject work only under a transaction passed in by the caller. Update runs
 * on its own, with no transaction.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using ECRIS.Court.Entities;

namespace ECRIS.Court.DAL
{
    public class SqlClientDossierTransfer : SqlClientBase
    {
        #region Dosar_Transfer

        /// <summary>        
        /// Salveaza transmiterea pentru un dosar
        /// </summary>
        public int Insert(DossierTransfer transfer, List<DossierTransferObject> transferObjects, out long id_dosar_transfer)
        {
            // The connection must be open before BeginTransaction. It is closed again on both exit
            // paths, even if it was already open on entry.
            if (Connection.State == ConnectionState.Closed) { Connection.Open(); }

            // Every command below is bound to this transaction, which lets one failure undo both
            // the transfer row and any objects already added.
            SqlTransaction sqlTransaction = Connection.BeginTransaction("DossierTransferObject");
            SqlParameter[] parameters = { 
			                            new SqlParameter("@numar_national", transfer.Numar_national),
                                        new SqlParameter("@id_institutie_sursa", transfer.Id_institutie),
                                        new SqlParameter("@id_institutie_destination", transfer.Id_institutie_destination),
                                        new SqlParameter("@id_departament", transfer.Id_departament),
                                        new SqlParameter("@id_tipcategoriecaz", transfer.Id_tipcategoriecaz),
                                        new SqlParameter("@id_stadiuprocesual", transfer.Id_stadiuprocesual),
                                        new SqlParameter("@id_tipobiect", transfer.Id_tipobiect),
                                        new SqlParameter("@id_personal", transfer.Id_personal),
                                        new SqlParameter("@generateUniqueId", transfer.GenerateUniqueId),
                                        new SqlParameter("@DistributePerDepartment", transfer.DistributePerDepartment),
                                        new SqlParameter("@automat", transfer.Automat),
                                        new SqlParameter { ParameterName = "@id_dosar_transfer", SqlDbType = SqlDbType.BigInt, Size = 8, Direction = ParameterDirection.Output, IsNullable = false, SourceColumn = "id_dosar_transfer" },
                                        new SqlParameter("@rejudecare_ncpp", transfer.RejudecareNcpp)
                                        };
            int returnValue = 0;
            try
            {
                returnValue = this.ExecuteProcedure(sqlTransaction, "Dosar_Transfer_Salveaza", parameters);

                // Index 11 is the @id_dosar_transfer output parameter in the array above, so
                // reordering that array breaks this read. If the procedure leaves it DBNull,
                // Convert.ToInt64 throws and the catch rolls everything back.
                id_dosar_transfer = Convert.ToInt64(parameters[11].Value);

                // The objects are written with the id just returned, before Commit, so they share
                // the same transaction.
                InsertObject(transferObjects, id_dosar_transfer, sqlTransaction);
                sqlTransaction.Commit();
                Connection.Close();
                return returnValue;
            }
            catch (Exception)
            {
                // Rollback discards the transfer row and any objects already written. The out id
                // needs no value here because the exception propagates.
                sqlTransaction.Rollback();
                Connection.Close();
                throw;
            }
        }

        /// <summary>
        /// Deletes a transfer and its objects in one transaction. Dosar_Transfer_Sterge runs first,
        /// then Dosar_Transfer_Object_Sterge, and a failure in either rolls both back.
        /// </summary>
        public void Delete(long id_dosar_transfer)
        {


            if (Connection.State == ConnectionState.Closed) { Connection.Open(); }

            SqlTransaction sqlTransaction = Connection.BeginTransaction("DeleteTransferObject");
            try
            {
                SqlParameter[] parameters = {
                                                new SqlParameter("@id_dosar_transfer",id_dosar_transfer)
                                            };

                this.ExecuteProcedure(sqlTransaction, "Dosar_Transfer_Sterge", parameters);

                DeleteObject(id_dosar_transfer,sqlTransaction);

                sqlTransaction.Commit();
                Connection.Close();
                
            }
            catch (Exception)
            {
                sqlTransaction.Rollback();
                Connection.Close();
                throw;
            }

        }

        /// <summary>
        /// Calls Dosar_Transfer_Obiect_Adauga once per list item, all under the caller's
        /// transaction. An empty list makes no calls, and a null list throws on Count. Each item's
        /// principal flag is sent, so the choice of main object travels with the transfer.
        /// </summary>
        public void InsertObject(List<DossierTransferObject> transferObject,long id_dosar_tansfer, SqlTransaction transaction)
        {
         
            if (transferObject.Count>0)
            {
                foreach(DossierTransferObject defendantTransfer in transferObject)
                {
                    SqlParameter[] parameters = { 
                                                    new SqlParameter("@id_dosar_transfer",id_dosar_tansfer),
                                                    new SqlParameter("@id_tipobiectdosar",defendantTransfer.Id_tipobiectdosar),
                                                    new SqlParameter("@obiectdosar",defendantTransfer.Obiectdosar),
                                                    new SqlParameter("@principal",defendantTransfer.Principal),


                                                    new SqlParameter("@obiectdosarart13cp",defendantTransfer.Obiectdosarart13cp),
                                                    new SqlParameter("@family_violence",defendantTransfer.Family_violence)
                                                };

                    this.ExecuteProcedure(transaction, "Dosar_Transfer_Obiect_Adauga", parameters);
                }                               
                
            }
        }

        /// <summary>
        /// Removes the transfer's objects, selected by transfer id, in a single procedure call. The
        /// caller must commit or roll back the transaction it passes in.
        /// </summary>
        public void DeleteObject(long id_dosar_transfer, SqlTransaction transaction)
        {
           
                SqlParameter[] parameters = {
                                                new SqlParameter("@id_dosar_transfer",id_dosar_transfer)
                                            };

                this.ExecuteProcedure(transaction, "Dosar_Transfer_Object_Sterge", parameters);
             
        }


        /// <summary>
        /// Sends stare, message and department for an existing transfer. It uses the overload
        /// without a transaction and does not open Connection itself, so it is independent of
        /// Insert and Delete.
        /// </summary>
        public void Update(long id_dosar_transfer, string message, short stare,int id_department)
        {
            try
            {
                SqlParameter[] parameters = {
                                       new SqlParameter("@stare", stare),
                                       new SqlParameter("@mesaj", message),
                                       new SqlParameter("@id_departament", id_department),
                                       new SqlParameter("@id_dosar_transfer", id_dosar_transfer)                                       
                                       };

                this.ExecuteProcedure("DosarTransferUpdate", parameters);

            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion
    }
}
