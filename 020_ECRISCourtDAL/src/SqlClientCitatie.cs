/*
 * Reads court summons (citatie) records from v_Citatie, either as a DataSet or as Citatie
 * entities. Every query method first calls PrepareSelect to rebuild the shared _select text with
 * its WHERE 1=1 base. It then appends AND conditions for the filters it has and runs the text
 * through the SqlClientBase helpers. The entity methods read at most the first row and map it
 * column by column in CreateCitatieFromReader. That mapping depends on the exact column order
 * PrepareSelect writes.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using ECRIS.Court.Entities;
using System.Text;

namespace ECRIS.Court.DAL
{
    public class SqlClientCitatie : SqlClientBase
    {
        /// <summary>
        /// Instance-level query buffer. It is replaced by PrepareSelect on every call, so each call
        /// starts from a fresh SELECT and filters from an earlier call do not carry over.
        /// </summary>
        StringBuilder _select;

        #region constructor
        public SqlClientCitatie()
            : base()
        {
        }
        #endregion

        /// <summary>
        /// Metoda returneaza informatiile despre una
        /// sau toate citaţiile.
        /// </summary>
        /// <param name="id_citatie">Id-ul citatiei</param>
        /// <returns>datasetul corespunzator</returns>
        public DataSet Get(long? id_citatie)
        {
            try
            {
                SqlParameter[] prmtr = new SqlParameter[1];
                // Must run before any filter is appended. Without it, _select is null on first use
                // or still holds the previous call's conditions.
                PrepareSelect();

                if (id_citatie.HasValue)
                {
                    _select.Append("AND id_citatie = @id_citatie ");
                    prmtr[0] = new SqlParameter("@id_citatie", id_citatie);
                }                

                // With a null id no condition is added, so all summonses in the view are returned.
                return this.ExecuteDataSet(_select.ToString(), prmtr);
            }
            catch (Exception e)
            {
                throw e;
            }

        }

        /// <summary>
        /// Returns a new, empty Citatie rather than null when no row matches. With a null id there
        /// is no filter, and the first row the view returns is mapped.
        /// </summary>
        public ECRIS.Court.Entities.Citatie GetCitatie(long? id_citatie)
        {
            
            try
            {
                SqlParameter[] prmtr = new SqlParameter[1];
                PrepareSelect();

                if (id_citatie.HasValue)
                {
                    _select.Append("AND id_citatie = @id_citatie ");
                    prmtr[0] = new SqlParameter("@id_citatie", id_citatie);
                }
                SqlDataReader dr = this.ExecuteReader(_select.ToString(), prmtr);
                ECRIS.Court.Entities.Citatie citatie = new ECRIS.Court.Entities.Citatie();
                try
                {
                    // Only the first row is read; any further matching rows are ignored.
                    if (dr.HasRows)
                    {
                        dr.Read();
                        citatie = CreateCitatieFromReader(dr);
                    }
                }
                finally
                {
                    dr.Close();
                }
                return citatie;
            }
            catch (Exception e)
            {
                throw e;
            }

        }

        /// <summary>
        /// Either filter may be null. With both null the first row of the whole view is returned;
        /// with one set, the first match on that column alone.
        /// </summary>
        public ECRIS.Court.Entities.Citatie GetCitatieByCitativIDnParteID(long? id_citativ, long? id_parte)
        {
            try
            {
                SqlParameter[] prmtr = new SqlParameter[2];
                PrepareSelect();

                if (id_citativ.HasValue)
                {
                    _select.Append("AND id_citativ = @id_citativ ");
                    prmtr[0] = new SqlParameter("@id_citativ", id_citativ);
                }

                if (id_parte.HasValue)
                {
                    _select.Append("AND id_parte = @id_parte ");
                    prmtr[1] = new SqlParameter("@id_parte", id_parte);
                }

                // The reader is closed in the finally block below, whether or not mapping throws.
                SqlDataReader dr = this.ExecuteReader(_select.ToString(), prmtr);
                ECRIS.Court.Entities.Citatie citatie = new ECRIS.Court.Entities.Citatie();
                try
                {
                    if (dr.HasRows)
                    {
                        dr.Read();
                        citatie = CreateCitatieFromReader(dr);
                    }
                }
                finally
                {
                    dr.Close();
                }
                return citatie;
            }
            catch (Exception e)
            {
                throw e;
            }

        }

        #region private methods

        /// <summary>
        /// The column order written here is the ordinal contract for CreateCitatieFromReader:
        /// id_citatie is 0, id_citativ is 1, and so on up to exista_text at 21. Inserting or
        /// reordering a column shifts every index after it.
        /// </summary>
        private void PrepareSelect()
        {
            _select = new StringBuilder();

            #region select command
            _select.Append("SELECT ")
                .Append("id_citatie,id_citativ,id_parte,id_participant,id_adresa,id_cale_fisier,")
                .Append("numar,data_expediere,data_primire_dovada,val_amenda,informatii,")
                .Append("chk_intampinare,chk_val_amenda,chk_termen_incunostiintare,chk_adresanecunoscuta,")
                .Append("chk_copieactiune,chk_copiemotive,chk_stampila_unitatii,chkTrimitere,")
                .Append("tip_citatie,a_fost_editat_textul,exista_text ");

            _select.Append("FROM v_Citatie ");
            _select.Append("WHERE 1=1 ");
            #endregion
        }

        /// <summary>
        /// Reads by ordinal, not by name, so the reader must come from the PrepareSelect query.
        /// </summary>
        private Citatie CreateCitatieFromReader(IDataReader dr)
        {
            Citatie _citatie = new Citatie();
            // This is the only column read without a null check, so id_citatie must never be NULL.
            // The typed getters throw InvalidCastException if a column's database type does not
            // match (bigint for GetInt64 here).
            _citatie.Id_citatie = (long)dr.GetInt64(0);
            _citatie.Id_citativ = dr.IsDBNull(1) ? new long?() : dr.GetInt64(1);
            _citatie.Id_parte = dr.IsDBNull(2) ? new long?() : dr.GetInt64(2);
            _citatie.Id_participant = dr.IsDBNull(3) ? new long?() : dr.GetInt64(3);
            _citatie.Id_adresa = dr.IsDBNull(4) ? new long?() : dr.GetInt64(4);
            // GetInt16 requires id_cale_fisier to be a smallint column.
            _citatie.Id_cale_fisier = dr.IsDBNull(5) ? new short?() : dr.GetInt16(5);
            _citatie.Numar = dr.IsDBNull(6) ? new int?() : dr.GetInt32(6);
            _citatie.DataExpediere = dr.IsDBNull(7) ? new DateTime?() : dr.GetDateTime(7);
            _citatie.DataPrimireDovada = dr.IsDBNull(8) ? new DateTime?() : dr.GetDateTime(8);
            _citatie.ValAmenda = dr.IsDBNull(9) ? new decimal?() : dr.GetDecimal(9);
            _citatie.Informatii = dr.IsDBNull(10) ? null : dr.GetString(10);
            // NULL flag columns map to false, so a NULL flag cannot be told apart from a stored
            // false.
            _citatie.ChkIntampinare = dr.IsDBNull(11) ? false : dr.GetBoolean(11);
            _citatie.ChkValAmenda = dr.IsDBNull(12) ? false : dr.GetBoolean(12);
            _citatie.ChkTermenIncunostiintare = dr.IsDBNull(13) ? false : dr.GetBoolean(13);
            _citatie.ChkAdresanecunoscuta = dr.IsDBNull(14) ? false : dr.GetBoolean(14);
            _citatie.ChkCopieactiune = dr.IsDBNull(15) ? false : dr.GetBoolean(15);
            _citatie.ChkCopiemotive = dr.IsDBNull(16) ? false : dr.GetBoolean(16);
            _citatie.ChkStampilaUnitatii = dr.IsDBNull(17) ? false : dr.GetBoolean(17);
            _citatie.ChkTrimitere = dr.IsDBNull(18) ? false : dr.GetBoolean(18);
            // A NULL tip_citatie becomes -1 rather than a nullable value, so callers test for -1
            // to detect a missing type.
            _citatie.TipCitatie = dr.IsDBNull(19) ? -1 : dr.GetInt32(19);
            _citatie.AFostEditatTextul = dr.IsDBNull(20) ? false : dr.GetBoolean(20);
            _citatie.ExistaText = dr.IsDBNull(21) ? false : dr.GetBoolean(21);
            return _citatie;
        }
        #endregion
    }
}
