/*
 * Fetches citation records through SqlClientCitatie, which returns Citatie objects itself, so each
 * public getter only creates the data-access object, forwards its ids and rethrows any exception
 * with throw;. CreateDossierFromRow holds the row-to-Citatie mapping rules: nullable columns
 * become null, flag columns become false, and a missing citation type becomes -1.
 */
using System;
using System.Data;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;
using System.Data.SqlClient;
using System.Resources;

namespace ECRIS.Court.BusinessLogic
{
    public class CitationController
    {
        private Citatie CreateDossierFromRow(DataRow drow)
        {
            Citatie citatie = new Citatie();
            citatie.Id_citatie = Convert.ToInt64(drow["id_citatie"]);
            // Each nullable id follows the same pattern: DBNull maps to null, otherwise the value
            // is converted; the cast to long? lets both branches of the conditional share one
            // type.
            citatie.Id_citativ = drow.IsNull("id_citativ") == false ? (long?)Convert.ToInt64(drow["id_citativ"]) : null;
            citatie.Id_parte = drow.IsNull("id_parte") == false ? (long?) Convert.ToInt64(drow["id_parte"]) : null;
            citatie.Id_participant = drow.IsNull("id_participant") == false ? (long?)Convert.ToInt64(drow["id_participant"]) : null;
            citatie.Id_adresa = drow.IsNull("id_adresa") == false ? (long?)Convert.ToInt64(drow["id_adresa"]) : null;
            // The file path id is read as a 16-bit value, so a stored value outside the short
            // range makes Convert.ToInt16 throw OverflowException.
            citatie.Id_cale_fisier = drow.IsNull("id_cale_fisier") == false ? (short?)Convert.ToInt16(drow["id_cale_fisier"]) : null;
            citatie.Numar = drow.IsNull("numar") == false ? (int?)Convert.ToInt32(drow["numar"]) : null;
            citatie.DataExpediere = drow.IsNull("data_expediere") == false ? (DateTime ?)Convert.ToDateTime(drow["data_expediere"]) : null;
            citatie.DataPrimireDovada = drow.IsNull("data_primire_dovada") == false ? (DateTime?)Convert.ToDateTime(drow["data_primire_dovada"]) : null;
            citatie.ValAmenda = drow.IsNull("val_amenda") == false ? (decimal?)Convert.ToDecimal(drow["val_amenda"]) : null;
            // Unlike columns read with ToString, a null Informatii stays null instead of becoming
            // an empty string.
            citatie.Informatii = drow.IsNull("informatii") == true ? null : Convert.ToString(drow["informatii"]);
            // Flags are plain bool: the && short-circuits, so a DBNull column gives false without
            // reaching Convert.ToBoolean, which would throw on DBNull; for example, a null
            // chk_intampinare yields false and a stored 1 yields true.
            citatie.ChkIntampinare = drow.IsNull("chk_intampinare") == false && Convert.ToBoolean(drow["chk_intampinare"]);
            citatie.ChkValAmenda = drow.IsNull("chk_val_amenda") == false && Convert.ToBoolean(drow["chk_val_amenda"]);
            citatie.ChkTermenIncunostiintare = drow.IsNull("chk_termen_incunostiintare") == false && Convert.ToBoolean(drow["chk_termen_incunostiintare"]);
            citatie.ChkAdresanecunoscuta = drow.IsNull("chk_adresanecunoscuta") == false && Convert.ToBoolean(drow["chk_adresanecunoscuta"]);
            citatie.ChkCopieactiune = drow.IsNull("chk_copieactiune") == false && Convert.ToBoolean(drow["chk_copieactiune"]);
            citatie.ChkCopiemotive = drow.IsNull("chk_copiemotive") == false && Convert.ToBoolean(drow["chk_copiemotive"]);
            citatie.ChkStampilaUnitatii = drow.IsNull("chk_stampila_unitatii") == false && Convert.ToBoolean(drow["chk_stampila_unitatii"]);
            citatie.ChkTrimitere = drow.IsNull("chkTrimitere") == false && Convert.ToBoolean(drow["chkTrimitere"]);
            // The type column maps DBNull to -1 instead of null, so callers see -1 for a citation
            // with no type.
            citatie.TipCitatie = drow.IsNull("tip_citatie") == true ? -1 : Convert.ToInt32(drow["tip_citatie"]);
            citatie.AFostEditatTextul = drow.IsNull("a_fost_editat_textul") == false && Convert.ToBoolean(drow["a_fost_editat_textul"]);
            citatie.ExistaText = drow.IsNull("exista_text") == false && Convert.ToBoolean(drow["exista_text"]);
            return citatie;
        }

        /// <summary>
        /// Get the Citatie object by its ID
        /// </summary>
        /// <param name="id_citatie">Citatie id</param>
        /// <returns>Citatie object</returns>
        public Citatie GetCitatieObjectById(long id_citatie)
        {
            try
            {
                SqlClientCitatie sca = new SqlClientCitatie();
                // The Citatie is built by the data layer, not by CreateDossierFromRow, which is
                // private to this class.
                return sca.GetCitatie(id_citatie);
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Get the Citatie object by its id_citativ and id_parte.
        /// </summary>
        /// <returns>Citatie object.</returns>
        public Citatie GetCitatieObjectByCitativIDnParteID(long? id_citativ, long? id_parte)
        {
            try
            {
                SqlClientCitatie sca = new SqlClientCitatie();
                // Both ids are nullable and are forwarded as given, nulls included.
                return sca.GetCitatieByCitativIDnParteID(id_citativ, id_parte);
            }
            catch (Exception ex)
            {
                throw;
            }
        }
    }
}
