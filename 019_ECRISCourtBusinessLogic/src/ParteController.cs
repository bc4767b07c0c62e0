/*
 * Wraps SqlClientParte to read, update and insert the parties of a dossier, and maps the returned
 * DataSet rows into Parte, ParteDetalii and ParteCetatenie objects. Every public method creates
 * its own client, and the class has no fields, so calls share no state and can come in any order.
 * Read methods either hand back the raw DataSet or map rows from its first table through the
 * private Create...FromRow helpers, which turn DBNull into null or an empty string. The composite
 * getters chain queries: the party row comes first, and its details and citizenships are fetched
 * only when that row exists. Each catch block uses a bare throw, so exceptions reach the caller
 * unchanged with their original stack trace.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;

using ECRIS.Court.DAL;
using ECRIS.Court.Entities;

namespace ECRIS.Court.BusinessLogic
{
    public class ParteController
    {
        #region get

        /// <summary>
        /// Calls the same client.Get used by the filtered getters below, but with null for both the
        /// dossier argument and the party argument, and returns the DataSet without mapping it.
        /// </summary>
        public DataSet GetAll()
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.Get(null, null);
            }
            catch (Exception)
            {
                // A bare throw rethrows the caught exception unchanged, so this try/catch, like
                // the others in the class, does not change what the caller sees.
                throw;
            }
        }

        /// <summary>
        /// Passes the dossier id as the first argument to client.Get and no party id.
        /// GetParteObjectsByDosarId runs this same query and maps the rows into Parte objects.
        /// </summary>
        public DataSet GetDataSetByDosarId(long id_dosar)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.Get(id_dosar, null);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetParteInDosar(long id_dosar)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.GetParteInDosar(id_dosar);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Fetches details by dossier, with the party argument null. GetParteDetaliiObject uses the
        /// same client call the other way round: a null dossier and a party id.
        /// </summary>
        public DataSet GetParteDetaliiDataSet(long id_dosar)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.GetParteDetails(id_dosar, null);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetParteDataSet(long id_dosar)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.GetParti(id_dosar);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Only Tables[0] is read. If the query matches no rows, the result is an empty list, never
        /// null. Each row is mapped on its own by CreateParteFromRow, so one row with DBNull in
        /// id_parte or ordine makes the whole call throw.
        /// </summary>
        public List<Parte> GetParteObjectsByDosarId(long id_dosar)
        {
            try
            {
                List<Parte> list = new List<Parte>();
                SqlClientParte client = new SqlClientParte();
                DataSet dataSet = client.Get(id_dosar, null);
                if (dataSet.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow row in dataSet.Tables[0].Rows)
                    {
                        Parte parte = CreateParteFromRow(row);
                        list.Add(parte);
                    }
                }

                return list;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns null when the details query gives no row. When it gives several, only the first
        /// row is mapped.
        /// </summary>
        public Parte.ParteDetalii GetParteDetaliiObject(long id_parte)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                DataSet dataSet = client.GetParteDetails(null, id_parte);
                Parte.ParteDetalii parteDetalii = null;

                if (dataSet.Tables[0].Rows.Count > 0)
                {
                    parteDetalii = CreateParteDetaliiFromRow(dataSet.Tables[0].Rows[0]);
                }

                return parteDetalii;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Looks a party up by id through the party argument of client.Get. It returns null when
        /// there is no match and maps only the first row. Details and citizenships are left out.
        /// </summary>
        public Parte GetParteObjectById(long id_parte)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                DataSet dataSet = client.Get(null, id_parte);
                Parte parte = null;

                if (dataSet.Tables[0].Rows.Count > 0)
                {
                    parte = CreateParteFromRow(dataSet.Tables[0].Rows[0]);
                }

                return parte;
            }
            catch (Exception)
            {
                throw;
            }

        }

        /// <summary>
        /// Two queries on one client: the party row, then its details, filtered by both the party's
        /// own Id_dosar and its Id. If the first query finds nothing, the second never runs and the
        /// result is null.
        /// </summary>
        public Parte GetParteObjectWithDetails(long id_parte)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                DataSet dataSet = client.Get(null, id_parte);
                Parte parte = null;

                if (dataSet.Tables[0].Rows.Count > 0)
                {
                    parte = CreateParteFromRow(dataSet.Tables[0].Rows[0]);
                    // Clears the party query's rows before the variable is pointed at the details
                    // result. The party has already been copied out into the new Parte, so nothing
                    // is lost.
                    dataSet.Clear();
                    dataSet = client.GetParteDetails(parte.Id_dosar, parte.Id);
                    // Rows[0] is read without a row count check. Once a party exists, its details
                    // query must return at least one row, or this line throws.
                    parte.Parte_detalii = CreateParteDetaliiFromRow(dataSet.Tables[0].Rows[0]);
                }

                return parte;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Runs three queries in a fixed order: party, then details, then citizenships. The last
        /// two run only when the party row exists. Unlike GetParteObjectWithDetails, the details
        /// query here passes a null dossier and filters by party id alone.
        /// </summary>
        public Parte GetFullParteObject(long id_parte)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                DataSet dataSet = client.Get(null, id_parte);
                Parte parte = null;

                if (dataSet.Tables[0].Rows.Count > 0)
                {
                    parte = CreateParteFromRow(dataSet.Tables[0].Rows[0]);
                    dataSet.Clear();

                    dataSet = client.GetParteDetails(null, id_parte);
                    parte.Parte_detalii = CreateParteDetaliiFromRow(dataSet.Tables[0].Rows[0]);
                    dataSet.Clear();

                    // The party id goes in the first argument of GetParteCetatenie, and the second
                    // argument is null.
                    dataSet = client.GetParteCetatenie(id_parte, null);

                    // When no citizenship rows come back, Parte_Cetatenie is not assigned here and
                    // keeps whatever value a newly built Parte has. A new list is made only when
                    // at least one row exists.
                    if (dataSet.Tables[0].Rows.Count > 0)
                    {
                        parte.Parte_Cetatenie = new List<Parte.ParteCetatenie>();
                        foreach (DataRow row in dataSet.Tables[0].Rows)
                        {
                            parte.Parte_Cetatenie.Add(CreateParteCetatenieFromRow(row));
                        }
                    }
                }

                return parte;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion

        /// <summary>
        /// Casting the nullable Id_tipcalitateparte and Id_tipclass_fond to int throws
        /// InvalidOperationException when either has no value. Both must be set before this is
        /// called.
        /// </summary>
        public void UpdateQuality(Parte parte)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                client.UpdateQuality(parte.Id, (int) parte.Id_tipcalitateparte, (int) parte.Id_tipclass_fond);
            }
            catch (Exception)
            {
                throw;
            }
        }

        #region update
        /// <summary>
        /// Returns whatever the client reports for the update. Parte_detalii and AdresaDetalii must
        /// be non-null, or building the arguments throws a NullReferenceException. The argument
        /// order must match the client signature exactly, the address's text coming after
        /// Apartament.
        /// </summary>
        public int Update(Parte parte, Address address)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.Update(parte.Id_dosar, parte.Id, address.Id_adresa, parte.Id_tipcalitateparte,
                    parte.Completare_tipcalitateparte, parte.Parte_detalii.Id_tiporganizatieparte, parte.Parte_detalii.Pf_nume,
                    parte.Parte_detalii.Pf_initiala, parte.Parte_detalii.Pf_prenume, parte.Nume, address.Id_judet, address.AdresaDetalii.Localitate,
                    address.AdresaDetalii.Sector, address.AdresaDetalii.Strada, address.AdresaDetalii.Numar, address.AdresaDetalii.Bloc, address.AdresaDetalii.Scara,
                    address.AdresaDetalii.Etaj, address.AdresaDetalii.Apartament, address.Adresa, address.AdresaDetalii.Id_tara, address.Se_emit_citatii, address.Este_domiciliu,
                    parte.Id_tipnumaridentificare, parte.Numar_identificare, parte.Ordine, address.AdresaDetalii.Cod_postal, address.AdresaDetalii.Tip_adresa,
                    address.AdresaDetalii.Id_institutie_penitenciar, address.AdresaDetalii.Nume_penitenciar,
                    parte.Parte_detalii.Loc_nastere, parte.Parte_detalii.Id_judet_nastere, parte.Parte_detalii.Minor, parte.Parte_detalii.Sex,
                    parte.Parte_detalii.Data_nastere, parte.Parte_detalii.Nume_tata, parte.Parte_detalii.Nume_mama, parte.Parte_detalii.Judecat_in_arest,
                    parte.Parte_detalii.JudecatInArestDays, parte.Parte_detalii.JudecatInArestMonths, parte.Parte_detalii.JudecatInArestYears,
                    parte.Parte_detalii.FiscalCriminalRecord, parte.ModeOfParticipation, parte.ModeOfInfractions, parte.Id_tipclass_fond, parte.Parte_detalii.EvdetPrisonerId);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Parte_Cetatenie is enumerated with no null check, so it must be a list, though it may be
        /// empty. Parte_detalii is dereferenced for every other argument, so it must be non-null as
        /// well.
        /// </summary>
        public int UpdateParteDetalii(Parte parte)
        {
            try
            {
                // Collects the citizenship type ids into one comma-separated string with a
                // trailing comma. Ids 1 and 5 give "1,5,". An empty list gives string.Empty.
                string cetatenie = string.Empty;

                foreach (Parte.ParteCetatenie parteCetatenie in parte.Parte_Cetatenie)
                {
                    cetatenie += parteCetatenie.Id_tipcetatenie.ToString() + ",";
                }

                SqlClientParte client = new SqlClientParte();
                // The Stagiu_militar argument is a byte? widened to int?. A null stays null and
                // any value carries over unchanged, so 3 is passed as 3. The arguments are
                // positional, so their order must match the client's UpdateParteDetalii signature.
                return client.UpdateParteDetalii(parte.Id, parte.Parte_detalii.Id_judet_nastere, parte.Parte_detalii.Nume_tata,
                    parte.Parte_detalii.Nume_mama, parte.Parte_detalii.Data_nastere, parte.Parte_detalii.Loc_nastere, parte.Parte_detalii.Minor,
                    parte.Parte_detalii.Sex, parte.Parte_detalii.Ocupatie, cetatenie, parte.Parte_detalii.Id_nationalitate, parte.Parte_detalii.Id_tipantecedente,
                    parte.Parte_detalii.Judecat_in_arest, parte.Parte_detalii.Stagiu_militar == null ? (int?)null : parte.Parte_detalii.Stagiu_militar,
                    parte.Parte_detalii.JudecatInArestDays, parte.Parte_detalii.JudecatInArestMonths, parte.Parte_detalii.JudecatInArestYears,
                    parte.Parte_detalii.FiscalCriminalRecord, parte.Parte_detalii.RegistrationNumber, parte.Parte_detalii.FiscalCode, parte.Parte_detalii.IBAN,
                    parte.Parte_detalii.AssistentaJuridicaDinOficiu, parte.Parte_detalii.JudecatInStareDeArestInAceastaCauza, parte.Parte_detalii.Limba,
                    parte.Parte_detalii.Interpret, parte.Parte_detalii.Professions, parte.Parte_detalii.DataEmiteriiMandatulu, parte.Parte_detalii.DataExpirariiMandatulu,
                    parte.Parte_detalii.IsCompleted, parte.Parte_detalii.Closed, parte.Parte_detalii.StudiesId, parte.Parte_detalii.QualityOfAccusedPartyId,
                    parte.Parte_detalii.CompanyAntecedente, parte.Parte_detalii.EvdetPrisonerId);
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion

        #region insert

        /// <summary>
        /// The caller's SqlTransaction is passed straight to the client. Nothing here commits or
        /// rolls back, so the caller decides what happens to the insert.
        /// </summary>
        public int Insert(Parte parte, Address address, SqlTransaction transaction)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.Insert(parte, address, transaction);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The list overload takes no transaction argument. Its int result is whatever the client
        /// returns for the whole list.
        /// </summary>
        public int Insert(List<Parte> partes)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.Insert(partes);
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion

        #region misc
        public bool IsStatisticalClosed(long id_parte)
        {
            try
            {
                SqlClientParte client = new SqlClientParte();
                return client.IsStatisticalClosed(id_parte);
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion

        #region create object from row

        /// <summary>
        /// Columns read through IsNull become null when empty in the database. The text columns go
        /// through ToString, so DBNull becomes an empty string: a null nume gives Nume "". id_parte
        /// and ordine are converted without a null check, and DBNull there makes Convert throw
        /// InvalidCastException.
        /// </summary>
        private Parte CreateParteFromRow(DataRow drow)
        {
            return new Parte
            {
                Id = Convert.ToInt64(drow["id_parte"]),
                Id_dosar = drow.IsNull("id_dosar") ? (long?) null : Convert.ToInt64(drow["id_dosar"]),
                Nume = drow["nume"].ToString(),
                Id_tipcalitateparte = drow.IsNull("id_tipcalitateparte") ? (int?)null : Convert.ToInt32(drow["id_tipcalitateparte"]),
                Completare_tipcalitateparte = drow["completare_tipcalitateparte"].ToString(),
                Numar_identificare = drow["numar_identificare"].ToString(),
                Id_tipnumaridentificare = drow.IsNull("id_tipnumaridentificare") ? (int?) null : Convert.ToInt32(drow["id_tipnumaridentificare"]),
                Ordine = Convert.ToInt32(drow["ordine"]),
                ModeOfParticipation = drow.IsNull("ModeOfParticipation") ? (int?)null : Convert.ToInt32(drow["ModeOfParticipation"]),
                ModeOfInfractions = drow["ModeOfInfractions"].ToString(),
                Id_tipclass_fond = drow.IsNull("id_tipclass_fond") ? (int?)null : Convert.ToInt32(drow["id_tipclass_fond"])
            };
        }

        /// <summary>
        /// Follows the same pattern as CreateParteFromRow. IsCompleted and Closed have no IsNull
        /// check, so they must be non-null in the row. Stagiu_militar goes through Convert.ToByte,
        /// which throws OverflowException outside 0 to 255. The arrest days, months and years use
        /// Convert.ToInt16 and must fit a short. Every column named here must exist in the result,
        /// or the indexer throws.
        /// </summary>
        private Parte.ParteDetalii CreateParteDetaliiFromRow(DataRow drow)
        {
            return new Parte.ParteDetalii
            {
                Pf_nume = drow["pf_nume"].ToString(),
                Pf_initiala = drow["pf_initiala"].ToString(),
                Pf_prenume = drow["pf_prenume"].ToString(),
                Id_tipantecedente = drow.IsNull("id_tipantecedente") ? (int?)null : Convert.ToInt32(drow["id_tipantecedente"]),
                Ocupatie = drow["ocupatie"].ToString(),
                Id_tiporganizatieparte = drow.IsNull("id_tiporganizatieparte") ? (int?)null : Convert.ToInt32(drow["id_tiporganizatieparte"]),
                Nume_tata = drow["nume_tata"].ToString(),
                Nume_mama = drow["nume_mama"].ToString(),
                Data_nastere = drow.IsNull("data_nastere") ? (DateTime?)null : Convert.ToDateTime(drow["data_nastere"]),
                Loc_nastere = drow["loc_nastere"].ToString(),
                Id_judet_nastere = drow.IsNull("id_judet_nastere") ? (int?)null : Convert.ToInt32(drow["id_judet_nastere"]),
                Minor = drow.IsNull("minor") ? (bool?)null : Convert.ToBoolean(drow["minor"]),
                Sex = drow.IsNull("sex") ? (bool?)null : Convert.ToBoolean(drow["sex"]),
                Judecat_in_arest = drow.IsNull("judecat_in_arest") ? (bool?)null : Convert.ToBoolean(drow["judecat_in_arest"]),
                Id_nationalitate = drow.IsNull("id_nationalitate") ? (int?)null : Convert.ToInt32(drow["id_nationalitate"]),
                Stagiu_militar = drow.IsNull("stagiu_militar") ? (byte?)null : Convert.ToByte(drow["stagiu_militar"]),
                Ordine = drow.IsNull("ordine") ? (int?)null : Convert.ToInt32(drow["ordine"]),
                Despagubiri_civile  =drow["despagubiri_civile"].ToString(),
                JudecatInArestDays = drow.IsNull("JudecatInArestDays") ? (short?)null : Convert.ToInt16(drow["JudecatInArestDays"]),
                JudecatInArestMonths = drow.IsNull("JudecatInArestMonths") ? (short?)null : Convert.ToInt16(drow["JudecatInArestMonths"]),
                JudecatInArestYears = drow.IsNull("JudecatInArestYears") ? (short?)null : Convert.ToInt16(drow["JudecatInArestYears"]),
                FiscalCriminalRecord = drow.IsNull("FiscalCriminalRecord") ? (bool?)null : Convert.ToBoolean(drow["FiscalCriminalRecord"]),
                RegistrationNumber = drow["RegistrationNumber"].ToString(),
                FiscalCode = drow["FiscalCode"].ToString(),
                IBAN = drow["IBAN"].ToString(),
                AssistentaJuridicaDinOficiu = drow.IsNull("AssistentaJuridicaDinOficiu") ? (bool?)null : Convert.ToBoolean(drow["AssistentaJuridicaDinOficiu"]),
                JudecatInStareDeArestInAceastaCauza = drow.IsNull("JudecatInStareDeArestInAceastaCauza") ? (bool?)null : Convert.ToBoolean(drow["JudecatInStareDeArestInAceastaCauza"]),
                Limba = drow.IsNull("Limba") ? (int?)null : Convert.ToInt32(drow["Limba"]),
                Interpret = drow.IsNull("Interpret") ? (bool?)null : Convert.ToBoolean(drow["Interpret"]),
                Professions = drow.IsNull("Professions") ? (int?)null : Convert.ToInt32(drow["Professions"]),
                DataEmiteriiMandatulu = drow.IsNull("DataEmiteriiMandatulu") ? (DateTime?)null : Convert.ToDateTime(drow["DataEmiteriiMandatulu"]),
                DataExpirariiMandatulu = drow.IsNull("DataExpirariiMandatulu") ? (DateTime?)null : Convert.ToDateTime(drow["DataExpirariiMandatulu"]),
                IsCompleted = Convert.ToBoolean(drow["IsCompleted"]),
                Closed = Convert.ToBoolean(drow["Closed"]),
                StudiesId = drow.IsNull("StudiesId") ? (int?)null : Convert.ToInt32(drow["StudiesId"]),
                QualityOfAccusedPartyId = drow.IsNull("QualityOfAccusedPartyId") ? (int?)null : Convert.ToInt32(drow["QualityOfAccusedPartyId"]),
                CompanyAntecedente = drow.IsNull("CompanyAntecedente") ? (bool?)null : Convert.ToBoolean(drow["CompanyAntecedente"]),
                EvdetPrisonerId = drow.IsNull("EvdetPrisonerId") ? (int?)null : Convert.ToInt32(drow["EvdetPrisonerId"])
            };
        }

        /// <summary>
        /// Both id_parte and id_tipcetatenie must be non-null. Each row gives one citizenship, and
        /// GetFullParteObject adds them in the order the rows come back.
        /// </summary>
        private Parte.ParteCetatenie CreateParteCetatenieFromRow(DataRow drow)
        {
            return new Parte.ParteCetatenie
            {
                Id_parte = Convert.ToInt64(drow["id_parte"]),
                Id_tipcetatenie = Convert.ToInt32(drow["id_tipcetatenie"])
            };
        }
        #endregion
    }
}
