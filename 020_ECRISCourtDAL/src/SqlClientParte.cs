/*
 * Reads and writes party records for a court case (a dosar), their details, citizenships and
 * addresses, in SQL Server through the helpers inherited from SqlClientBase. The read methods
 * build parameterised SELECT text over the v_ views and return a DataSet. Optional filters are
 * appended only when their nullable argument has a value. The write methods fill fixed-size
 * SqlParameter arrays and call the stored procedures Parte_Adauga, Parte_Modifica,
 * Parte_Modifica_Quality, Parte_Detalii_Modifica and BulkParteInsert. Only the List overload of
 * Insert opens, commits and closes a connection and transaction itself; the Parte/Address overload
 * runs inside a transaction the caller passes in.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using ECRIS.Court.Entities;
using Microsoft.ApplicationBlocks.Data;
using System.Text;

namespace ECRIS.Court.DAL
{
    /// <summary>
    /// Each method wraps its work in try/catch with a bare throw, which passes the same exception
    /// on with its original stack trace, so callers see database errors unchanged.
    /// </summary>
    public class SqlClientParte : SqlClientBase
    {
        /// <summary>
        /// Returns one row per party in the given case, with id_parte and a display label built as
        /// the party type name, " - ", then the party name, so type "A" and name "B" give "A - B".
        /// Rows are sorted by that label, which groups parties by type first. The INNER JOIN drops
        /// any party whose id_tipcalitateparte has no matching row in v_N_TipParteInDosar.
        /// </summary>
        public DataSet GetParteInDosar(long id_dosar)
        {
            try
            {
                SqlParameter[] arParams = new SqlParameter[1];

                StringBuilder sqlCmd = new StringBuilder();

                sqlCmd.Append("SELECT v_Parte.id_parte, ");
                sqlCmd.Append("(v_N_TipParteInDosar.nume + ' - ' + v_Parte.nume) AS parte ");
                sqlCmd.Append("FROM v_Parte ");
                sqlCmd.Append("INNER JOIN v_N_TipParteInDosar ON v_N_TipParteInDosar.id = v_Parte.id_tipcalitateparte ");
                // ORDER BY can use the alias parte here because SQL Server resolves ORDER BY after
                // the SELECT list.
                sqlCmd.Append("WHERE v_Parte.id_dosar = @id_dosar ORDER BY parte ");

                // The case id goes in as a parameter, not into the SQL text, so the query text
                // stays the same for every call.
                arParams[0] = new SqlParameter("@id_dosar", id_dosar);

                return ExecuteDataSet(sqlCmd.ToString(), arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the core columns of v_Parte, filtered by case, by party, by both, or not at all
        /// when both arguments are null. The filters are joined with AND, so passing both returns
        /// the party only if it belongs to that case.
        /// </summary>
        public DataSet Get(long? id_dosar, long? id_parte)
        {
            try
            {
                // Two slots, one per optional filter; a slot whose filter is absent is left unset.
                SqlParameter[] arParams = new SqlParameter[2];

                StringBuilder sqlCmd = new StringBuilder();

                sqlCmd.Append("SELECT id_parte, ");
                sqlCmd.Append("id_dosar, ");
                sqlCmd.Append("v_Parte.nume, ");
                sqlCmd.Append("id_tipcalitateparte, ");
                sqlCmd.Append("id_tipclass_fond, ");
                sqlCmd.Append("numar_identificare, ");
                sqlCmd.Append("id_tipnumaridentificare, ");
                sqlCmd.Append("ordine, ");
                sqlCmd.Append("completare_tipcalitateparte, ");
                sqlCmd.Append("ModeOfParticipation, ");
                sqlCmd.Append("ModeOfInfractions, ");
                sqlCmd.Append("id_tipclass_fond ");
                sqlCmd.Append("FROM v_Parte ");
                sqlCmd.Append("LEFT OUTER JOIN v_N_TipParteInDosar ON v_N_TipParteInDosar.id = v_Parte.id_tipcalitateparte ");
                // WHERE 1=1 lets each optional filter below be appended as "AND ..." without
                // tracking whether it is the first condition.
                sqlCmd.Append("WHERE 1=1 ");

                if (id_dosar.HasValue)
                {
                    // The SQL text and the parameter slot are added together, so every @name in
                    // the query has its matching parameter.
                    sqlCmd.Append("AND id_dosar = @id_dosar ");
                    arParams[0] = new SqlParameter("@id_dosar", id_dosar);
                }

                if (id_parte.HasValue)
                {
                    sqlCmd.Append("AND id_parte = @id_parte ");
                    arParams[1] = new SqlParameter("@id_parte", id_parte);
                }

                // With both arguments null the text has no filter beyond 1=1 and returns every row
                // in v_Parte.
                return ExecuteDataSet(sqlCmd.ToString(), arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the full detail row of parties, joining v_Parte_Detalii, v_Parte and v_Adresa
        /// and taking the type name as tipparteindosar. Because v_Adresa is joined with INNER JOIN,
        /// a party with no address row is left out, and a party with several address rows comes
        /// back once per address.
        /// </summary>
        public DataSet GetParteDetails(long? id_dosar, long? id_parte)
        {
            try
            {
                SqlParameter[] arParams = new SqlParameter[2];

                StringBuilder sqlCmd = new StringBuilder();

                // id_parte and ordine exist in more than one joined view, so they are prefixed
                // with the view name; the two ordine columns are both returned.
                sqlCmd.Append("SELECT v_Parte_Detalii.id_parte, ");
                sqlCmd.Append("id_adresa, ");
                sqlCmd.Append("id_dosar, ");
                sqlCmd.Append("v_Parte.nume, ");
                sqlCmd.Append("v_N_TipParteInDosar.nume As tipparteindosar, ");
                sqlCmd.Append("id_tipcalitateparte, ");
                sqlCmd.Append("id_tipclass_fond, ");
                sqlCmd.Append("numar_identificare, ");
                sqlCmd.Append("id_tipnumaridentificare, ");
                sqlCmd.Append("v_Parte.ordine, ");
                sqlCmd.Append("completare_tipcalitateparte, ");
                sqlCmd.Append("id_TipClass, ");
                sqlCmd.Append("pf_nume, ");
                sqlCmd.Append("pf_initiala, ");
                sqlCmd.Append("pf_prenume, ");
                sqlCmd.Append("id_tipantecedente, ");
                sqlCmd.Append("ocupatie, ");
                sqlCmd.Append("id_tiporganizatieparte, ");
                sqlCmd.Append("nume_tata, ");
                sqlCmd.Append("nume_mama, ");
                sqlCmd.Append("data_nastere, ");
                sqlCmd.Append("loc_nastere, ");
                sqlCmd.Append("id_judet_nastere, ");
                sqlCmd.Append("minor, ");
                sqlCmd.Append("sex, ");
                sqlCmd.Append("judecat_in_arest, ");
                sqlCmd.Append("id_nationalitate, ");
                sqlCmd.Append("stagiu_militar, ");
                sqlCmd.Append("v_Parte_Detalii.ordine, ");
                sqlCmd.Append("despagubiri_civile, ");
                sqlCmd.Append("JudecatInArestDays, ");
                sqlCmd.Append("JudecatInArestMonths, ");
                sqlCmd.Append("JudecatInArestYears, ");
                sqlCmd.Append("FiscalCriminalRecord, ");
                sqlCmd.Append("RegistrationNumber, ");
                sqlCmd.Append("FiscalCode, ");
                sqlCmd.Append("IBAN, ");
                sqlCmd.Append("AssistentaJuridicaDinOficiu, ");
                sqlCmd.Append("JudecatInStareDeArestInAceastaCauza, ");
                sqlCmd.Append("Limba, ");
                sqlCmd.Append("Interpret, ");
                sqlCmd.Append("Professions, ");
                sqlCmd.Append("DataEmiteriiMandatulu, ");
                sqlCmd.Append("DataExpirariiMandatulu, ");
                sqlCmd.Append("IsCompleted, ");
                sqlCmd.Append("Closed, ");
                sqlCmd.Append("StudiesId, ");
                sqlCmd.Append("QualityOfAccusedPartyId, ");
                sqlCmd.Append("CompanyAntecedente, ");
                sqlCmd.Append("EvdetPrisonerId ");
                // WITH (NOLOCK) reads without taking shared locks, so the read does not wait on
                // writers and may see rows that are not yet committed.
                sqlCmd.Append("FROM v_Parte_Detalii WITH (NOLOCK) ");
                sqlCmd.Append("INNER JOIN v_Parte WITH (NOLOCK) ON v_Parte.id_parte = v_Parte_Detalii.id_parte ");
                sqlCmd.Append("INNER JOIN v_Adresa WITH (NOLOCK) ON v_Adresa.id_parte = v_Parte_Detalii.id_parte ");
                // LEFT OUTER JOIN keeps parties whose type id has no row in v_N_TipParteInDosar;
                // tipparteindosar is then NULL.
                sqlCmd.Append("LEFT OUTER JOIN v_N_TipParteInDosar WITH (NOLOCK) ON v_N_TipParteInDosar.id = v_Parte.id_tipcalitateparte ");
                sqlCmd.Append("WHERE 1=1 ");

                if (id_dosar.HasValue)
                {
                    sqlCmd.Append("AND id_dosar = @id_dosar ");
                    arParams[0] = new SqlParameter("@id_dosar", id_dosar);
                }

                if (id_parte.HasValue)
                {
                    // The party filter names v_Parte_Detalii.id_parte, because an unprefixed
                    // id_parte would be ambiguous across the joined views.
                    sqlCmd.Append("AND v_Parte_Detalii.id_parte = @id_parte ");
                    arParams[1] = new SqlParameter("@id_parte", id_parte);
                }

                return ExecuteDataSet(sqlCmd.ToString(), arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the basic party columns of v_Parte, for one case when id_dosar has a value and
        /// for all cases when it is null.
        /// </summary>
        public DataSet GetParti(long? id_dosar)
        {
            try
            {
                SqlParameter[] arParams = new SqlParameter[1];

                StringBuilder sqlCmd = new StringBuilder();

                sqlCmd.Append("SELECT id_parte, nume, id_tipcalitateparte, id_tipclass_fond, ");
                sqlCmd.Append("ordine, completare_tipcalitateparte ");
                sqlCmd.Append("FROM v_Parte ");
                // Unlike the other reads this one has no WHERE 1=1, so the WHERE keyword itself is
                // appended only inside this branch.
                if (id_dosar.HasValue)
                {
                    sqlCmd.Append(" WHERE id_dosar = @id_dosar ");
                    arParams[0] = new SqlParameter("@id_dosar", id_dosar);
                }

                return ExecuteDataSet(sqlCmd.ToString(), arParams);


            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns citizenship rows (id_parte, id_tipcetatenie) from v_Parte_Cetatenie, with the
        /// same optional AND filters as Get; with both arguments null every row comes back.
        /// </summary>
        public DataSet GetParteCetatenie(long? id_parte, int? id_cetatenie)
        {
            try
            {
                StringBuilder sqlCmd = new StringBuilder();
                SqlParameter[] arParams = new SqlParameter[2];

                sqlCmd.Append("SELECT id_parte, ");
                sqlCmd.Append("id_tipcetatenie ");
                sqlCmd.Append("FROM v_Parte_Cetatenie ");
                sqlCmd.Append("WHERE 1=1 ");
                if (id_parte.HasValue)
                {
                    sqlCmd.Append("AND id_parte = @id_parte ");
                    // The unwrapped .Value is passed here, so the parameter holds a plain long
                    // rather than a boxed nullable.
                    arParams[0] = new SqlParameter("@id_parte", id_parte.Value);
                }

                if (id_cetatenie.HasValue)
                {
                    sqlCmd.Append("AND id_cetatenie = @id_cetatenie ");
                    arParams[1] = new SqlParameter("@id_cetatenie", id_cetatenie.Value);
                }

                return ExecuteDataSet(sqlCmd.ToString(), arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Changes only the quality type and the id_tipclass_fond of one party through
        /// Parte_Modifica_Quality and returns what ExecuteProcedure returns for that call.
        /// </summary>
        public int UpdateQuality(long id_parte, int quality, int tipClassFond)
        {
            try
            {
                SqlParameter[] arParams = new SqlParameter[3];

                arParams[0] = new SqlParameter("@id_tipcalitateparte", quality );
                arParams[1] = new SqlParameter("@id_parte", id_parte);
                arParams[2] = new SqlParameter("@id_tipclass_fond", tipClassFond);

                // All three parameters are always set, so the procedure always receives the party
                // id and both new values.
                return ExecuteProcedure("Parte_Modifica_Quality", arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Updates a party, one of its addresses (id_adresa) and its personal details in one call
        /// to Parte_Modifica. Each argument is passed under a parameter name that must match the
        /// procedure's, and the nullable ones are passed as they are.
        /// </summary>
        public int Update(long? id_dosar, long id_parte, long id_adresa, int? id_calitate, string calitate_completare, int? id_tipparte, string nume1, string nume2, string nume3, string nume, int? id_judet, string localitate, string comuna, string strada, string numar, string bloc, string scara, string etaj, string apartament, string inlocuitor_adresa, int? id_tara, bool? se_emit_citatii, bool? este_domiciliu, int? tip_nridentificare, string nr_identificare, int ordine, string cod_postal, int? tip_adresa, int? pen_id, string pen_nume, string locul_nasterii, int? id_judet_nastere, bool? minor, bool? sex, DateTime? data_nasterii, string fiul_lui_1, string fiul_lui_2, bool? judecat_arest, Int16? JudecatInArestDays, Int16? JudecatInArestMonths, Int16? JudecatInArestYears, bool? FiscalCriminalRecord, int? ModeOfParticipation, string ModeOfInfractions, int? id_tipclass_fond, int? EvdetPrisonerId)
        {
            try
            {
                // 46 slots: the 44 Insert parameters in a different order, plus @id_adresa and
                // @EvdetPrisonerId. Adding a parameter means raising this size, or the new index
                // throws IndexOutOfRangeException.
                SqlParameter[] arParams = new SqlParameter[46];
                arParams[0] = new SqlParameter("@id_dosar", id_dosar);
                arParams[1] = new SqlParameter("@id_parte", id_parte);
                arParams[2] = new SqlParameter("@id_adresa", id_adresa);
                arParams[3] = new SqlParameter("@id_calitate", id_calitate);
                arParams[4] = new SqlParameter("@calitate_completare", calitate_completare);
                arParams[5] = new SqlParameter("@id_tipparte", id_tipparte);
                arParams[6] = new SqlParameter("@nume1", nume1);
                arParams[7] = new SqlParameter("@nume2", nume2);
                arParams[8] = new SqlParameter("@nume3", nume3);
                arParams[9] = new SqlParameter("@nume", nume);
                arParams[10] = new SqlParameter("@id_judet", id_judet);
                arParams[11] = new SqlParameter("@localitate", localitate);
                arParams[12] = new SqlParameter("@comuna", comuna);
                arParams[13] = new SqlParameter("@strada", strada);
                arParams[14] = new SqlParameter("@numar", numar);
                arParams[15] = new SqlParameter("@bloc", bloc);
                arParams[16] = new SqlParameter("@scara", scara);
                arParams[17] = new SqlParameter("@etaj", etaj);
                arParams[18] = new SqlParameter("@apartament", apartament);
                arParams[19] = new SqlParameter("@inlocuitor_adresa", inlocuitor_adresa);
                arParams[20] = new SqlParameter("@id_tara", id_tara);
                arParams[21] = new SqlParameter("@se_emit_citatii", se_emit_citatii);
                arParams[22] = new SqlParameter("@este_domiciliu", este_domiciliu);
                arParams[23] = new SqlParameter("@tip_nridentificare", tip_nridentificare);
                arParams[24] = new SqlParameter("@nr_identificare", nr_identificare);
                arParams[25] = new SqlParameter("@ordine", ordine);
                arParams[26] = new SqlParameter("@cod_postal", cod_postal);
                arParams[27] = new SqlParameter("@tip_adresa", tip_adresa);
                arParams[28] = new SqlParameter("@pen_id", pen_id);
                arParams[29] = new SqlParameter("@pen_nume", pen_nume);
                arParams[30] = new SqlParameter("@locul_nasterii", locul_nasterii);
                arParams[31] = new SqlParameter("@id_judet_nastere", id_judet_nastere);
                arParams[32] = new SqlParameter("@minor", minor);
                arParams[33] = new SqlParameter("@sex", sex);
                arParams[34] = new SqlParameter("@data_nasterii", data_nasterii);
                arParams[35] = new SqlParameter("@fiul_lui_1", fiul_lui_1);
                arParams[36] = new SqlParameter("@fiul_lui_2", fiul_lui_2);
                arParams[37] = new SqlParameter("@judecat_arest", judecat_arest);
                arParams[38] = new SqlParameter("@JudecatInArestDays", JudecatInArestDays);
                arParams[39] = new SqlParameter("@JudecatInArestMonths", JudecatInArestMonths);
                arParams[40] = new SqlParameter("@JudecatInArestYears", JudecatInArestYears);
                arParams[41] = new SqlParameter("@FiscalCriminalRecord", FiscalCriminalRecord);
                arParams[42] = new SqlParameter("@ModeOfParticipation", ModeOfParticipation);
                arParams[43] = new SqlParameter("@ModeOfInfractions", ModeOfInfractions);
                arParams[44] = new SqlParameter("@id_tipclass_fond", id_tipclass_fond); 

                // EvdetPrisonerId is sent by Update and by UpdateParteDetalii, but not by either
                // Insert overload.
                arParams[45] = new SqlParameter("@EvdetPrisonerId", EvdetPrisonerId); 

                // The procedure name, the parameter names and the array size move together;
                // renaming one without the others makes the call fail at run time.
                return ExecuteProcedure("Parte_Modifica", arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Writes the detail fields of one party, keyed by id_parte, through
        /// Parte_Detalii_Modifica. Unlike Update, it also carries citizenship (as a string),
        /// nationality, company registration and fiscal data, legal aid, language and interpreter,
        /// warrant dates and the IsCompleted and Closed flags.
        /// </summary>
        public int UpdateParteDetalii(long id_parte, int? id_judet_nastere, string fiul_lui_1, string fiul_lui_2, DateTime? data_nasterii, string locul_nasterii, bool? minor, bool? sex, string ocupatie, string id_cetatenie, int? id_nationalitate, int? id_tipantecedente, bool? judecat_arest, int? stagiu_militar, Int16? JudecatInArestDays, Int16? JudecatInArestMonths, Int16? JudecatInArestYears, bool? FiscalCriminalRecord, string RegistrationNumber, string FiscalCode, string IBAN, bool? AssistentaJuridicaDinOficiu, bool? JudecatInStareDeArestInAceastaCauza, int? Limba, bool? Interpret, int? Professions, DateTime? DataEmiteriiMandatulu, DateTime? DataExpirariiMandatulu, bool IsCompleted, bool Closed, int? StudiesId, int? QualityOfAccusedPartyId, bool? CompanyAntecedente, int? EvdetPrisonerId)
        {
            try
            {
                // 34 slots, one per argument, in the order of the method signature.
                SqlParameter[] arParams = new SqlParameter[34];

                arParams[0] = new SqlParameter("@id_parte", id_parte);
                arParams[1] = new SqlParameter("@id_judet_nastere", id_judet_nastere);
                arParams[2] = new SqlParameter("@fiul_lui_1", fiul_lui_1);
                arParams[3] = new SqlParameter("@fiul_lui_2", fiul_lui_2);
                // The birth date is sent as a DateTime, as in Update.
                arParams[4] = new SqlParameter("@data_nasterii", data_nasterii);
                arParams[5] = new SqlParameter("@locul_nasterii", locul_nasterii);
                arParams[6] = new SqlParameter("@minor", minor);
                arParams[7] = new SqlParameter("@sex", sex);
                arParams[8] = new SqlParameter("@ocupatie", ocupatie);
                // id_cetatenie arrives as a string here, while GetParteCetatenie filters on an
                // int.
                arParams[9] = new SqlParameter("@id_cetatenie", id_cetatenie);
                arParams[10] = new SqlParameter("@id_nationalitate", id_nationalitate);
                arParams[11] = new SqlParameter("@id_tipantecedente", id_tipantecedente);
                arParams[12] = new SqlParameter("@judecat_arest", judecat_arest);
                arParams[13] = new SqlParameter("@stagiu_militar", stagiu_militar);
                arParams[14] = new SqlParameter("@JudecatInArestDays", JudecatInArestDays);
                arParams[15] = new SqlParameter("@JudecatInArestMonths", JudecatInArestMonths);
                arParams[16] = new SqlParameter("@JudecatInArestYears", JudecatInArestYears);
                arParams[17] = new SqlParameter("@FiscalCriminalRecord", FiscalCriminalRecord);
                arParams[18] = new SqlParameter("@RegistrationNumber", RegistrationNumber);
                arParams[19] = new SqlParameter("@FiscalCode", FiscalCode);
                arParams[20] = new SqlParameter("@IBAN", IBAN);
                arParams[21] = new SqlParameter("@AssistentaJuridicaDinOficiu", AssistentaJuridicaDinOficiu);
                arParams[22] = new SqlParameter("@JudecatInStareDeArestInAceastaCauza", JudecatInStareDeArestInAceastaCauza);
                arParams[23] = new SqlParameter("@Limba", Limba);
                arParams[24] = new SqlParameter("@Interpret", Interpret);
                arParams[25] = new SqlParameter("@Professions", Professions);
                arParams[26] = new SqlParameter("@DataEmiteriiMandatulu", DataEmiteriiMandatulu);
                arParams[27] = new SqlParameter("@DataExpirariiMandatulu", DataExpirariiMandatulu);
                // IsCompleted and Closed are plain bool arguments, so these two are always sent as
                // true or false, never as null.
                arParams[28] = new SqlParameter("@IsCompleted", IsCompleted);
                arParams[29] = new SqlParameter("@Closed", Closed);
                arParams[30] = new SqlParameter("@StudiesId", StudiesId);
                arParams[31] = new SqlParameter("@QualityOfAccusedPartyId", QualityOfAccusedPartyId);
                arParams[32] = new SqlParameter("@CompanyAntecedente", CompanyAntecedente);
                arParams[33] = new SqlParameter("@EvdetPrisonerId", EvdetPrisonerId);

                // Returns what ExecuteProcedure returns for Parte_Detalii_Modifica.
                return ExecuteProcedure("Parte_Detalii_Modifica", arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Adds a party with its first address and personal details through Parte_Adauga, taking
        /// every field as a separate argument. It runs outside any transaction, and neither the
        /// address id nor EvdetPrisonerId is passed.
        /// </summary>
        public int Insert(long? id_dosar, long id_parte, int? id_calitate, string calitate_completare, int? id_tipparte, string nume1, string nume2, string nume3, string nume, int? id_judet, string localitate, string comuna, string strada, string numar, string bloc, string scara, string etaj, string apartament, string inlocuitor_adresa, int? id_tara, bool? se_emit_citatii, bool? este_domiciliu, int? tip_nridentificare, string nr_identificare, int ordine, string cod_postal, int? tip_adresa, int? pen_id, string pen_nume, string locul_nasterii, int? id_judet_nastere, bool? minor, bool? sex, DateTime? data_nasterii, string fiul_lui_1, string fiul_lui_2, bool? judecat_arest, Int16? JudecatInArestDays, Int16? JudecatInArestMonths, Int16? JudecatInArestYears, bool? FiscalCriminalRecord, int? ModeOfParticipation, string ModeOfInfractions, int? id_tipclass_fond)
        {

            try
            {
                // 44 slots in signature order; the Parte/Address overload below fills the same
                // first 44 names and adds a 45th.
                SqlParameter[] arParams = new SqlParameter[44];

                arParams[0] = new SqlParameter("@id_dosar", id_dosar);
                arParams[1] = new SqlParameter("@id_parte", id_parte);
                arParams[2] = new SqlParameter("@id_calitate", id_calitate);
                arParams[3] = new SqlParameter("@calitate_completare", calitate_completare);
                arParams[4] = new SqlParameter("@id_tipparte", id_tipparte);
                arParams[5] = new SqlParameter("@nume1", nume1);
                arParams[6] = new SqlParameter("@nume2", nume2);
                arParams[7] = new SqlParameter("@nume3", nume3);
                arParams[8] = new SqlParameter("@nume", nume);
                arParams[9] = new SqlParameter("@id_judet", id_judet);
                arParams[10] = new SqlParameter("@localitate", localitate);
                arParams[11] = new SqlParameter("@comuna", comuna);
                arParams[12] = new SqlParameter("@strada", strada);
                arParams[13] = new SqlParameter("@numar", numar);
                arParams[14] = new SqlParameter("@bloc", bloc);
                arParams[15] = new SqlParameter("@scara", scara);
                arParams[16] = new SqlParameter("@etaj", etaj);
                arParams[17] = new SqlParameter("@apartament", apartament);
                arParams[18] = new SqlParameter("@inlocuitor_adresa", inlocuitor_adresa);
                arParams[19] = new SqlParameter("@id_tara", id_tara);
                arParams[20] = new SqlParameter("@se_emit_citatii", se_emit_citatii);
                arParams[21] = new SqlParameter("@este_domiciliu", este_domiciliu);
                arParams[22] = new SqlParameter("@tip_nridentificare", tip_nridentificare);
                arParams[23] = new SqlParameter("@nr_identificare", nr_identificare);
                arParams[24] = new SqlParameter("@ordine", ordine);
                arParams[25] = new SqlParameter("@cod_postal", cod_postal);
                arParams[26] = new SqlParameter("@tip_adresa", tip_adresa);
                arParams[27] = new SqlParameter("@pen_id", pen_id);
                arParams[28] = new SqlParameter("@pen_nume", pen_nume);
                arParams[29] = new SqlParameter("@locul_nasterii", locul_nasterii);
                arParams[30] = new SqlParameter("@id_judet_nastere", id_judet_nastere);
                arParams[31] = new SqlParameter("@minor", minor);
                arParams[32] = new SqlParameter("@sex", sex);
                arParams[33] = new SqlParameter("@data_nasterii", data_nasterii);
                arParams[34] = new SqlParameter("@fiul_lui_1", fiul_lui_1);
                arParams[35] = new SqlParameter("@fiul_lui_2", fiul_lui_2);
                arParams[36] = new SqlParameter("@judecat_arest", judecat_arest);
                arParams[37] = new SqlParameter("@JudecatInArestDays", JudecatInArestDays);
                arParams[38] = new SqlParameter("@JudecatInArestMonths", JudecatInArestMonths);
                arParams[39] = new SqlParameter("@JudecatInArestYears", JudecatInArestYears);
                arParams[40] = new SqlParameter("@FiscalCriminalRecord", FiscalCriminalRecord);
                arParams[41] = new SqlParameter("@ModeOfParticipation", ModeOfParticipation);
                arParams[42] = new SqlParameter("@ModeOfInfractions", ModeOfInfractions);
                arParams[43] = new SqlParameter("@id_tipclass_fond", id_tipclass_fond); 
                
                // Sends all 44 parameters to Parte_Adauga and returns what ExecuteProcedure
                // returns.
                return ExecuteProcedure("Parte_Adauga", arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Adds a party from entity objects within the caller's transaction, mapping each Parte,
        /// Parte_detalii and Address property onto the same Parte_Adauga parameters as the overload
        /// above. The caller owns the transaction and must commit or roll it back.
        /// </summary>
        public int Insert(Parte parte, Address address, SqlTransaction transaction)
        {
            try
            {
                // 45 slots: the 44 common parameters plus an optional citizenship CSV in the last
                // slot.
                SqlParameter[] arParams = new SqlParameter[45];

                arParams[0] = new SqlParameter("@id_dosar", parte.Id_dosar);
                // @id_parte is read from Parte_detalii.Id_parte, not from a property of Parte
                // itself, so Parte_detalii must be set before this call.
                arParams[1] = new SqlParameter("@id_parte", parte.Parte_detalii.Id_parte);
                arParams[2] = new SqlParameter("@id_calitate", parte.Id_tipcalitateparte);
                arParams[3] = new SqlParameter("@calitate_completare", parte.Completare_tipcalitateparte);
                arParams[4] = new SqlParameter("@id_tipparte", parte.Parte_detalii.Id_tiporganizatieparte);
                arParams[5] = new SqlParameter("@nume1", parte.Parte_detalii.Pf_nume);
                arParams[6] = new SqlParameter("@nume2", parte.Parte_detalii.Pf_initiala);
                arParams[7] = new SqlParameter("@nume3", parte.Parte_detalii.Pf_prenume);
                arParams[8] = new SqlParameter("@nume", parte.Nume);
                arParams[9] = new SqlParameter("@id_judet", address.Id_judet);
                // The address text fields come from address.AdresaDetalii, while Id_judet, Adresa,
                // Se_emit_citatii and Este_domiciliu come from address itself; both objects are
                // dereferenced.
                arParams[10] = new SqlParameter("@localitate", address.AdresaDetalii.Localitate);
                arParams[11] = new SqlParameter("@comuna", address.AdresaDetalii.Sector);
                // @comuna is filled from AdresaDetalii.Sector.
                arParams[12] = new SqlParameter("@strada", address.AdresaDetalii.Strada);
                arParams[13] = new SqlParameter("@numar", address.AdresaDetalii.Numar);
                arParams[14] = new SqlParameter("@bloc", address.AdresaDetalii.Bloc);
                arParams[15] = new SqlParameter("@scara", address.AdresaDetalii.Scara);
                arParams[16] = new SqlParameter("@etaj", address.AdresaDetalii.Etaj);
                arParams[17] = new SqlParameter("@apartament", address.AdresaDetalii.Apartament);
                arParams[18] = new SqlParameter("@inlocuitor_adresa", address.Adresa);
                arParams[19] = new SqlParameter("@id_tara", address.AdresaDetalii.Id_tara);
                arParams[20] = new SqlParameter("@se_emit_citatii", address.Se_emit_citatii);
                arParams[21] = new SqlParameter("@este_domiciliu", address.Este_domiciliu);
                arParams[22] = new SqlParameter("@tip_nridentificare", parte.Id_tipnumaridentificare);
                arParams[23] = new SqlParameter("@nr_identificare", parte.Numar_identificare);
                arParams[24] = new SqlParameter("@ordine", parte.Ordine);
                arParams[25] = new SqlParameter("@cod_postal", address.AdresaDetalii.Cod_postal);
                arParams[26] = new SqlParameter("@tip_adresa", address.AdresaDetalii.Tip_adresa);
                arParams[27] = new SqlParameter("@pen_id", address.AdresaDetalii.Id_institutie_penitenciar);
                arParams[28] = new SqlParameter("@pen_nume", address.AdresaDetalii.Nume_penitenciar);
                arParams[29] = new SqlParameter("@locul_nasterii", parte.Parte_detalii.Loc_nastere);
                arParams[30] = new SqlParameter("@id_judet_nastere", parte.Parte_detalii.Id_judet_nastere);
                arParams[31] = new SqlParameter("@minor", parte.Parte_detalii.Minor);
                arParams[32] = new SqlParameter("@sex", parte.Parte_detalii.Sex);
                // The birth date is sent as a DateTime, as in the Insert overload that takes
                // separate arguments.
                arParams[33] = new SqlParameter("@data_nasterii", parte.Parte_detalii.Data_nastere);
                arParams[34] = new SqlParameter("@fiul_lui_1", parte.Parte_detalii.Nume_tata);
                arParams[35] = new SqlParameter("@fiul_lui_2", parte.Parte_detalii.Nume_mama);
                arParams[36] = new SqlParameter("@judecat_arest", parte.Parte_detalii.Judecat_in_arest);
                arParams[37] = new SqlParameter("@JudecatInArestDays", parte.Parte_detalii.JudecatInArestDays);
                arParams[38] = new SqlParameter("@JudecatInArestMonths", parte.Parte_detalii.JudecatInArestMonths);
                arParams[39] = new SqlParameter("@JudecatInArestYears", parte.Parte_detalii.JudecatInArestYears);
                arParams[40] = new SqlParameter("@FiscalCriminalRecord", parte.Parte_detalii.FiscalCriminalRecord);
                arParams[41] = new SqlParameter("@ModeOfParticipation", parte.ModeOfParticipation);
                arParams[42] = new SqlParameter("@ModeOfInfractions", parte.ModeOfInfractions);
                arParams[43] = new SqlParameter("@id_tipclass_fond", parte.Id_tipclass_fond); 

                // The citizenship list is sent only when the string has content. For null or ""
                // slot 44 stays unset.
                if (!String.IsNullOrEmpty(parte.Parte_Cetatenii_CSV))
                {
                    arParams[44] = new SqlParameter("@Parte_Cetatenii_CSV", parte.Parte_Cetatenii_CSV);
                }

                // This is the only single-row write here that passes a transaction to
                // ExecuteProcedure, so the insert commits or rolls back with the caller's other
                // work.
                return ExecuteProcedure(transaction, "Parte_Adauga", arParams);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Inserts every party in the list through BulkParteInsert inside one transaction named
        /// "BulkInsert", so either all rows are stored or none. The connection is opened only if it
        /// is Closed, and it is closed after both commit and rollback, even when it was already
        /// open on entry. An empty list commits an empty transaction and returns 0.
        /// </summary>
        public int Insert(List<Parte> partes)
        {
            //deschidere conexiune
            if (this.Connection.State == ConnectionState.Closed)
                this.Connection.Open();
            //incepe tranzactia
            SqlTransaction transaction = this.Connection.BeginTransaction("BulkInsert");
            try
            {

                // Parte_detalii, Adresa and Adresa.AdresaDetalii are dereferenced for each item,
                // so each Parte in the list needs all three set.
                foreach (Parte parte in partes)
                {
                    // A new 24-slot array for each party, since the values differ per row; the
                    // names (@firstName, @locality, @zip and so on) are BulkParteInsert's, not
                    // Parte_Adauga's.
                    SqlParameter[] parameters = new SqlParameter[24];

                    parameters[0] = new SqlParameter("@id_dosar", parte.Id_dosar);
                    parameters[1] = new SqlParameter("@nume", parte.Nume);
                    parameters[2] = new SqlParameter("@id_TipCalitateParte", parte.Id_tipcalitateparte);
                    parameters[3] = new SqlParameter("@Id_tipclass_fond", parte.Id_tipclass_fond);
                    parameters[4] = new SqlParameter("@firstName", parte.Parte_detalii.Pf_nume);
                    parameters[5] = new SqlParameter("@lastName", parte.Parte_detalii.Pf_prenume);
                    parameters[6] = new SqlParameter("@fatherinitial", parte.Parte_detalii.Pf_initiala);
                    parameters[7] = new SqlParameter("@TipParteId", parte.Parte_detalii.Id_tiporganizatieparte);
                    parameters[8] = new SqlParameter("@Completare_tipcalitateparte", parte.Completare_tipcalitateparte);

                    parameters[9] = new SqlParameter("@este_domiciliu", parte.Adresa.Este_domiciliu);
                    parameters[10] = new SqlParameter("@emite_citatii", parte.Adresa.Se_emit_citatii);
                    parameters[11] = new SqlParameter("@tip_adresa", parte.Adresa.AdresaDetalii.Tip_adresa);
                    parameters[12] = new SqlParameter("@id_tara", parte.Adresa.AdresaDetalii.Id_tara);
                    parameters[13] = new SqlParameter("@id_judet", parte.Adresa.Id_judet);
                    parameters[14] = new SqlParameter("@locality", parte.Adresa.AdresaDetalii.Localitate);
                    parameters[15] = new SqlParameter("@village", parte.Adresa.AdresaDetalii.Sector);
                    parameters[16] = new SqlParameter("@zip", parte.Adresa.AdresaDetalii.Cod_postal);
                    parameters[17] = new SqlParameter("@street", parte.Adresa.AdresaDetalii.Strada);
                    parameters[18] = new SqlParameter("@block", parte.Adresa.AdresaDetalii.Bloc);
                    parameters[19] = new SqlParameter("@ap", parte.Adresa.AdresaDetalii.Apartament);
                    parameters[20] = new SqlParameter("@no", parte.Adresa.AdresaDetalii.Numar);
                    parameters[21] = new SqlParameter("@stairs", parte.Adresa.AdresaDetalii.Scara);
                    parameters[22] = new SqlParameter("@floor", parte.Adresa.AdresaDetalii.Etaj);
                    parameters[23] = new SqlParameter("@adresa", parte.Adresa.Adresa);

                    // Calls SqlHelper directly with the transaction, bypassing the base class
                    // helpers, so every row runs on the same connection and transaction opened
                    // above.
                    SqlHelper.ExecuteNonQuery(transaction, CommandType.StoredProcedure, "BulkParteInsert", parameters);
                }

                // Commit is reached only after every row succeeded; with three parties and a
                // failure on the third, nothing is committed and the catch rolls back the first
                // two.
                transaction.Commit();
                this.Connection.Close();

                // Returns 0 on success regardless of how many rows were inserted.
                return 0;
            }
            catch (Exception)
            {
                // Rollback undoes all rows sent so far, then the connection is closed and the
                // exception is rethrown.
                transaction.Rollback();
                this.Connection.Close();

                throw;
            }
        }
        
        /// <summary>
        /// Returns false when the party has at least one row in v_Parte_Parte_Detalii with
        /// IsCompleted = 0 and IsStatistical = 1, and true otherwise, including when the party has
        /// no rows at all.
        /// </summary>
        public Boolean IsStatisticalClosed(long id_parte)
        {
            try
            {
                SqlParameter[] arParams = new SqlParameter[1];

                StringBuilder sqlCmd = new StringBuilder();

                // COUNT(*) always yields one row with a number, 0 when nothing matches.
                sqlCmd.Append("select count(*) as nr from v_Parte_Parte_Detalii WHERE id_parte = @id_parte AND IsCompleted=0 AND IsStatistical=1");

                arParams[0] = new SqlParameter("@id_parte", id_parte);

                // Convert.ToInt32 turns the scalar object into an int; a count of 2 gives false, a
                // count of 0 gives true.
                if (Convert.ToInt32(ExecuteScalar(sqlCmd.ToString(), arParams)) != 0)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
