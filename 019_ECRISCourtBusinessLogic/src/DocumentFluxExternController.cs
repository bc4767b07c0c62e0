/*
 * Loads, maps and saves external flux records for documents. Rows from SqlClientDocumentFluxExtern
 * are turned into DocumentFluxExtern entities by CreateDFExFromRow, which also resolves the
 * institution through the national nomenclature. The data layer's Get takes two optional filters:
 * flux id and document id. Different null combinations give the all, by-flux, by-document and
 * by-both queries. Writes pass the entity's fields straight through, and update and delete are
 * keyed by the flux id.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;
using Microsoft.ApplicationBlocks.Data;

namespace ECRIS.Court.BusinessLogic
{
    public class DocumentFluxExternController
    {
        /// <summary>
        /// The id_document_flux_extern and id_document columns must be non-null, since they are
        /// converted directly. Date columns become null when missing, and the text columns become
        /// empty strings.
        /// </summary>
        private DocumentFluxExtern CreateDFExFromRow(DataRow drow)
        {
            DocumentFluxExtern documentFluxExtern = new DocumentFluxExtern();

            documentFluxExtern.Id_document_flux_extern = Convert.ToInt64(drow["id_document_flux_extern"]);
            // The institution record is fetched only when the row has an institution id. Otherwise
            // N_institutie keeps whatever the new DocumentFluxExtern holds by default.
            if (!drow.IsNull("id_institutie"))
            {
                NationalNomenclatureController nationalNomenclatureController = new NationalNomenclatureController();
                documentFluxExtern.N_institutie = nationalNomenclatureController.Get_N_InstitutieById(Convert.ToInt32(drow["id_institutie"]));
            }
            documentFluxExtern.Id_document = Convert.ToInt64(drow["id_document"]);
            documentFluxExtern.Id_institutie = !drow.IsNull("id_institutie") ? Convert.ToInt32(drow["id_institutie"]) : (int?)null;
            documentFluxExtern.Data_confirmare = !drow.IsNull("data_confirmare") ? Convert.ToDateTime(drow["data_confirmare"]) : (DateTime?)null;
            documentFluxExtern.Destination_Date = !drow.IsNull("destination_date") ? Convert.ToDateTime(drow["destination_date"]) : (DateTime?)null;
            documentFluxExtern.Numar_adresa = Convert.ToString(drow["numar_adresa"]);
            documentFluxExtern.Data_adresa = !drow.IsNull("data_adresa") ? Convert.ToDateTime(drow["data_adresa"]) : (DateTime?)null;
            documentFluxExtern.Data = !drow.IsNull("data") ? Convert.ToDateTime(drow["data"]) : (DateTime?)null;
            documentFluxExtern.Denumire = Convert.ToString(drow["denumire"]);

            return documentFluxExtern;
        }

        /// <summary>
        /// Passing null for both filters asks the data layer for every flux record.
        /// </summary>
        public DataSet GetAll()
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();

                return sqlClientDocumentFluxExtern.Get(null, null);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Filters only on the flux id; the document filter is left null.
        /// </summary>
        public DataSet GetByFluxId(long id_document_flux_extern)
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();
                return sqlClientDocumentFluxExtern.Get(id_document_flux_extern, null);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Uses both filters together and maps only the first row.
        /// </summary>
        public DocumentFluxExtern GetByFluxAndDocId(long id_document_flux_extern, long id_document)
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();
                DataSet ds = new DataSet();
                ds = sqlClientDocumentFluxExtern.Get(id_document_flux_extern, id_document);

                // The method returns this empty instance, not null, when no row matches. Callers
                // get an entity with default ids rather than a null check.
                DocumentFluxExtern documentFluxExtern = new DocumentFluxExtern();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    documentFluxExtern = CreateDFExFromRow(ds.Tables[0].Rows[0]);

                }
                return documentFluxExtern;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the raw DataSet for all flux records of a dossier, without mapping.
        /// </summary>
        public DataSet GetFluxByDosarId(long id_dosar)
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();

                return sqlClientDocumentFluxExtern.GetByDosarId(id_dosar);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Filters on the document id only. Each row becomes one list entry, and an empty list is
        /// returned when there are none. DocumentController calls this once per document it loads.
        /// </summary>
        public List<DocumentFluxExtern> Get(long id_document)
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();

                DataSet dsDocumentFluxExtern = new DataSet();
                dsDocumentFluxExtern = sqlClientDocumentFluxExtern.Get(null, id_document);

                List<DocumentFluxExtern> lstDocumentFluxExtern = new List<DocumentFluxExtern>();

                if (dsDocumentFluxExtern.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drow in dsDocumentFluxExtern.Tables[0].Rows)
                    {
                        DocumentFluxExtern documentFluxExtern = CreateDFExFromRow(drow);

                        // The entry added is a freshly mapped instance. Each mapping can run its
                        // own institution lookup.
                        lstDocumentFluxExtern.Add(CreateDFExFromRow(drow));
                    }
                }

                return lstDocumentFluxExtern;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The flux id is not passed, so the data layer creates the key. The document id ties the
        /// new record to its document.
        /// </summary>
        public void Insert(DocumentFluxExtern documentFluxExtern)
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();

                sqlClientDocumentFluxExtern.Insert(documentFluxExtern.Id_document,
                                      documentFluxExtern.Id_institutie,
                                      documentFluxExtern.Denumire,
                                      documentFluxExtern.Data,
                                      documentFluxExtern.Data_adresa,
                                      documentFluxExtern.Numar_adresa,
                                      documentFluxExtern.Data_confirmare,
                                      documentFluxExtern.Destination_Date
                                      );
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The row is located by Id_document_flux_extern. Id_document is not sent, so an update
        /// cannot move the record to another document.
        /// </summary>
        public void Update(DocumentFluxExtern documentFluxExtern)
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();

                sqlClientDocumentFluxExtern.Update(documentFluxExtern.Id_document_flux_extern,
                                      documentFluxExtern.Id_institutie,
                                      documentFluxExtern.Denumire,
                                      documentFluxExtern.Data,
                                      documentFluxExtern.Data_adresa,
                                      documentFluxExtern.Numar_adresa,
                                      documentFluxExtern.Data_confirmare,
                                      documentFluxExtern.Destination_Date
                                      );

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Only the flux id is used to delete; the other fields are ignored.
        /// </summary>
        public void Delete(DocumentFluxExtern documentFluxExtern)
        {
            try
            {
                SqlClientDocumentFluxExtern sqlClientDocumentFluxExtern = new SqlClientDocumentFluxExtern();

                sqlClientDocumentFluxExtern.Delete(documentFluxExtern.Id_document_flux_extern);
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
