/*
 * Maps document rows from the data layer into Document entities and passes document inserts,
 * updates and deletes back down to it. CreateDocumentFromRow is the shared row mapper. Every
 * mapped document also gets its document-type record through a separate nomenclature lookup.
 * Loaders that attach external flux records make one extra query per document. ReopenDocument
 * combines a fresh row read, a stored-entity read and Update to clear the closed flag. Each method
 * creates its own data client, so no state is shared between calls.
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
    public class DocumentController
    {
        /// <summary>
        /// The row must contain every column named here. Nullable columns are checked with IsNull
        /// first. id_document, id_dosar, id_tipdocument and the three penalty or generate flags,
        /// along with IsDocumentTransferred, are converted directly, so a null in any of them
        /// throws. Text columns read through ToString or Convert.ToString become empty strings when
        /// null. Id_sediu_instanta and CodECLI are not set here, which is why ReopenDocument copies
        /// them separately.
        /// </summary>
        private Document CreateDocumentFromRow(DataRow drow)
        {
            Document document = new Document()
            {
                Id_document = Convert.ToInt64(drow["id_document"]),
                Id_dosar = Convert.ToInt64(drow["id_dosar"]),
                Id_departament = !drow.IsNull("id_departament") ? Convert.ToInt32(drow["id_departament"]) : (int?)null,
                Id_tipdocument = Convert.ToInt32(drow["id_tipdocument"]),
                Id_parte = Convert.ToString(drow["id_parte"]),
                Id_cale_fisier = !drow.IsNull("id_cale_fisier") ? Convert.ToInt16(drow["id_cale_fisier"]) : (short?)null,
                Id_personal_redactare = !drow.IsNull("id_personal_redactare") ? Convert.ToInt32(drow["id_personal_redactare"]) : (int?)null,
                Numar = drow["numar"].ToString(),
                NumarInt = !drow.IsNull("numar_int") ? Convert.ToInt32(drow["numar_int"]) : (int?)null,
                Numar_exemplare = !drow.IsNull("numar_exemplare") ? Convert.ToInt16(drow["numar_exemplare"]) : (short?)null,
                Tip = !drow.IsNull("tip") ? Convert.ToByte(drow["tip"]) : (byte?)null,
                Data = !drow.IsNull("data") ? Convert.ToDateTime(drow["data"]) : (DateTime?)null,
                Data_redactare = !drow.IsNull("data_redactare") ? Convert.ToDateTime(drow["data_redactare"]) : (DateTime?)null,
                Descriere = Convert.ToString(drow["descriere"]),
                Inchis = !drow.IsNull("inchis") ? Convert.ToBoolean(drow["inchis"]) : (Boolean?)null,
                Principal_penalty = Convert.ToBoolean(drow["principal_penalty"]),
                Complementary_penalty = Convert.ToBoolean(drow["complementary_penalty"]),
                ComunicareaHotarari = !drow.IsNull("ComunicareaHotarari") ? Convert.ToBoolean(drow["ComunicareaHotarari"]) : (Boolean?)null,
                ConfirmareaInceperii = !drow.IsNull("ConfirmareaInceperii") ? Convert.ToBoolean(drow["ConfirmareaInceperii"]) : (Boolean?)null,
                Genereaza_dosar = Convert.ToBoolean(drow["genereaza_dosar"]),
                Data_conceptei = !drow.IsNull("data_conceptei") ? Convert.ToDateTime(drow["data_conceptei"]) : (DateTime?)null,
                ReasonForDelayedEditing = drow["reasonForDelayedEditing"].ToString(),
                IsDocumentTransferred = Convert.ToBoolean(drow["IsDocumentTransferred"]),
                SedintaID = !drow.IsNull("SedintaID") ? Convert.ToInt64(drow["SedintaID"]) : (long?)null,
                Numar_full = drow["numar_full"].ToString(),
                RedactorID = !drow.IsNull("RedactorID") ? Convert.ToInt32(drow["RedactorID"]) : (int?)null,
            };
            // Each mapped row triggers one more nomenclature lookup. Mapping a dossier with, say,
            // 20 documents therefore costs 20 extra lookups.
            NationalNomenclatureController nationalNomenclatureController = new NationalNomenclatureController();
            document.N_Tipdocument = nationalNomenclatureController.Get_N_TipDocumentById(document.Id_tipdocument);
           return document;
        }

        public Document GetById(long documentId)
        {
            try
            {
                DocumentFluxExternController documentFluxExternController = new DocumentFluxExternController();
                SqlClientDocument sqlClientDocument = new SqlClientDocument();
                // The document comes from the data layer's own entity loader, not from
                // CreateDocumentFromRow. Its external flux list is then loaded separately by
                // document id.
                Document document = sqlClientDocument.GetDocumentById(documentId);
                document.DocumentFlux = documentFluxExternController.Get(documentId);
                return document;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Maps every row of the first table without attaching flux records. It returns an empty
        /// list when the dossier has no documents.
        /// </summary>
        public List<Document> GetDocumentObjectsByDossierId(long dossierId)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();

                List<Document> documents = new List<Document>();
                
                DataSet dsDocument = new DataSet();
                dsDocument = sqlClientDocument.GetByDossierId(dossierId);

                foreach (DataRow drow in dsDocument.Tables[0].Rows)
                {
                    Document document = CreateDocumentFromRow(drow);
                   
                    documents.Add(document);
                }
                return documents;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the raw DataSet for documents linked to an execution, without mapping.
        /// </summary>
        public DataSet GetDataSetByExecutionId(long executionId)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();
                return sqlClientDocument.GetByExecutionId(executionId);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetDataSetByDossierId(long dossierId)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();
                return sqlClientDocument.GetByDossierId(dossierId);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// When flux is false, the result matches GetDataSetByDossierId. When true, a different
        /// query limited to documents with flux is used.
        /// </summary>
        public DataSet GetDataSet(long dossierId, bool flux)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();
                DataSet dsDocument = new DataSet();

                if (flux == false)
                {
                    // return all documents
                    return sqlClientDocument.GetByDossierId(dossierId);
                }
                else
                {
                    // return only relevant documents
                    return sqlClientDocument.GetDocumentWithFlux(dossierId);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Same rows as GetDocumentObjectsByDossierId, but each document also gets its external
        /// flux list. That adds one query per document on top of the type lookup.
        /// </summary>
        public List<Document> GetByDosarId(long id_dosar)
        {
            try
            {
                DocumentFluxExternController documentFluxExternController = new DocumentFluxExternController();

                DataSet dsDocument = new DataSet();
                dsDocument = this.GetDataSetByDossierId(id_dosar);

                List<Document> documents = new List<Document>();

                // With zero rows the loop is skipped and an empty list is returned, never null.
                if (dsDocument.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drow in dsDocument.Tables[0].Rows)
                    {
                        Document document = CreateDocumentFromRow(drow);
                        document.DocumentFlux = documentFluxExternController.Get(document.Id_document);
                        
                        documents.Add(document);
                    }
                }
                return documents;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// A document counts as a solution document exactly when the data layer returns a non-null
        /// session id for it.
        /// </summary>
        public bool IsSolutionDocument(long id_document)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();

                return sqlClientDocument.GetDocumentSedintaID(id_document) != null ? true : false;

            }
            catch (Exception)
            {
                throw;
            }
        }

        public bool IsClosingDocument(long id_document)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();

                return sqlClientDocument.IsClosingDocument(id_document);

            }
            catch (Exception)
            {
                throw;
            }
        }

        public bool IsHavingMail(long id_document)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();

                return sqlClientDocument.IsHavingMail(id_document);

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Sends the document's fields to the data layer without returning the new id. Tip is
        /// widened from byte to short when present and passed as null otherwise.
        /// </summary>
        public void Insert(Document document)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();

                sqlClientDocument.Insert(document.Id_dosar,
                                      document.Id_tipdocument,
                                      document.Id_departament,
                                      document.Numar,
                                      document.Data,
                                      document.Genereaza_dosar,
                                      document.Id_parte,
                                      document.Inchis,
                                      document.Descriere,
                                      document.Data_redactare,
                                      document.Id_personal_redactare,
                                      document.Tip != null? (short?)document.Tip:(short?)null,
                                      document.Numar_exemplare,
                                      document.Principal_penalty,
                                      document.Complementary_penalty,
                                      document.ComunicareaHotarari,
                                      document.ConfirmareaInceperii,
                                      document.Data_conceptei,
                                      document.ReasonForDelayedEditing,
                                      document.Creator_id_personal,
                                      document.SedintaID
                                      );
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Delegates to the three-argument overload with no execution id, so the plain insert path
        /// is taken.
        /// </summary>
        public void Insert(Document document, out long id_document)
        {
            try
            {
                this.Insert(document, null, out id_document);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The new key comes back through id_document on both branches.
        /// </summary>
        public void Insert(Document document, Nullable<long> documentExecutionsID, out long id_document)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();
                // A null execution id selects the ordinary insert. Any value selects the overload
                // that also records the execution link.
                if (documentExecutionsID == null)
                {
                    sqlClientDocument.Insert(document, out id_document);
                }
                else
                {
                    //documentul va fi inserat in tabela pentru documentele aferente executarilor
                    sqlClientDocument.Insert(document, documentExecutionsID, out id_document);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Delegates with a null execution id.
        /// </summary>
        public void Update(Document document)
        {
            try
            {
                this.Update(document, null);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Every listed field is written, including Id_sediu_instanta and CodECLI. A Document built
        /// by CreateDocumentFromRow alone would send those two at their default values.
        /// </summary>
        public void Update(Document document, Nullable<long> id_execution)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();

                sqlClientDocument.Update(document.Id_document,
                                      document.Id_tipdocument,
                                      document.Numar,
                                      document.Data,
                                      document.Genereaza_dosar,
                                      document.Id_parte,
                                      document.Inchis,
                                      document.Descriere,
                                      document.Data_redactare,
                                      document.Id_personal_redactare,
                                      document.Numar_exemplare,
                                      document.Tip != null ? (short?)document.Tip : (short?)null,
                                      document.Principal_penalty,
                                      document.Complementary_penalty,
                                      document.ComunicareaHotarari,
                                      document.ConfirmareaInceperii,
                                      document.Data_conceptei,
                                      document.ReasonForDelayedEditing,
                                      id_execution,
                                      document.SedintaID,
                                      document.RedactorID,
                                      document.Id_sediu_instanta,
                                      document.CodECLI
                                      );

            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Reloads the document, marks it as not closed and writes it back through Update. If no
        /// row is found for the id, nothing is changed and no error is raised.
        /// </summary>
        public void ReopenDocument(long id_document)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();
                DataSet ds = new DataSet();
                ds = sqlClientDocument.GetByDocumentId(id_document);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    Document document = CreateDocumentFromRow(ds.Tables[0].Rows[0]);
                    // CreateDocumentFromRow leaves the court seat and ECLI code unset. Copying
                    // them from the stored entity keeps Update from writing defaults over them.
                    Document storedDocument = sqlClientDocument.GetDocumentById(id_document);
                    document.Id_sediu_instanta = storedDocument.Id_sediu_instanta;
                    document.CodECLI = storedDocument.CodECLI;
                    // This flag is the only field changed; every other value is written back as
                    // read.
                    document.Inchis = false;

                    Update(document);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Only Id_document is used; the other fields of the passed document are ignored.
        /// </summary>
        public void Delete(Document document)
        {
            try
            {
                SqlClientDocument sqlClientDocument = new SqlClientDocument();

                sqlClientDocument.Delete(document.Id_document);
            }
            catch (Exception)
            {
                throw;
            }
        }
       
    }
}
