/*
 * Passes a document's closing and reopening details to the data layer as one history record and
 * returns the data layer's integer result unchanged.
 */
using System;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;

namespace ECRIS.Court.BusinessLogic
{
    public class DocumentReopeningHistoryController
    {
        public int Insert(DocumentReopeningHistory documentHistory)
        {
            try
            {
                SqlClientDocumentReopeningHistory sqlClietDocumentReopeningHistory = new SqlClientDocumentReopeningHistory();
                
                // All seven fields are sent as they stand on the entity. Nothing is checked or
                // defaulted here.
                return sqlClietDocumentReopeningHistory.Insert(
                                documentHistory.Id_Document,
                                documentHistory.Id_personal_Inchidere,
                                documentHistory.Data_Inchidere,
                                documentHistory.Id_personal_ReDeschidere,
                                documentHistory.Data_Redeschidere,
                                documentHistory.Motiv_Redeschidere,
                                documentHistory.IsReopening
                                );
            }
            catch (Exception)
            {
                throw;
            }
        }

    }
}
