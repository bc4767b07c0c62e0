/*
 * Reads and maintains external-flow records attached to documents. Get and GetByDosarId build
 * SELECT text and run it through SqlHelper with the base ConnectionString. Insert, Update and
 * Delete pass fixed parameter arrays to stored procedures through the base ExecuteProcedure. A
 * record is keyed by id_document_flux_extern and tied to a document by id_document, and
 * GetByDosarId reaches the dossier by joining to a document view.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.DAL
{
    public class SqlClientDocumentFluxExtern : SqlClientBase
    {
        public DataSet Get(long? id_document_flux_extern, long? id_document)
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();
                // Each filter owns a fixed slot, 0 for the record id and 1 for the document id, so
                // a missing filter leaves its slot null instead of shifting the other; Get(null,
                // 7) leaves slot 0 null and binds @id_document = 7 in slot 1.
                SqlParameter[] oParam = new SqlParameter[2];

                strSQL.Append("SELECT * ");
                strSQL.Append("FROM v_Document_Flux_Extern ");
                // 1=1 lets every optional filter be appended with a leading AND; with both ids
                // null the query returns the whole view.
                strSQL.Append("WHERE 1=1 ");

                if (id_document_flux_extern.HasValue)
                {
                    strSQL.Append("AND id_document_flux_extern = @id_document_flux_extern ");
                    oParam[0] = new SqlParameter("@id_document_flux_extern", id_document_flux_extern);
                }


                if (id_document.HasValue)
                {
                    strSQL.Append("AND id_document = @id_document ");
                    oParam[1] = new SqlParameter("@id_document", id_document);
                }


                // Runs the text through SqlHelper with the base ConnectionString rather than the
                // base ExecuteDataSet; because of SELECT *, the returned table has whatever
                // columns the view exposes.
                return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, strSQL.ToString(), oParam);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Vector de documente legate de dosarul specificat
        /// </summary>
        /// <param name="id_dosar"></param>
        /// <returns></returns>
        public DataSet GetByDosarId(long id_dosar)
        {
            try
            {
                StringBuilder strSQL = new StringBuilder();

                strSQL.Append("SELECT id_document_flux_extern, ");
                strSQL.Append("f.id_document, ");
                strSQL.Append("denumire, ");
                strSQL.Append("numar_adresa, ");
                strSQL.Append("institutie, ");
                strSQL.Append("f.data, ");
                strSQL.Append("data_confirmare, ");
                strSQL.Append("destination_date, ");
                strSQL.Append("data_adresa ");
                // The inner join keeps only flow records whose id_document also appears in the
                // document view, and yields one row per flow record, so a document with three flow
                // records gives three rows.
                strSQL.Append("FROM v_Document_Flux_Extern_Informatii_Complete f ");
                strSQL.Append("INNER JOIN v_Document_Informatii_Complete d ON d.id_document = f.id_document ");
                strSQL.Append("WHERE id_dosar = @id_dosar ");
                return SqlHelper.ExecuteDataset(this.ConnectionString, CommandType.Text, strSQL.ToString(), new SqlParameter("@id_dosar", id_dosar));
            }
            catch (Exception)
            {
                throw;
            }
        }


        /// <summary>
        /// Metoda care insereaza un document
        /// </summary>
        /// <param name="id_document">Id-ul documentului</param>
        /// <returns>Numarul de randuri afectate</returns>
        public int Insert(long id_document, int? id_institutie, string denumire, DateTime? data, DateTime? data_adresa, string numar_adresa, DateTime? data_confirmare, DateTime? destination_date)
        {
            try
            {
                // A null string or empty nullable argument boxes to a plain null Value, which
                // ADO.NET treats as a parameter that was not supplied, so the procedure uses its
                // own default for it or raises an error if it has none.
                SqlParameter[] oParam = new SqlParameter[8];
                oParam[0] = new SqlParameter("@id_document", id_document);
                oParam[1] = new SqlParameter("id_institutie", id_institutie);
                oParam[2] = new SqlParameter("@denumire", denumire);
                oParam[3] = new SqlParameter("@data", data);
                oParam[4] = new SqlParameter("@data_adresa", data_adresa);
                oParam[5] = new SqlParameter("@numar_adresa", numar_adresa);
                oParam[6] = new SqlParameter("@data_confirmare", data_confirmare);
                oParam[7] = new SqlParameter("@destination_date", destination_date);
                return ExecuteProcedure("Document_Flux_Extern_Adauga", oParam);
            }
            catch (Exception)
            {
                throw;
            }
        }


        /// <summary>
        /// Metoda care modifica datele unui document
        /// </summary>
        /// <param name="id_document_flux_extern">Id-ul documentului</param>
        /// <returns>Numarul de randuri afectate</returns>
        public int Update(long id_document_flux_extern, int? id_institutie, string denumire, DateTime? data, DateTime? data_adresa, string numar_adresa, DateTime? data_confirmare, DateTime? destination_date)
        {
            try
            {
                // Same value set as Insert, except that the first slot identifies the existing
                // flow record rather than its document; null arguments behave as in Insert.
                SqlParameter[] oParam = new SqlParameter[8];
                oParam[0] = new SqlParameter("@id_document_flux_extern", id_document_flux_extern);
                oParam[1] = new SqlParameter("id_institutie", id_institutie);
                oParam[2] = new SqlParameter("@denumire", denumire);
                oParam[3] = new SqlParameter("@data", data);
                oParam[4] = new SqlParameter("@data_adresa", data_adresa);
                oParam[5] = new SqlParameter("@numar_adresa", numar_adresa);
                oParam[6] = new SqlParameter("@data_confirmare", data_confirmare);
                oParam[7] = new SqlParameter("@destination_date", destination_date);
                return this.ExecuteProcedure("Document_Flux_Extern_Modifica", oParam);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Metoda care sterge un document
        /// </summary>
        /// <param name="id_document_flux_extern">Id-ul documentului</param>
        /// <returns>Numarul de randuri afectate</returns>
        public int Delete(long id_document_flux_extern)
        {
            try
            {
                // Removes one flow record by its own id; the document it belongs to is not passed.
                SqlParameter[] oParam = new SqlParameter[1];
                oParam[0] = new SqlParameter("@id_document_flux_extern", id_document_flux_extern);
                return this.ExecuteProcedure("Document_Flux_Extern_Sterge", oParam);
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
