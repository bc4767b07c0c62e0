/*
 * Maps lookup-table rows returned by SqlClientNationalNomenclature into nomenclature entity
 * objects, and passes N_TipDocument inserts, updates and deletes straight through to the same DAL
 * class. Each public reader creates its own DAL client and takes the first table of the returned
 * DataSet. Each row goes through CreateBaseNomenclatureFromRow for the shared Id, Nume, Activ and
 * optional filter columns, and then, for some types, through a type-specific helper that fills the
 * extra columns. Lookups by id map only the first row, while list readers map every row in the
 * order the DataSet holds them. The class keeps no fields, so calls share no state and need no
 * particular order; the full and nested institution readers call other readers of this class to
 * attach related county and locality records.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ECRIS.Court.Entities;
using ECRIS.Court.Entities.NationalNomenclature;
using ECRIS.Court.DAL;
using log4net;
using System.Web;
using System.Xml.Serialization;
using System.Data;

namespace ECRIS.Court.BusinessLogic
{
    /// <summary>
    /// Instances carry nothing between calls, because every method builds a fresh
    /// SqlClientNationalNomenclature and keeps its results in locals.
    /// </summary>
    public class NationalNomenclatureController
    {
        #region Metode auxiliare

        /// <summary>
        /// Fills the shared base properties on nom and returns that same object, so callers can
        /// pass a new subtype instance and cast the result back to that subtype; the cast cannot
        /// fail because no other object is returned. The first three columns are read by position,
        /// so every query feeding this helper must put the id, the name and the active flag first,
        /// in that order, whatever their column names.
        /// </summary>
        private BaseNationalNomenclature CreateBaseNomenclatureFromRow(DataRow drow, BaseNationalNomenclature nom)
        {
            // Convert.ToInt32 throws InvalidCastException on a database null, so column 0 must
            // never be null in any result set mapped here.
            nom.Id = Convert.ToInt32(drow[0]);
            nom.Nume = drow[1].ToString();
            // Convert.ToByte throws InvalidCastException on null and OverflowException outside 0
            // to 255; a stored active value of 1 becomes the byte 1.
            nom.Activ = Convert.ToByte(drow[2]);
            // The four filter columns are optional, so result sets that lack them leave the
            // matching properties at their defaults, and one helper serves every nomenclature
            // table.
            if (drow.Table.Columns.Contains("filtru1"))
            {
                // A database null becomes a C# null. The cast to int? gives both branches of the
                // conditional the same type, so the expression compiles.
                nom.Filtru1 = (drow.IsNull("filtru1")) ? null : (int?)Convert.ToInt32(drow["filtru1"]);
            }
            if (drow.Table.Columns.Contains("filtru2"))
            {
                nom.Filtru2 = (drow.IsNull("filtru2")) ? null : (int?)Convert.ToInt32(drow["filtru2"]);
            }
            if (drow.Table.Columns.Contains("filtru3"))
            {
                nom.Filtru3 = (drow.IsNull("filtru3")) ? null : (int?)Convert.ToInt32(drow["filtru3"]);
            }
            if (drow.Table.Columns.Contains("filtru4"))
            {
                // filtru4 is converted to text with no IsNull check. Unlike filtru1 to filtru3, a
                // database null here does not become a C# null.
                nom.Filtru4 = drow["filtru4"].ToString();
            }
            return nom;
        }

        /// <summary>
        /// Runs after CreateBaseNomenclatureFromRow on the same row and object.
        /// DataRow.IsNull(string) throws ArgumentException when the column is missing, so the
        /// N_TipCetatenie query must always return id_parinte, even when every value is null.
        /// </summary>
        private void CreateNTipCetatenieFromRow(DataRow drow, N_TipCetatenie tc)
        {
            tc.Id_parinte = (drow.IsNull("id_parinte")) ? null : (int?)Convert.ToInt32(drow["id_parinte"]);
        }

        #endregion

        /// <summary>
        /// Returns N_TipCetatenie having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_TipCetatenie</returns>
        public N_TipCetatenie Get_N_TipCetatenieById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // The same DAL method serves both the lookup and the list; here the id is passed
                // and the second argument is left null.
                DataSet ds = oSqlClientNN.Get_N_TipCetatenie(id, null);

                N_TipCetatenie nn = null;
                // Tables[0] assumes the DAL always returns at least one table; an empty DataSet
                // raises IndexOutOfRangeException before the row count is checked.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Only the first row is mapped; any further rows in the table are ignored.
                    nn = (N_TipCetatenie)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipCetatenie());
                    // The base helper must run first, because it creates the typed object that
                    // this helper then completes with id_parinte.
                    CreateNTipCetatenieFromRow(ds.Tables[0].Rows[0], nn);
                }

                // The method returns null when no row matched, so callers must check for null
                // before using the result.
                return nn;
            }
            catch (Exception)
            {
                // A bare throw rethrows the caught exception with its original stack trace, so
                // this try/catch changes nothing; the same holds for the identical blocks in the
                // other methods.
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipCetatenie
        /// </summary>
        /// <returns>The list of N_TipCetatenie</returns>
        public List<N_TipCetatenie> Get_N_TipCetatenieList()
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipCetatenie> lista_nomenclatoare = new List<N_TipCetatenie>();
                // Both arguments are null, where the lookup by id passes the id, so no row
                // restriction is requested from this side.
                DataSet ds = oSqlClientNN.Get_N_TipCetatenie(null, null);

                // Zero rows give an empty list, never null, because the list is created before the
                // query.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // A new instance is created for each row, so every list entry is a
                        // distinct object and changing one does not affect the others.
                        N_TipCetatenie nomenclator = (N_TipCetatenie)CreateBaseNomenclatureFromRow(nn, new N_TipCetatenie());
                        CreateNTipCetatenieFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #region N_TipAntecedente

        /// <summary>
        /// Returns N_TipAntecedente having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_TipAntecedente</returns>
        public N_TipAntecedente Get_N_TipAntecedenteById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Same call shape as the other lookups: the id first and null for the second
                // argument.
                DataSet ds = oSqlClientNN.Get_N_TipAntecedente(id, null);

                N_TipAntecedente nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // N_TipAntecedente has no type-specific helper, so only the base and optional
                    // filter fields are filled.
                    nn = (N_TipAntecedente)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipAntecedente());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipAntecedente
        /// </summary>
        /// <returns>The list of N_TipAntecedente</returns>
        public List<N_TipAntecedente> Get_N_TipAntecedenteList()
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipAntecedente> lista_nomenclatoare = new List<N_TipAntecedente>();
                // Passing null for the id lets the DAL return every row it chooses for the list.
                DataSet ds = oSqlClientNN.Get_N_TipAntecedente(null, null);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // The cast back to N_TipAntecedente is safe because the helper returns the
                        // instance it was given.
                        lista_nomenclatoare.Add((N_TipAntecedente)CreateBaseNomenclatureFromRow(nn, new N_TipAntecedente()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_TipAntecedente

        #region N_TipCategorieCaz

        /// <summary>
        /// Returns N_TipCategorieCaz having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_TipCategorieCaz</returns>
        public N_TipCategorieCaz Get_N_TipCategorieCazById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // The order argument is omitted here, while the list readers below forward theirs.
                DataSet ds = oSqlClientNN.Get_N_TipCategorieCaz(id, null);

                N_TipCategorieCaz nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Only base fields are mapped for this type; no extra columns are read.
                    nn = (N_TipCategorieCaz)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipCategorieCaz());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipCategorieCaz
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_TipCategorieCaz</returns>
        public List<N_TipCategorieCaz> Get_N_TipCategorieCazList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipCategorieCaz> lista_nomenclatoare = new List<N_TipCategorieCaz>();
                // order is forwarded unchanged. Calling with no arguments gives an empty array by
                // params rules, but an explicit null call passes null through to the DAL.
                DataSet ds = oSqlClientNN.Get_N_TipCategorieCaz(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Rows are added in DataSet order, so any ordering comes only from what
                        // the DAL does with order.
                        lista_nomenclatoare.Add((N_TipCategorieCaz)CreateBaseNomenclatureFromRow(nn, new N_TipCategorieCaz()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list active N_TipCategorieCaz
        /// </summary>
        /// <returns>The list of N_TipCategorieCaz</returns>
        public List<N_TipCategorieCaz> Get_N_TipCategorieCazListActive(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipCategorieCaz> lista_nomenclatoare = new List<N_TipCategorieCaz>();
                // The only difference from Get_N_TipCategorieCazList is true instead of null as
                // the second argument.
                DataSet ds = oSqlClientNN.Get_N_TipCategorieCaz(null, true, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Mapping is identical to the unfiltered list, so both methods return the
                        // same kind of objects.
                        lista_nomenclatoare.Add((N_TipCategorieCaz)CreateBaseNomenclatureFromRow(nn, new N_TipCategorieCaz()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_TipCategorieCaz

        #region N_Judet

        /// <summary>
        /// Returns N_Judet having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Judet</returns>
        public N_Judet Get_N_JudetById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Lookup shape is identical to the other base-only types: id, then null.
                DataSet ds = oSqlClientNN.Get_N_Judet(id, null);

                N_Judet nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // The result is null when the id has no row. Get_N_InstitutieFullById and
                    // Get_N_InstitutieListNested then store that null in N_judet.
                    nn = (N_Judet)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_Judet());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_Judet
        /// </summary>
        /// <returns>The list of N_Judet</returns>
        public List<N_Judet> Get_N_JudetList()
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Judet> lista_nomenclatoare = new List<N_Judet>();
                // No order parameter exists for this list, so the DAL call takes only the two null
                // arguments.
                DataSet ds = oSqlClientNN.Get_N_Judet(null, null);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Only the base columns are read, so county rows need no extra columns.
                        lista_nomenclatoare.Add((N_Judet)CreateBaseNomenclatureFromRow(nn, new N_Judet()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_Judet

        #region N_Professions

        /// <summary>
        /// Returns N_Professions having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Professions</returns>
        public N_Professions Get_N_ProfessionsById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // The id restricts the query; the second argument stays null, as in the other
                // lookups.
                DataSet ds = oSqlClientNN.Get_N_Professions(id, null);

                N_Professions nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // N_Professions uses only the base mapping; any filter columns present are
                    // picked up by the base helper.
                    nn = (N_Professions)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_Professions());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_Professions
        /// </summary>
        /// <returns>The list of N_Professions</returns>
        public List<N_Professions> Get_N_ProfessionsList()
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Professions> lista_nomenclatoare = new List<N_Professions>();
                // Without an order parameter, row order is whatever the DAL returns.
                DataSet ds = oSqlClientNN.Get_N_Professions(null, null);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Each profession row becomes its own N_Professions instance.
                        lista_nomenclatoare.Add((N_Professions)CreateBaseNomenclatureFromRow(nn, new N_Professions()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_Professions

        #region N_Languages

        /// <summary>
        /// Returns N_Languages having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Languages</returns>
        public N_Languages Get_N_LanguagesById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Same lookup pattern: the id and a null second argument.
                DataSet ds = oSqlClientNN.Get_N_Languages(id, null);

                N_Languages nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // A missing id gives null, not an empty N_Languages.
                    nn = (N_Languages)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_Languages());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_Languages
        /// </summary>
        /// <returns>The list of N_Languages</returns>
        public List<N_Languages> Get_N_LanguagesList()
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Languages> lista_nomenclatoare = new List<N_Languages>();
                // Both arguments are null, so the list is not restricted by id.
                DataSet ds = oSqlClientNN.Get_N_Languages(null, null);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // The base mapping is the whole mapping for languages.
                        lista_nomenclatoare.Add((N_Languages)CreateBaseNomenclatureFromRow(nn, new N_Languages()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion

        #region N_Localitate

        /// <summary>
        /// Runs after the base helper on the same row. A null id_judet stays null, and a missing
        /// id_judet column throws ArgumentException from IsNull, so locality queries must include
        /// it.
        /// </summary>
        private void CreateNLocalitateFromRow(DataRow drow, N_Localitate loc)
        {
            loc.Id_judet = (drow.IsNull("id_judet")) ? null : (int?)Convert.ToInt32(drow["id_judet"]);
        }

        /// <summary>
        /// Returns N_Localitate having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Localitate</returns>
        public N_Localitate Get_N_LocalitateById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // The locality lookup follows the standard id and null call.
                DataSet ds = oSqlClientNN.Get_N_Localitate(id, null);

                N_Localitate nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    nn = (N_Localitate)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_Localitate());
                    // Id_judet is filled only here, so skipping this call would leave localities
                    // without their county reference.
                    CreateNLocalitateFromRow(ds.Tables[0].Rows[0], nn);
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_Localitate
        /// </summary>
        /// <returns>The list of N_Localitate</returns>
        public List<N_Localitate> Get_N_LocalitateList()
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Localitate> lista_nomenclatoare = new List<N_Localitate>();
                // The list query passes no id, so every locality row the DAL returns is mapped.
                DataSet ds = oSqlClientNN.Get_N_Localitate(null, null);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        N_Localitate nomenclator = (N_Localitate)CreateBaseNomenclatureFromRow(nn, new N_Localitate());
                        // Both helpers run on every row, just as in the lookup, so list items and
                        // looked-up items carry the same fields.
                        CreateNLocalitateFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_Localitate

        #region N_Institutie

        /// <summary>
        /// Every column named here must exist in the result set, or the indexer or IsNull throws
        /// ArgumentException. The text columns go through ToString with no null check, and the id
        /// columns become null when the database value is null. Id_judet and Id_localitate set here
        /// drive the extra lookups in the full and nested readers.
        /// </summary>
        private void CreateNInstitutieFromRow(DataRow drow, N_Institutie inst)
        {
            inst.Id_judet = (drow.IsNull("id_judet")) ? null : (int?)Convert.ToInt32(drow["id_judet"]);
            inst.Adresa = drow["adresa"].ToString();
            inst.ECRIS_appserver = drow["ECRIS_appserver"].ToString();
            inst.ECRIS_dbserver = drow["ECRIS_dbserver"].ToString();
            inst.ECRIS_replserver = drow["ECRIS_replserver"].ToString();
            inst.Id_localitate = (drow.IsNull("id_localitate")) ? null : (int?)Convert.ToInt32(drow["id_localitate"]);
            inst.Id_tipentitatejudiciara = (drow.IsNull("id_tipentitatejudiciara")) ? null : (int?)Convert.ToInt32(drow["Id_tipentitatejudiciara"]);
            inst.Id_tipierarhiejudiciara = (drow.IsNull("id_tipierarhiejudiciara")) ? null : (int?)Convert.ToInt32(drow["id_tipierarhiejudiciara"]);
            inst.Id_tipinstitutie = (drow.IsNull("id_tipinstitutie")) ? null : (int?)Convert.ToInt32(drow["id_tipinstitutie"]);
        }


        /// <summary>
        /// Returns N_Institutie having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Institutie</returns>
        public N_Institutie Get_N_InstitutieById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Uses the two-argument overload, while the list readers pass order as a third
                // argument.
                DataSet ds = oSqlClientNN.Get_N_Institutie(id, null);

                N_Institutie nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    nn = (N_Institutie)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_Institutie());
                    // Must follow the base helper, which creates the N_Institutie that this helper
                    // completes.
                    CreateNInstitutieFromRow(ds.Tables[0].Rows[0], nn);
                }
                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns N_Institutie having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Institutie</returns>
        public N_Institutie Get_N_InstitutieFullById(int id)
        {
            try
            {
                // At most three DAL calls run: one for the institution and one for each non-null
                // reference. For example, Id_judet 5 and a null Id_localitate give two calls and
                // leave N_localitate unset.
                N_Institutie nn = Get_N_InstitutieById(id);
                // Without this early return, reading Id_judet on a null result would throw
                // NullReferenceException.
                if (nn == null)
                    return null;
                if (nn.Id_judet != null)
                    nn.N_judet = this.Get_N_JudetById((int)nn.Id_judet);
                if (nn.Id_localitate != null)
                    nn.N_localitate = Get_N_LocalitateById((int)nn.Id_localitate);
                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_Institutie
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_Institutie</returns>
        public List<N_Institutie> Get_N_InstitutieList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Institutie> lista_nomenclatoare = new List<N_Institutie>();
                // order is forwarded together with null id and null active arguments.
                DataSet ds = oSqlClientNN.Get_N_Institutie(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        N_Institutie nomenclator = (N_Institutie)CreateBaseNomenclatureFromRow(nn, new N_Institutie());
                        // Only the flat fields are filled here; N_judet and N_localitate stay
                        // unset, unlike in Get_N_InstitutieListNested.
                        CreateNInstitutieFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list active N_Institutie
        /// </summary>
        /// <returns>The list of N_Institutie</returns>
        public List<N_Institutie> Get_N_InstitutieListActive(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Institutie> lista_nomenclatoare = new List<N_Institutie>();
                // The second argument is true here, where Get_N_InstitutieList passes null.
                DataSet ds = oSqlClientNN.Get_N_Institutie(null, true, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        N_Institutie nomenclator = (N_Institutie)CreateBaseNomenclatureFromRow(nn, new N_Institutie());
                        // Mapping is the same as the unfiltered list, so only the row selection
                        // differs.
                        CreateNInstitutieFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Unlike the other institution lists, active is a plain bool, so the caller always passes
        /// true or false and never null. Each row may add two more DAL calls: 30 rows with both
        /// references set give 1 + 30 × 2 = 61 queries.
        /// </summary>
        public List<N_Institutie> Get_N_InstitutieListNested(bool active, params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Institutie> lista_nomenclatoare = new List<N_Institutie>();
                // The active flag is forwarded as given; the DAL's handling of false is not
                // defined here.
                DataSet ds = oSqlClientNN.Get_N_Institutie(null, active, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        N_Institutie nomenclator = (N_Institutie)CreateBaseNomenclatureFromRow(nn, new N_Institutie());
                        CreateNInstitutieFromRow(nn, nomenclator);
                        if (nomenclator.Id_judet != null)
                            nomenclator.N_judet = Get_N_JudetById(((int)nomenclator.Id_judet));
                        if (nomenclator.Id_localitate != null)
                            nomenclator.N_localitate = Get_N_LocalitateById((int)nomenclator.Id_localitate);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_Institutie

        #region N_TipParteInDosar

        /// <summary>
        /// Convert.ToBoolean throws InvalidCastException on a database null, so participant and
        /// se_citeaza must never be null. A numeric 0 gives false and any other number gives true.
        /// </summary>
        private void CreateNTipParteInDosarFromRow(DataRow drow, N_TipParteInDosar tip)
        {
            tip.Participant = Convert.ToBoolean(drow["participant"]);
            tip.Se_citeaza = Convert.ToBoolean(drow["se_citeaza"]);
        }

        /// <summary>
        /// Returns N_TipParteInDosar having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_TipParteInDosar</returns>
        public N_TipParteInDosar Get_N_TipParteInDosarById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // The extra filter arguments are null, so only the id restricts the
                // result.
                DataSet ds = oSqlClientNN.Get_N_TipParteInDosar(id, null, null, null);

                N_TipParteInDosar nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    nn = (N_TipParteInDosar)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipParteInDosar());
                    // Without this second helper, Participant and Se_citeaza would keep their
                    // default values.
                    CreateNTipParteInDosarFromRow(ds.Tables[0].Rows[0], nn);
                }
                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipParteInDosar
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_TipParteInDosar</returns>
        public List<N_TipParteInDosar> Get_N_TipParteInDosarList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipParteInDosar> lista_nomenclatoare = new List<N_TipParteInDosar>();
                // The order array is passed last; the lookup by id passes none.
                DataSet ds = oSqlClientNN.Get_N_TipParteInDosar(null, null, null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        N_TipParteInDosar nomenclator = (N_TipParteInDosar)CreateBaseNomenclatureFromRow(nn, new N_TipParteInDosar());
                        // Each row gets both mappings, so list items match what the lookup
                        // returns.
                        CreateNTipParteInDosarFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion N_TipParteInDosar

        #region N_Tara

        /// <summary>
        /// Returns N_Tara having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Tara</returns>
        public N_Tara Get_N_TaraById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // No order array is passed, so the lookup by id requests no explicit ordering.
                DataSet ds = oSqlClientNN.Get_N_Tara(id, null);

                N_Tara nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // N_Tara has no extra columns, so the base mapping is complete.
                    nn = (N_Tara)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_Tara());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_Tara
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_Tara</returns>
        public List<N_Tara> Get_N_TaraList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Tara> lista_nomenclatoare = new List<N_Tara>();
                // Countries accept an order, forwarded as the third argument.
                DataSet ds = oSqlClientNN.Get_N_Tara(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Each country row becomes a new N_Tara in DataSet order.
                        lista_nomenclatoare.Add((N_Tara)CreateBaseNomenclatureFromRow(nn, new N_Tara()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion N_Tara
        #region N_TipDocument

        /// <summary>
        /// The nullable flags and ids become null on a database null. cale_fisier, filtru_rezervat
        /// and filtru4 are converted to text without a null check. incoming and outgoing must be
        /// non-null, or Convert.ToBoolean throws.
        /// </summary>
        private void CreateNTipDocumentFromRow(DataRow drow, N_TipDocument tipDocument)
        {
            tipDocument.CaleFisier = drow["cale_fisier"].ToString();
            tipDocument.Se_editeaza = (drow.IsNull("se_editeaza")) ? null : (bool?)Convert.ToBoolean(drow["se_editeaza"]);
            tipDocument.Necesita_confirmare = (drow.IsNull("necesita_confirmare")) ? null : (bool?)Convert.ToBoolean(drow["necesita_confirmare"]);
            tipDocument.Id_tipcategoriecaz = (drow.IsNull("id_tipcategoriecaz")) ? null : (int?)Convert.ToInt32(drow["id_tipcategoriecaz"]);
            tipDocument.Tip_petitie = (drow.IsNull("tip_petitie")) ? null : (bool?)Convert.ToBoolean(drow["tip_petitie"]);
            tipDocument.Tip_in_dosar = (drow.IsNull("tip_in_dosar")) ? null : (bool?)Convert.ToBoolean(drow["tip_in_dosar"]);
            tipDocument.Tip_cerere = (drow.IsNull("tip_cerere")) ? null : (bool?)Convert.ToBoolean(drow["tip_cerere"]);
            tipDocument.Tip_genereaza_dosar = (drow.IsNull("tip_genereaza_dosar")) ? null : (bool?)Convert.ToBoolean(drow["tip_genereaza_dosar"]);
            tipDocument.Id_institutie = (drow.IsNull("id_institutie")) ? null : (int?)Convert.ToInt32(drow["id_institutie"]);
            tipDocument.Filtru_rezervat = drow["filtru_rezervat"].ToString();
            // The base helper has already set Filtru4 when the column exists; reading it again
            // here means a result set without filtru4 throws ArgumentException instead of being
            // skipped.
            tipDocument.Filtru4 = drow["filtru4"].ToString();
            tipDocument.Incoming = Convert.ToBoolean(drow["incoming"]);
            tipDocument.Outgoing = Convert.ToBoolean(drow["outgoing"]);
        }
        /// <summary>
        /// Insert N_TipDocument
        /// </summary>
        /// <param name="tipDocument">The value of N_TipDocument record</param>
        public int Insert_N_TipDocument(N_TipDocument tipDocument)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Only the listed properties are sent, and the int result is returned exactly as
                // the DAL gives it. The filter is sent as a bool: an exact, case-sensitive match
                // on Filtru4 gives true, while null or any other text, including different letter
                // case, gives false. A record read back with that exact filtru4 value therefore
                // keeps true when it is saved again.
                return oSqlClientNN.Insert_N_TipDocument(
                    tipDocument.Nume,
                    tipDocument.CaleFisier,
                    tipDocument.Se_editeaza,
                    tipDocument.Necesita_confirmare,
                    tipDocument.Tip_petitie,
                    tipDocument.Tip_in_dosar,
                    tipDocument.Tip_cerere,
                    tipDocument.Id_institutie,
                    tipDocument.Filtru4 == "|INCHEIERE|",
                    tipDocument.Activ,
                    tipDocument.Incoming,
                    tipDocument.Outgoing
                    );
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Update N_TipDocument
        /// </summary>
        /// <param name="tipDocument">The value of N_TipDocument record (including Id)</param>
        public int Update_N_TipDocument(N_TipDocument tipDocument)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Id leads the argument list, and the remaining arguments follow the same order
                // and the same Filtru4 comparison as the insert, so the two calls must be changed
                // together.
                return oSqlClientNN.Update_N_TipDocument(
                    tipDocument.Id,
                    tipDocument.Nume,
                    tipDocument.CaleFisier,
                    tipDocument.Se_editeaza,
                    tipDocument.Necesita_confirmare,
                    tipDocument.Tip_petitie,
                    tipDocument.Tip_in_dosar,
                    tipDocument.Tip_cerere,
                    tipDocument.Id_institutie,
                    tipDocument.Filtru4 == "|INCHEIERE|",
                    tipDocument.Activ,
                    tipDocument.Incoming,
                    tipDocument.Outgoing
                    );
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Delete N_TipDocument
        /// </summary>
        /// <param name="tipDocument">The value of N_TipDocument record (including Id)</param>
        public int Delete_N_TipDocument(N_TipDocument tipDocument)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Only Id is read from the object. A null tipDocument throws
                // NullReferenceException before the DAL is called.
                return oSqlClientNN.Delete_N_TipDocument(tipDocument.Id);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Select N_TipDocument
        /// </summary>
        /// <param name="id">The Id of the record</param>
        /// <returns>the record</returns>
        public N_TipDocument Get_N_TipDocumentById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                DataSet ds = oSqlClientNN.Get_N_TipDocument(id, null);
                // The default instance is returned unchanged when no row matches. Callers
                // therefore never receive null and must check its fields to tell a missing record
                // apart.
                N_TipDocument nn = new N_TipDocument();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // When a row exists, a fresh object replaces the placeholder created above,
                    // which is then discarded.
                    nn = (N_TipDocument)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipDocument());
                    CreateNTipDocumentFromRow(ds.Tables[0].Rows[0], nn);
                }
                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Select all N_TipDocument objects
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>List of objects</returns>
        public List<N_TipDocument> Get_N_TipDocumentList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipDocument> lista_nomenclatoare = new List<N_TipDocument>();
                DataSet ds = oSqlClientNN.Get_N_TipDocument(null, null, order);
                // This variable is overwritten on every pass. Each added item is still a separate
                // object because a new N_TipDocument is created for every row.
                N_TipDocument nomenclator = new N_TipDocument();
                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        nomenclator = (N_TipDocument)CreateBaseNomenclatureFromRow(nn, new N_TipDocument());
                        // Both helpers run for every row, so CreateNTipDocumentFromRow's column
                        // requirements apply to the whole list query.
                        CreateNTipDocumentFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_TipDocument

        #region N_TipStadiuProcesual

        /// <summary>
        /// Convert.ToByte throws on a null distribution_weight or on a value outside 0 to 255.
        /// </summary>
        private void CreateNTipStadiuProcesualFromRow(DataRow drow, N_TipStadiuProcesual tip)
        {
            tip.Distribution_weight = Convert.ToByte(drow["distribution_weight"]);
        }

        /// <summary>
        /// Returns N_TipStadiuProcesual having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_TipStadiuProcesual</returns>
        public N_TipStadiuProcesual Get_N_TipStadiuProcesualById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                DataSet ds = oSqlClientNN.Get_N_TipStadiuProcesual(id, null);

                // As with N_TipDocument, a missing id returns this default instance rather than
                // null.
                N_TipStadiuProcesual nn = new N_TipStadiuProcesual();

                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Only the base helper runs on this row, so Distribution_weight is not filled
                    // by this lookup.
                    nn = (N_TipStadiuProcesual)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipStadiuProcesual());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipStadiuProcesual
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_TipStadiuProcesual</returns>
        public List<N_TipStadiuProcesual> Get_N_TipStadiuProcesualList(bool active, params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipStadiuProcesual> lista_nomenclatoare = new List<N_TipStadiuProcesual>();

                // active is forwarded as a non-nullable bool, so this list never passes null for
                // that argument.
                DataSet ds = oSqlClientNN.Get_N_TipStadiuProcesual(null, active, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Rows are mapped with the base helper only, in DataSet order.
                        N_TipStadiuProcesual nomenclator = (N_TipStadiuProcesual)CreateBaseNomenclatureFromRow(nn, new N_TipStadiuProcesual());
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_TipStadiuProcesual


        #region N_TipObiectDosar
        /// <summary>
        /// id_tipcategoriecaz and family_violence are converted without a null check, so a database
        /// null in either throws InvalidCastException. The other three become null when empty.
        /// Id_tipcategoriecaz set here is the value that Get_N_TipObiectDosarContaining filters on.
        /// </summary>
        private void CreateNTipObiectDosarFromRow(DataRow drow, N_TipObiectDosar tip)
        {
            tip.Id_tipcategoriecaz = Convert.ToInt32(drow["id_tipcategoriecaz"]);
            tip.Id_tiptermen = (drow.IsNull("id_tiptermen")) ? null : (int?)Convert.ToInt32(drow["id_tiptermen"]);
            tip.Complexitate = (drow.IsNull("complexitate")) ? null : (int?)Convert.ToInt32(drow["complexitate"]);
            tip.Perioda_archivare = (drow.IsNull("perioda_archivare")) ? null : (byte?)Convert.ToByte(drow["perioda_archivare"]);
            tip.Family_violence = Convert.ToBoolean(drow["family_violence"]);
        }

        /// <summary>
        /// Returns N_TipObiectDosar having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_TipObiectDosar</returns>
        public N_TipObiectDosar Get_N_TipObiectDosarById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // This placeholder is the result when no row matches, so the method never returns
                // null.
                N_TipObiectDosar nn = new N_TipObiectDosar();
                DataSet ds = oSqlClientNN.Get_N_TipObiectDosar(id, null);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    nn = (N_TipObiectDosar)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipObiectDosar());
                    // The type-specific fields are filled on the object created by the base
                    // helper, not on the placeholder.
                    CreateNTipObiectDosarFromRow(ds.Tables[0].Rows[0], nn);
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipObiectDosar
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_TipObiectDosar</returns>
        public List<N_TipObiectDosar> Get_N_TipObiectDosarList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipObiectDosar> lista_nomenclatoare = new List<N_TipObiectDosar>();
                N_TipObiectDosar nomenclator = new N_TipObiectDosar();
                // Unfiltered list: null id, null second argument and the caller's order.
                DataSet ds = oSqlClientNN.Get_N_TipObiectDosar(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        nomenclator = (N_TipObiectDosar)CreateBaseNomenclatureFromRow(nn, new N_TipObiectDosar());
                        // Every row must meet CreateNTipObiectDosarFromRow's non-null rules, or
                        // the whole list call fails.
                        CreateNTipObiectDosarFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the active record list of N_TipObiectDosar
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_TipObiectDosar</returns>
        public List<N_TipObiectDosar> Get_N_TipObiectDosarListActive(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipObiectDosar> lista_nomenclatoare = new List<N_TipObiectDosar>();
                N_TipObiectDosar nomenclator = new N_TipObiectDosar();
                // true in the second position is the only difference from
                // Get_N_TipObiectDosarList.
                DataSet ds = oSqlClientNN.Get_N_TipObiectDosar(null, true, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        nomenclator = (N_TipObiectDosar)CreateBaseNomenclatureFromRow(nn, new N_TipObiectDosar());
                        // Mapping matches the unfiltered list, so Id_tipcategoriecaz is filled for
                        // the filter in Get_N_TipObiectDosarContaining.
                        CreateNTipObiectDosarFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipObiectDosar
        /// </summary>
        /// <param name="id_tipCategorieCaz">Filtru - Id category</param>
        /// <param name="order">Record order by columns</param>
        /// <returns>The active N_TipObiectDosar records of the category</returns>
        public List<N_TipObiectDosar> Get_N_TipObiectDosarContaining(int id_tipCategorieCaz, params string[] order)
        {
            // Loads the whole active list and filters it in memory, so each call costs one full
            // query. For example, active records in categories 3, 7 and 3 with id 3 give the two
            // category-3 records, in their original order. FindAll returns a new list, which is
            // empty when nothing matches.
            return Get_N_TipObiectDosarListActive(order).FindAll(tipObiectDosar => tipObiectDosar.Id_tipcategoriecaz == id_tipCategorieCaz);
        }


        #endregion

        #region N_Studii
        /// <summary>
        /// Returns N_Studii having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_Studii</returns>
        public N_Studii Get_N_StudiiById(int id)
        {
            try
            {
                // The client is local, like in every reader, so nothing is kept between calls.
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // No order is passed, as in the other lookups by id.
                DataSet ds = oSqlClientNN.Get_N_Studii(id, null);

                N_Studii nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Returns null when the id is absent, unlike the N_TipDocument lookup.
                    nn = (N_Studii)this.CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_Studii());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_Studii
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_Studii</returns>
        public List<N_Studii> Get_N_StudiiList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_Studii> lista_nomenclatoare = new List<N_Studii>();
                // order is forwarded as the third argument, after two nulls.
                DataSet ds = oSqlClientNN.Get_N_Studii(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Only base fields are mapped for N_Studii.
                        lista_nomenclatoare.Add((N_Studii)CreateBaseNomenclatureFromRow(nn, new N_Studii()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion

        #region N_QualityOfAccusedParty

        /// <summary>
        /// Returns N_QualityOfAccusedParty having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_QualityOfAccusedParty</returns>
        public N_QualityOfAccusedParty Get_N_QualityOfAccusedPartyById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // No order is passed. The null active filter means
                // inactive records are found too.
                DataSet ds = oSqlClientNN.Get_N_QualityOfAccusedParty(id, null);

                N_QualityOfAccusedParty nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // The result stays null when no row exists.
                    nn = (N_QualityOfAccusedParty)this.CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_QualityOfAccusedParty());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_QualityOfAccusedParty
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_QualityOfAccusedParty</returns>
        public List<N_QualityOfAccusedParty> Get_N_QualityOfAccusedPartyList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_QualityOfAccusedParty> lista_nomenclatoare = new List<N_QualityOfAccusedParty>();
                // The list passes null for both filters and forwards order.
                DataSet ds = oSqlClientNN.Get_N_QualityOfAccusedParty(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // Each row is mapped with the base helper alone.
                        lista_nomenclatoare.Add((N_QualityOfAccusedParty)CreateBaseNomenclatureFromRow(nn, new N_QualityOfAccusedParty()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion

        /// <summary>
        /// Checks whether N_TipObiectDosar having the primary key equal to id is related to a profession
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>true if a relation exists</returns>
        public bool Get_N_TipObiectDosar_IsRelatedToProfessionById(int id)
        {
            try
            {
                bool isRelated = false;
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // Any non-null object counts as a relation, so even a returned 0 or false gives
                // true; only a null reference gives false.
                object result = oSqlClientNN.Get_N_TipObiectDosar_IsRelatedToProfession(id);
                if (result != null)
                {
                    isRelated = true;
                }
                return isRelated;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #region N_ModeOfParticipation

        /// <summary>
        /// description is converted to text with no null check, and a result set without that
        /// column throws ArgumentException.
        /// </summary>
        private void CreateNModeOfParticipationFromRow(DataRow drow, N_ModeOfParticipation obj)
        {
            obj.Description = drow["description"].ToString();
        }

        /// <summary>
        /// Returns N_ModeOfParticipation having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_ModeOfParticipation</returns>
        public N_ModeOfParticipation Get_N_ModeOfParticipationById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                DataSet ds = oSqlClientNN.Get_N_ModeOfParticipation(id, null);

                N_ModeOfParticipation nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    nn = (N_ModeOfParticipation)this.CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_ModeOfParticipation());
                    // Called after the base helper so that Description is set on the typed object
                    // that gets returned.
                    CreateNModeOfParticipationFromRow(ds.Tables[0].Rows[0], nn);
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_ModeOfParticipation
        /// </summary>
        /// <returns>The list of N_ModeOfParticipation</returns>
        public List<N_ModeOfParticipation> Get_N_ModeOfParticipationList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_ModeOfParticipation> lista_nomenclatoare = new List<N_ModeOfParticipation>();
                // Same call shape as the other ordered lists: null, null, order.
                DataSet ds = oSqlClientNN.Get_N_ModeOfParticipation(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        N_ModeOfParticipation nomenclator = (N_ModeOfParticipation)this.CreateBaseNomenclatureFromRow(nn, new N_ModeOfParticipation());
                        // Both helpers run for every row, so list items carry Description just as
                        // the lookup result does.
                        CreateNModeOfParticipationFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion N_ModeOfParticipation

        #region N_ModeOfInfractions

        /// <summary>
        /// Mirrors the participation helper: description is read as text, and the column must be
        /// present.
        /// </summary>
        private void CreateNModeOfInfractionsFromRow(DataRow drow, N_ModeOfInfractions obj)
        {
            obj.Description = drow["description"].ToString();
        }

        /// <summary>
        /// Returns N_ModeOfInfractions having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_ModeOfInfractions</returns>
        public N_ModeOfInfractions Get_N_ModeOfInfractionsById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // The id is the only filter, and no order is passed.
                DataSet ds = oSqlClientNN.Get_N_ModeOfInfractions(id, null);

                N_ModeOfInfractions nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    nn = (N_ModeOfInfractions)this.CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_ModeOfInfractions());
                    // Description is filled on the object just created from the first row.
                    CreateNModeOfInfractionsFromRow(ds.Tables[0].Rows[0], nn);
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_ModeOfInfractions
        /// </summary>
        /// <returns>The list of N_ModeOfInfractions</returns>
        public List<N_ModeOfInfractions> Get_N_ModeOfInfractionsList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_ModeOfInfractions> lista_nomenclatoare = new List<N_ModeOfInfractions>();
                // The unfiltered list forwards order after two null arguments.
                DataSet ds = oSqlClientNN.Get_N_ModeOfInfractions(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        N_ModeOfInfractions nomenclator = (N_ModeOfInfractions)this.CreateBaseNomenclatureFromRow(nn, new N_ModeOfInfractions());
                        // Without this call, list items would lack Description while lookups would
                        // have it.
                        CreateNModeOfInfractionsFromRow(nn, nomenclator);
                        lista_nomenclatoare.Add(nomenclator);
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }
        #endregion N_ModeOfInfractions

        #region N_TipClass

        /// <summary>
        /// Returns N_TipClass having the primary key equal to id
        /// </summary>
        /// <param name="id">The primary key of the record</param>
        /// <returns>null or N_TipClass</returns>
        public N_TipClass Get_N_TipClassById(int id)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                // The lookup passes the id and null, as for the other base-only types.
                DataSet ds = oSqlClientNN.Get_N_TipClass(id, null);

                N_TipClass nn = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    // Only base fields are mapped, and a missing id gives null.
                    nn = (N_TipClass)CreateBaseNomenclatureFromRow(ds.Tables[0].Rows[0], new N_TipClass());
                }

                return nn;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list of N_TipClass
        /// </summary>
        /// <param name="order">Records order by column array</param>
        /// <returns>The list of N_TipClass</returns>
        public List<N_TipClass> Get_N_TipClassList(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipClass> lista_nomenclatoare = new List<N_TipClass>();
                // The unfiltered list passes null in the second position.
                DataSet ds = oSqlClientNN.Get_N_TipClass(null, null, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        lista_nomenclatoare.Add((N_TipClass)CreateBaseNomenclatureFromRow(nn, new N_TipClass()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns the list active N_TipClass
        /// </summary>
        /// <returns>The list of N_TipClass</returns>
        public List<N_TipClass> Get_N_TipClassListActive(params string[] order)
        {
            try
            {
                SqlClientNationalNomenclature oSqlClientNN = new SqlClientNationalNomenclature();
                List<N_TipClass> lista_nomenclatoare = new List<N_TipClass>();
                // true replaces null in the second position, which is the only difference from
                // Get_N_TipClassList.
                DataSet ds = oSqlClientNN.Get_N_TipClass(null, true, order);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow nn in ds.Tables[0].Rows)
                    {
                        // The mapping is identical to the unfiltered list.
                        lista_nomenclatoare.Add((N_TipClass)CreateBaseNomenclatureFromRow(nn, new N_TipClass()));
                    }
                }

                return lista_nomenclatoare;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion N_TipClass
    }
}
