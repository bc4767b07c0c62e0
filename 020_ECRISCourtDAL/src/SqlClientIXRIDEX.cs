/*
 * Writes rows to the dbo.BPI_CererePublicare and dbo.BPI_DovadaPublicare tables and asks the
 * database whether a dossier is IXRIDEX-enabled, all through parameterized SQL text run by the
 * inherited ExecuteScalar. A proof row is not linked by an id the caller supplies: its insert
 * looks up the stored request by the original message GUID. AdaugaCerere for that message
 * therefore has to have run before AdaugaDovada, or nothing is inserted and false comes back.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using ECRIS.Court.Entities;

namespace ECRIS.Court.DAL
{
    public class SqlClientIxridex : SqlClientBase
    {
        private static string CerereInsertSQL = @"INSERT INTO dbo.BPI_CererePublicare 
(IdDosar, IdMesaj, Status, TipCerere, DataCreare, DataUltimeiModificari, Cerere)
VALUES (@id_dosar, @id_mesaj, @status, @tip, @datacreare, @datamodificare, @cerere)";

        /// <summary>
        /// Yields a single scalar from the database function, and DossierIsIxridexEnabled counts
        /// only the value 1 as enabled.
        /// </summary>
        private static string DossierIsIxridexEnabledSQL = "SELECT dbo.fn_BL_IXRIDEXEnabled(@id_dosar)";

        private static string DovadaInsertSQL = @"INSERT INTO dbo.BPI_DovadaPublicare 
(NumarInregistrare, DataInregistrare, NumarPublicare, DataPublicare, DataTransmitere, NumarDovada, DataDovada, Dovada, IdCererePublicare, IdMesajOriginal) 
SELECT @NumarInregistrare, @DataInregistrare, @NumarPublicare, @DataPublicare, @DataTransmitere, @NumarDovada, @DataDovada, @Dovada, C.id, C.idMesaj 
FROM dbo.BPI_CererePublicare AS C 
WHERE C.IdMesaj = @IdMesajOriginal;
SELECT @@ROWCOUNT";

        /// <summary>
        /// Runs the insert through ExecuteScalar and discards the result, so the caller gets no row
        /// id back.
        /// </summary>
        public void AdaugaCerere(long id_dosar, Guid id_mesaj, BPIStatusCerere status, BPITipCerere tip, DateTime dataCreare, byte[] cerere)
        {
            
            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(new SqlParameter("@id_dosar", id_dosar));
            parameters.Add(new SqlParameter("@id_mesaj", id_mesaj));
            parameters.Add(new SqlParameter("@status", status));
            parameters.Add(new SqlParameter("@tip", tip));
            parameters.Add(new SqlParameter("@datacreare", dataCreare));
            // The creation time is bound to both date columns, so a new request starts with equal
            // creation and last-modification dates.
            parameters.Add(new SqlParameter("@datamodificare", dataCreare));
            parameters.Add(new SqlParameter("@cerere", cerere));
            ExecuteScalar(CerereInsertSQL, parameters.ToArray());
        }

        public bool DossierIsIxridexEnabled(long id_dosar)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(new SqlParameter("@id_dosar", id_dosar));
            object result = ExecuteScalar(DossierIsIxridexEnabledSQL, parameters.ToArray());
            // Convert.ToInt32 turns a null reference into 0, which gives false; any value other
            // than 1 also gives false.
            int value = Convert.ToInt32(result);
            return value == 1;
        }

        public bool AdaugaDovada(
            int numarInregistrare, 
            DateTime dataInregistrare,
            int numarPublicare,
            DateTime dataPublicare,
            DateTime dataTransmitere,
            int numarDovada,
            DateTime dataDovada,
            Guid idMesajOriginal,
            byte[] dovada)
        {
            List<SqlParameter> parameters = new List<SqlParameter>();
            parameters.Add(new SqlParameter("@NumarInregistrare", numarInregistrare));
            parameters.Add(new SqlParameter("@DataInregistrare", dataInregistrare));
            parameters.Add(new SqlParameter("@NumarPublicare", numarPublicare));
            parameters.Add(new SqlParameter("@DataPublicare", dataPublicare));
            parameters.Add(new SqlParameter("@DataTransmitere", dataTransmitere));
            parameters.Add(new SqlParameter("@NumarDovada", numarDovada));
            parameters.Add(new SqlParameter("@DataDovada", dataDovada));
            parameters.Add(new SqlParameter("@Dovada", dovada));
            parameters.Add(new SqlParameter("@IdMesajOriginal", idMesajOriginal));
            object result = ExecuteScalar(DovadaInsertSQL, parameters.ToArray());
            // For example, one stored request with that message GUID gives 1 and true, and none
            // gives 0 and false with no row inserted. Two matching requests give 2 and false, even
            // though two rows were written.
            int value = Convert.ToInt32(result);
            return value == 1;
        }
    }
}
