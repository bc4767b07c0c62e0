/*
 * Reads and updates court address data from two views: v_Adresa holds the summary address line and
 * its links to a party or participant, and v_Adresa_Detalii holds the street-level fields. Get and
 * GetAddressWithAddressDetails build their WHERE clause from whichever optional filters are given.
 * GetAddressDetails reads one address's details by id. UpdateAdresaDetalii writes those details
 * back through a stored procedure. All methods use the ConnectionString and helpers inherited from
 * SqlClientBase.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using ECRIS.Court.Entities;
using System.Text;


namespace ECRIS.Court.DAL
{
    public class SqlClientAddress : SqlClientBase
    {
        public DataSet Get(long? id_adresa, long? id_participant, long? id_parte, bool? este_domiciliu)
        {
            try
            {
                // Each slot belongs to one filter, so its position never moves. Slots for filters
                // that are not given stay null, and SqlHelper skips null entries when it attaches
                // parameters.
                SqlParameter[] prmtr = new SqlParameter[4];
                StringBuilder sqlText = new StringBuilder();

                sqlText.Append("SELECT id_adresa, ");
                sqlText.Append("este_domiciliu, ");
                sqlText.Append("adresa, ");
                sqlText.Append("id_parte, ");
                sqlText.Append("id_judet, ");
                sqlText.Append("se_emit_citatii, ");
                sqlText.Append("id_participant ");
                // NOLOCK reads without taking shared locks, so rows still inside uncommitted
                // transactions can appear in the result.
                sqlText.Append("FROM v_Adresa WITH (NOLOCK) ");
                // A condition that is always true lets every optional filter below start with AND,
                // whichever filters are present.
                sqlText.Append("WHERE 1=1 ");
                if (id_adresa.HasValue)
                {
                    prmtr[0] = new SqlParameter("@id_adresa", id_adresa.Value);
                    sqlText.Append("AND id_adresa = @id_adresa ");
                }
                if (id_participant.HasValue)
                {
                    prmtr[1] = new SqlParameter("@id_participant", id_participant.Value);
                    sqlText.Append("AND id_participant = @id_participant ");
                }
                if (id_parte.HasValue)
                {
                    prmtr[2] = new SqlParameter("@id_parte", id_parte.Value);
                    sqlText.Append("AND id_parte = @id_parte ");
                }
                if (este_domiciliu.HasValue)
                {
                    prmtr[3] = new SqlParameter("@este_domiciliu", este_domiciliu.Value);
                    sqlText.Append("AND este_domiciliu = @este_domiciliu ");
                }

                // The SQL text and the parameter array grow in step: a parameter is only set when
                // its AND condition was appended.
                return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlText.ToString(), prmtr);
            }
            catch (Exception)
            {

                throw;
            }
        }

        /// <summary>
        /// Metoda returneaza detaliile unei adrese dupa id
        /// </summary>
        public DataSet GetAddressDetails(long id_adresa)
        {
            try
            {
                // Same single-filter pattern as Get, but here the id is required, so the WHERE
                // clause is fixed.
                SqlParameter[] prmtr = new SqlParameter[1];
                StringBuilder sqlText = new StringBuilder();

                sqlText.Append("SELECT nume_penitenciar, ");
                sqlText.Append("id_institutie_penitenciar, ");
                sqlText.Append("tip_adresa, ");
                sqlText.Append("cod_postal, ");
                sqlText.Append("id_tara, ");
                sqlText.Append("localitate, ");
                sqlText.Append("sector, ");
                sqlText.Append("apartament, ");
                sqlText.Append("etaj, ");
                sqlText.Append("scara, ");
                sqlText.Append("bloc, ");
                sqlText.Append("strada, ");
                sqlText.Append("numar, ");
                sqlText.Append("id_adresa ");
                sqlText.Append("FROM v_Adresa_Detalii WITH (NOLOCK) ");
                sqlText.Append("WHERE id_adresa = @id_adresa ");
                prmtr[0] = new SqlParameter("@id_adresa", id_adresa);

                // An id with no detail row gives a DataSet with one empty table.
                return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlText.ToString(), prmtr);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Takes the same filters as Get but adds the detail columns through an inner join.
        /// Addresses that have no row in v_Adresa_Detalii are therefore left out, unlike Get, which
        /// returns them.
        /// </summary>
        public DataSet GetAddressWithAddressDetails(long? id_adresa, long? id_participant, long? id_parte, bool? este_domiciliu)
        {
            try
            {
                SqlParameter[] prmtr = new SqlParameter[4];
                StringBuilder sqlText = new StringBuilder();

                sqlText.Append("SELECT v_Adresa.id_adresa, ");
                sqlText.Append("v_Adresa.este_domiciliu, ");
                sqlText.Append("v_Adresa.adresa, ");
                sqlText.Append("v_Adresa.id_parte, ");
                sqlText.Append("v_Adresa.id_judet, ");
                sqlText.Append("v_Adresa.se_emit_citatii, ");
                sqlText.Append("v_Adresa.id_participant, ");
                sqlText.Append("v_Adresa_Detalii.id_tara, ");
                sqlText.Append("v_Adresa_Detalii.localitate, ");
                sqlText.Append("v_Adresa_Detalii.id_institutie_penitenciar, ");
                sqlText.Append("v_Adresa_Detalii.nume_penitenciar, ");
                sqlText.Append("v_Adresa_Detalii.cod_postal, ");
                sqlText.Append("v_Adresa_Detalii.sector, ");
                sqlText.Append("v_Adresa_Detalii.apartament, ");
                sqlText.Append("v_Adresa_Detalii.tip_adresa, ");
                sqlText.Append("v_Adresa_Detalii.etaj, ");
                sqlText.Append("v_Adresa_Detalii.scara, ");
                sqlText.Append("v_Adresa_Detalii.bloc, ");
                sqlText.Append("v_Adresa_Detalii.strada, ");
                sqlText.Append("v_Adresa_Detalii.numar ");
                sqlText.Append("FROM v_Adresa WITH (NOLOCK) ");
                // Both views expose id_adresa, so that column is written with its view name in the
                // select list and in the filter below.
                sqlText.Append("INNER JOIN v_Adresa_Detalii WITH (NOLOCK) ON v_Adresa.id_adresa = v_Adresa_Detalii.id_adresa ");
                sqlText.Append("WHERE 1=1 ");
                if (id_adresa.HasValue)
                {
                    prmtr[0] = new SqlParameter("@id_adresa", id_adresa.Value);
                    sqlText.Append("AND v_Adresa.id_adresa = @id_adresa ");
                }
                if (id_participant.HasValue)
                {
                    prmtr[1] = new SqlParameter("@id_participant", id_participant.Value);
                    // This filter and the two after it name their columns without a view prefix.
                    sqlText.Append("AND id_participant = @id_participant ");
                }
                if (id_parte.HasValue)
                {
                    prmtr[2] = new SqlParameter("@id_parte", id_parte.Value);
                    sqlText.Append("AND id_parte = @id_parte ");
                }
                if (este_domiciliu.HasValue)
                {
                    prmtr[3] = new SqlParameter("@este_domiciliu", este_domiciliu.Value);
                    sqlText.Append("AND este_domiciliu = @este_domiciliu ");
                }
               
                return SqlHelper.ExecuteDataset(ConnectionString, CommandType.Text, sqlText.ToString(), prmtr);
            }
            catch (Exception)
            {
                throw;
            }
        }
        /// <summary>
        /// Modifica detaliile unei adrese
        /// </summary>
        public int UpdateAdresaDetalii( long id_adresa, string strada, string numar, string bloc, string scara, string etaj, string apartament, string sector, string localitate, int? id_tara, string cod_postal, int? tip_adresa, int? id_institutie_penitenciar, string nume_penitenciar)
        {
            try
            {
                // The array is filled in full, with no null slots. Null strings and null nullable
                // ints are passed through as given.
                SqlParameter[] prmt = new SqlParameter[14];
                prmt[0] = new SqlParameter("@id_adresa", id_adresa);
                prmt[1] = new SqlParameter("@strada", strada);
                prmt[2] = new SqlParameter("@numar", numar);
                prmt[3] = new SqlParameter("@bloc", bloc);
                prmt[4] = new SqlParameter("@scara", scara);
                prmt[5] = new SqlParameter("@etaj", etaj);
                prmt[6] = new SqlParameter("@apartament", apartament);
                prmt[7] = new SqlParameter("@sector", sector);
                prmt[8] = new SqlParameter("@localitate", localitate);
                prmt[9] = new SqlParameter("@id_tara", id_tara);
                prmt[10] = new SqlParameter("@cod_postal", cod_postal);
                prmt[11] = new SqlParameter("@tip_adresa", tip_adresa);
                prmt[12] = new SqlParameter("@id_institutie_penitenciar", id_institutie_penitenciar);
                prmt[13] = new SqlParameter("@nume_penitenciar", nume_penitenciar);

                // The return value is whatever ExecuteProcedure in SqlClientBase reports for
                // sp_Adresa_Detalii_Modifica.
                return this.ExecuteProcedure("sp_Adresa_Detalii_Modifica", prmt);
            }
            catch (Exception)
            {
                throw;
            }
        }

    }
}
