using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Reflection;
using ECRIS.Court.BusinessLogic;
using ECRIS.Court.Entities;
using Microsoft.ApplicationBlocks.Data;
using Xunit;

namespace Core.Tests
{
    // The parties a bulk import (bulkparte.aspx, 110) has read and checked are saved by
    // ParteController.Insert(List) through BulkParteInsert, all in one transaction. (Under Mono the
    // page cannot read the Excel file itself: it has no OleDb.)
    public class PartiTests
    {
        static string Cs => ConfigurationManager.ConnectionStrings["ConnectionString"].ConnectionString;

        public PartiTests()
        {
            // As DatabaseTests: put back the client configuration Mono's System.Web may have replaced.
            if (ConfigurationManager.ConnectionStrings["ConnectionString"] == null)
                typeof(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic | BindingFlags.Static).SetValue(null,
                    Activator.CreateInstance(typeof(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), true));
        }

        static Parte Party(long dosar, string nume, int calitate, int tip)
        {
            var p = new Parte { Id_dosar = dosar, Nume = nume, Id_tipcalitateparte = calitate, Id_tipclass_fond = 4 };
            p.Parte_detalii.Pf_nume = nume;
            p.Parte_detalii.Id_tiporganizatieparte = tip;
            p.Adresa.AdresaDetalii.Tip_adresa = 2;
            p.Adresa.Adresa = "";
            return p;
        }

        static int Count(string sql) => Convert.ToInt32(SqlHelper.ExecuteScalar(Cs, CommandType.Text, sql));

        [Fact]
        public void ImportedParties_AreSavedWithTheirDetailsAndAddress_OrNoneOfTheirBatchIs()
        {
            long d = Convert.ToInt64(SqlHelper.ExecuteScalar(Cs, CommandType.Text,
                "INSERT INTO Dosar (numar, numar_national, data, data_initiala, id_departament, id_tipcategoriecaz, id_tipstadiuprocesual, id_tipobiectdosar, obiect, creator) " +
                "VALUES (9190, '9190/2/2026', GETDATE(), GETDATE(), 1, 1, 1, 1, N'import', 1) SELECT SCOPE_IDENTITY()"));
            string parti = "(SELECT id_parte FROM Parte WHERE id_dosar = " + d + ")";
            try
            {
                Parte pf = Party(d, "Ionescu I. Dan", 1, 1);
                pf.Parte_detalii.Pf_nume = "Ionescu";
                pf.Parte_detalii.Pf_prenume = "Dan";
                pf.Parte_detalii.Pf_initiala = "I.";
                pf.Completare_tipcalitateparte = "Reclamant";
                pf.Adresa.Este_domiciliu = true;
                pf.Adresa.Se_emit_citatii = true;
                pf.Adresa.Id_judet = 14;
                pf.Adresa.AdresaDetalii.Tip_adresa = 0;
                pf.Adresa.AdresaDetalii.Id_tara = 1;
                pf.Adresa.AdresaDetalii.Localitate = "Cluj-Napoca";
                pf.Adresa.AdresaDetalii.Strada = "Memorandumului";
                pf.Adresa.AdresaDetalii.Numar = "2";
                pf.Adresa.Adresa = "Cluj-Napoca, Memorandumului, nr. 2";
                Assert.Equal(0, new ParteController().Insert(new List<Parte> { pf, Party(d, "SC Import SRL", 2, 2) }));

                DataRow r = SqlHelper.ExecuteDataset(Cs, CommandType.Text,
                    "SELECT p.nume, p.id_tipcalitateparte, p.completare_tipcalitateparte, p.ordine, pd.pf_nume, pd.pf_prenume, pd.pf_initiala, pd.id_tiporganizatieparte, " +
                    "a.adresa, a.este_domiciliu, a.se_emit_citatii, a.id_judet, ad.tip_adresa, ad.id_tara, ad.localitate, ad.strada, ad.numar " +
                    "FROM Parte p INNER JOIN Parte_Detalii pd ON pd.id_parte = p.id_parte INNER JOIN Adresa a ON a.id_parte = p.id_parte " +
                    "INNER JOIN Adresa_Detalii ad ON ad.id_adresa = a.id_adresa WHERE p.id_dosar = " + d + " AND p.ordine = 1").Tables[0].Rows[0];
                Assert.Equal("Ionescu I. Dan|1|Reclamant|1|Ionescu|Dan|I.|1|Cluj-Napoca, Memorandumului, nr. 2|True|True|14|0|1|Cluj-Napoca|Memorandumului|2",
                    string.Join("|", r.ItemArray));
                Assert.Equal("SC Import SRL|2|2", string.Join("|", SqlHelper.ExecuteDataset(Cs, CommandType.Text,
                    "SELECT p.nume, p.ordine, ad.tip_adresa FROM Parte p INNER JOIN Adresa a ON a.id_parte = p.id_parte " +
                    "INNER JOIN Adresa_Detalii ad ON ad.id_adresa = a.id_adresa WHERE p.id_dosar = " + d + " AND p.ordine = 2").Tables[0].Rows[0].ItemArray));

                // A party the database refuses (without a name) takes the rest of its batch with it.
                Assert.ThrowsAny<Exception>(() => new ParteController().Insert(new List<Parte> { Party(d, "Popa Ana", 1, 1), Party(d, null, 1, 1) }));
                Assert.Equal(2, Count("SELECT COUNT(*) FROM Parte WHERE id_dosar = " + d));
            }
            finally
            {
                SqlHelper.ExecuteNonQuery(Cs, CommandType.Text,
                    "DELETE FROM Adresa_Detalii WHERE id_adresa IN (SELECT id_adresa FROM Adresa WHERE id_parte IN " + parti + ") " +
                    "DELETE FROM Adresa WHERE id_parte IN " + parti + " DELETE FROM Parte_Detalii WHERE id_parte IN " + parti + " " +
                    "DELETE FROM Parte WHERE id_dosar = " + d + " DELETE FROM Dosar WHERE id_dosar = " + d);
            }
        }
    }
}
