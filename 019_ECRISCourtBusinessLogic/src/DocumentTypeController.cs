/*
 * Reads document type lists and flags from SqlClientDocumentType. It also holds a process-wide
 * cache of the type ids that close a dossier. Initialize fills that static cache, and
 * IsDocumentTypeThatCloseADossier only searches it. Initialize must therefore run first, or every
 * type is reported as not closing. The instance methods query the database on each call and keep
 * nothing.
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
    public class DocumentTypeController
    {
        private DocumentType CreateDocumentTypeFromRow(DataRow drow)
        {
            DocumentType documentType = new DocumentType()
            {   Id = Convert.ToInt32(drow["id"]),
                Nume = Convert.ToString(drow["nume"])
            };
            return documentType;
        }

        /// <summary>
        /// Shared by all callers in the process. Entries carry only an Id; Nume is never filled
        /// here.
        /// </summary>
        private static List<DocumentType> DocumentTypesThatCloseADossier = new List<DocumentType>();

        /// <summary>
        /// Each call appends to the cache without clearing it. Calling it again adds duplicate ids,
        /// which leaves the lookup result unchanged.
        /// </summary>
        public static void Initialize()
        {
            SqlClientDocumentType sqlClientDocumentType = new SqlClientDocumentType();
            DataSet dataSet = sqlClientDocumentType.GetDocumentTypesThatCloseADossier();

            // A null DataSet or one with no tables leaves the cache as it was.
            if (dataSet != null && dataSet.Tables.Count > 0)
            {
                DocumentType documentType;
                foreach (DataRow drow in dataSet.Tables[0].Rows)
                {
                    documentType = new DocumentType();
                    documentType.Id = Convert.ToInt32(drow["id"]);

                    DocumentTypesThatCloseADossier.Add(documentType);
                }
            }
        }

        /// <summary>
        /// filterType chooses the query family and type chooses its direction. Zero means incoming
        /// and any other value means outgoing. For example, Get(0, 2) calls GetIncomingIncheiere
        /// and Get(5, 9) calls GetOutgoingIns.
        /// </summary>
        public List<DocumentType> Get(int type, short filterType)
        {
            List<DocumentType> documentTypes = new List<DocumentType>();
            SqlClientDocumentType sqlClient = new SqlClientDocumentType();
            DataSet dataSet;
            // Any filterType other than 1 or 2, including 0 or negative values, falls through to
            // the Ins queries.
            if(filterType == 1)
            {
                dataSet = type == 0 ? sqlClient.GetIncomingExecutari() : sqlClient.GetOutgoingExecutari();
            }
            else if (filterType == 2)
            {
                dataSet = type == 0 ? sqlClient.GetIncomingIncheiere() : sqlClient.GetOutgoingIncheiere();
            }
            else 
            {
                dataSet = type == 0 ? sqlClient.GetIncomingIns() : sqlClient.GetOutgoingIns();
            }
            // Assumes the query returned at least one table; each of its rows becomes one
            // DocumentType with id and name.
            foreach (DataRow drow in dataSet.Tables[0].Rows)
            {
                DocumentType documentType = CreateDocumentTypeFromRow(drow);
                documentTypes.Add(documentType);
            }
            return documentTypes;
        }

        public bool IsWarrantDocumentType(long documentTypeID)
        {
            SqlClientDocumentType sqlClient = new SqlClientDocumentType();
            return sqlClient.IsWarrantDocumentType(documentTypeID);
        }

        public Nullable<byte> GetDocumentIncomingOutgoingType(long documentTypeID)
        {
            SqlClientDocumentType sqlClient = new SqlClientDocumentType();
            return sqlClient.GetDocumentIncomingOutgoingType(documentTypeID);
        }

        public bool IsWithRegistryType(long documentTypeID)
        {
            SqlClientDocumentType sqlClient = new SqlClientDocumentType();
            return sqlClient.IsWithRegistryType(documentTypeID);
        }

        public bool IsForMailSending(long documentTypeID, long tipObiectDosarID)
        {
            SqlClientDocumentType sqlClient = new SqlClientDocumentType();
            return sqlClient.IsForMailSending(documentTypeID, tipObiectDosarID);
        }

        /// <summary>
        /// Runs a linear scan over the cache filled by Initialize. It returns true on the first
        /// matching id, and false when nothing matches or the cache is still empty.
        /// </summary>
        public static bool IsDocumentTypeThatCloseADossier(int id_tipdocument)
        {
            foreach (DocumentType documentType in DocumentTypesThatCloseADossier)
            {
                if (documentType.Id == id_tipdocument)
                {
                    return true;
                } 
            }
            return false;
        }
    }
}
