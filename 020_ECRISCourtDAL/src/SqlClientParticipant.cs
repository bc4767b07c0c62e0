/*
 * Reads and writes participant rows keyed by id_participant and id_dosar through the helpers
 * inherited from SqlClientBase. The four read methods build a SELECT over a view in a
 * StringBuilder, add a filter for each id argument that has a value, and pass the text and a
 * fixed-size parameter array to ExecuteDataSet. The four write methods fill a SqlParameter array
 * in one initializer and run a named stored procedure through ExecuteProcedure, returning its
 * integer. No fields are kept, so each call stands alone and calls may come in any order; every
 * catch rethrows the exception unchanged.
 */
using System;
using System.Text;
using System.Data;
using System.Data.SqlClient;

namespace ECRIS.Court.DAL
{
    /// <summary>
    /// Holds no fields of its own; all database access goes through the inherited ExecuteDataSet
    /// and ExecuteProcedure.
    /// </summary>
    public class SqlClientParticipant : SqlClientBase
    {
        public DataSet GetParticipant(long? id_participant, long? id_dosar)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                SqlParameter[] arParms = new SqlParameter[2];

                sb.Append("SELECT id_participant, ");
                sb.Append("id_tipparticipant, ");
                sb.Append("nume, ");
                sb.Append("id_dosar, ");
                sb.Append("id_institutie_src, ");
                sb.Append("nume_institutie_src ");
                sb.Append("FROM  v_Participant ");

                // WHERE 1=1 is always true, so each optional filter below can begin with AND
                // whether or not another filter came before it.
                sb.Append("WHERE 1=1 ");
                if (id_participant != null)
                {
                    sb.Append("AND id_participant = @id_participant ");
                    // The parameter is built from the long inside the nullable, and its name must
                    // match the @id_participant placeholder in the text exactly.
                    arParms[0] = new SqlParameter("@id_participant", id_participant.Value);
                }

                if (id_dosar != null)
                {
                    sb.Append("AND id_dosar = @id_dosar ");
                    arParms[1] = new SqlParameter("@id_dosar", id_dosar.Value);
                }

                // ExecuteDataSet receives the finished text; the id values travel only as
                // parameters and are never spliced into the SQL.
                return ExecuteDataSet(sb.ToString(), arParms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Same pattern with a single optional filter over v_Participant_Detalii: a null id returns
        /// all rows of the view, a given id only the rows whose id_participant matches, and the
        /// one-slot array stays {null} when no filter is added.
        /// </summary>
        public DataSet GetParticipantDetalii(long? id_participant)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                SqlParameter[] arParms = new SqlParameter[1];

                sb.Append("SELECT [id_participant], ");
                sb.Append("[data_nasterii], ");
                sb.Append("[nume_tata], ");
                sb.Append("[nume_mama], ");
                sb.Append("[locul_nastere], ");
                sb.Append("[minor], ");
                sb.Append("[sex], ");
                sb.Append("[id_judet_nastere] ");
                sb.Append("FROM [dbo].[v_Participant_Detalii] ");

                sb.Append("WHERE 1=1 ");
                if (id_participant != null)
                {
                    sb.Append("AND id_participant = @id_participant ");
                    arParms[0] = new SqlParameter("@id_participant", id_participant.Value);
                }

                return ExecuteDataSet(sb.ToString(), arParms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Unlike the other reads, id_dosar is required and not nullable, so the WHERE clause is
        /// always present and the single parameter slot is always filled; each row pairs
        /// id_participant with id_adresa and the este_domiciliu value.
        /// </summary>
        public DataSet GetParticipantWithAdresa(long id_dosar)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                SqlParameter[] arParms = new SqlParameter[1];

                sb.Append("SELECT nume, ");
                sb.Append("id_institutie_src, ");
                sb.Append("institutie, ");
                sb.Append("nume_institutie_src, ");
                sb.Append("tipparteindosar, ");
                sb.Append("este_domiciliu, ");
                sb.Append("id_participant, ");
                sb.Append("id_adresa ");
                sb.Append("FROM v_Participant_Adresa_Informatii_Complete nolock ");
                sb.Append("WHERE id_dosar = @id_dosar ");
                arParms[0] = new SqlParameter("@id_dosar", id_dosar);

                return ExecuteDataSet(sb.ToString(), arParms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Reads rows linking participants to id_dosar from v_Dosar_Participant, including id_parte
        /// and tip_relatie_cu_partea, with the same two optional filters and slot layout as
        /// GetParticipant.
        /// </summary>
        public DataSet GetDosarParticipant(long? id_participant, long? id_dosar)
        {
            try
            {
                StringBuilder sb = new StringBuilder();
                SqlParameter[] arParms = new SqlParameter[2];

                sb.Append("SELECT id_parte, ");
                sb.Append("tip_relatie_cu_partea, ");
                sb.Append("id_participant, ");
                sb.Append("id_dosar, ");
                sb.Append("id ");
                sb.Append("FROM  v_Dosar_Participant ");

                sb.Append("WHERE 1=1 ");
                if (id_participant != null)
                {
                    sb.Append("AND id_participant = @id_participant ");
                    // Here the nullable itself is passed; inside this branch it has a value, so it
                    // boxes to the same long that .Value would give.
                    arParms[0] = new SqlParameter("@id_participant", id_participant);
                }

                if (id_dosar != null)
                {
                    sb.Append("AND id_dosar = @id_dosar ");
                    arParms[1] = new SqlParameter("@id_dosar", id_dosar);
                }

                return ExecuteDataSet(sb.ToString(), arParms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Sends the eight personal-detail values of one participant, keyed by id_participant, to
        /// Participant_Detalii_Modifica and returns ExecuteProcedure's integer unchanged.
        /// </summary>
        public int UpdateParticipantDetalii(long id_participant, DateTime? data_nasterii, string nume_tata, string nume_mama, string locul_nastere, bool? minor, bool? sex ,int? id_judet_nastere)
        {
            try
            {
                SqlParameter[] parms = new SqlParameter[9]
                {
                    new SqlParameter("@id_participant", id_participant),
                    new SqlParameter("@data_nasterii", data_nasterii),
                    new SqlParameter("@nume_tata", nume_tata),
                    new SqlParameter("@nume_mama", nume_mama),
                    new SqlParameter("@locul_nastere", locul_nastere),
                    new SqlParameter("@minor", minor),
                    new SqlParameter("@sex", sex),
                    new SqlParameter("@id_judet_nastere",id_judet_nastere),
                    null
                };
                return ExecuteProcedure("Participant_Detalii_Modifica", parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Changes a participant, the address chosen by id_adresa and the personal details in a
        /// single Participant_Modifica call. The parameters come in groups: id_dosar and the
        /// participant keys, type and name, address parts from id_judet to id_tara, se_emit_citatii
        /// and este_domiciliu, the id_parte_txt and tip_relatie_cu_partea link fields, the source
        /// institution, then the same detail fields UpdateParticipantDetalii sends.
        /// </summary>
        public int Update(long id_dosar, long id_participant, long id_adresa, int id_tipparticipant, string nume, int? id_judet, string localitate, string comuna, string strada, string numar, string bloc, string scara, string etaj, string apartament, string cod_postal, string inlocuitor_adresa, int? id_tara, bool? se_emit_citatii, bool? este_domiciliu, string id_parte_txt, int? tip_relatie_cu_partea, int? id_institutie_src, string nume_institutie_src,DateTime? data_nasterii, string nume_tata, string nume_mama, string locul_nastere, bool? minor, bool? sex, int? id_judet_nastere)
        {
            try
            {
                // The explicit size 30 must equal the number of initializer entries or the code
                // will not compile, so adding a field means changing both.
                SqlParameter[] parms = new SqlParameter[30]
                {
                    new SqlParameter("@id_dosar", id_dosar),
                    new SqlParameter("@id_participant", id_participant),
                    new SqlParameter("@id_adresa", id_adresa),
                    new SqlParameter("@id_tipparticipant", id_tipparticipant),
                    new SqlParameter("@nume", nume),
                    new SqlParameter("@id_judet", id_judet),
                    new SqlParameter("@localitate", localitate),
                    new SqlParameter("@comuna", comuna),
                    new SqlParameter("@strada", strada),
                    new SqlParameter("@numar", numar),
                    new SqlParameter("@bloc", bloc),
                    new SqlParameter("@scara", scara),
                    new SqlParameter("@etaj", etaj),
                    new SqlParameter("@apartament", apartament),
                    new SqlParameter("@cod_postal", cod_postal),
                    new SqlParameter("@inlocuitor_adresa", inlocuitor_adresa),
                    new SqlParameter("@id_tara", id_tara),
                    new SqlParameter("@se_emit_citatii", se_emit_citatii),
                    new SqlParameter("@este_domiciliu", este_domiciliu),
                    new SqlParameter("@id_parte_txt", id_parte_txt),
                    new SqlParameter("@tip_relatie_cu_partea", tip_relatie_cu_partea),
                    new SqlParameter("@id_institutie_src", id_institutie_src),
                    new SqlParameter("@nume_institutie_src", nume_institutie_src),
                    new SqlParameter("@data_nasterii", data_nasterii),
                    new SqlParameter("@nume_tata", nume_tata),
                    new SqlParameter("@nume_mama", nume_mama),
                    new SqlParameter("@locul_nastere", locul_nastere),
                    new SqlParameter("@minor", minor),
                    new SqlParameter("@sex", sex),
                    new SqlParameter("@id_judet_nastere", id_judet_nastere)
                };
                return ExecuteProcedure("Participant_Modifica", parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Creates a participant through Participant_Adauga. Compared with Update it has no
        /// id_adresa and adds judecat_arest plus JudecatInArestDays, JudecatInArestMonths and
        /// JudecatInArestYears, sent as three separate short values rather than one combined
        /// period; id_participant is passed in by the caller.
        /// </summary>
        public int Insert(long id_dosar, long id_participant, int id_tipparticipant, string nume, int? id_judet, string localitate, string comuna, string strada, string numar, string bloc, string scara, string etaj, string apartament, string cod_postal, string inlocuitor_adresa, int? id_tara, bool? se_emit_citatii, bool? este_domiciliu, string id_parte_txt, int? tip_relatie_cu_partea, int? id_institutie_src, string nume_institutie_src, DateTime? data_nasterii, string nume_tata, string nume_mama, string locul_nastere, bool? minor, bool? sex, int? id_judet_nastere,bool? judecat_arest,short? JudecatInArestDays,short? JudecatInArestMonths,short? JudecatInArestYears)
        {
            try
            {
                // Of the 33 entries, the first 29 follow Update's list in the same order without
                // @id_adresa, and the last four carry the arrest fields.
                SqlParameter[] parms = new SqlParameter[33]
                {
                    new SqlParameter("@id_dosar", id_dosar),
                    new SqlParameter("@id_participant", id_participant),
                    new SqlParameter("@id_tipparticipant", id_tipparticipant),
                    new SqlParameter("@nume", nume),
                    new SqlParameter("@id_judet", id_judet),
                    new SqlParameter("@localitate", localitate),
                    new SqlParameter("@comuna", comuna),
                    new SqlParameter("@strada", strada),
                    new SqlParameter("@numar", numar),
                    new SqlParameter("@bloc", bloc),
                    new SqlParameter("@scara", scara),
                    new SqlParameter("@etaj", etaj),
                    new SqlParameter("@apartament", apartament),
                    new SqlParameter("@cod_postal", cod_postal),
                    new SqlParameter("@inlocuitor_adresa", inlocuitor_adresa),
                    new SqlParameter("@id_tara", id_tara),
                    new SqlParameter("@se_emit_citatii", se_emit_citatii),
                    new SqlParameter("@este_domiciliu", este_domiciliu),
                    new SqlParameter("@id_parte_txt", id_parte_txt),
                    new SqlParameter("@tip_relatie_cu_partea", tip_relatie_cu_partea),
                    new SqlParameter("@id_institutie_src", id_institutie_src),
                    new SqlParameter("@nume_institutie_src", nume_institutie_src),
                    new SqlParameter("@data_nasterii", data_nasterii),
                    new SqlParameter("@nume_tata", nume_tata),
                    new SqlParameter("@nume_mama", nume_mama),
                    new SqlParameter("@locul_nastere", locul_nastere),
                    new SqlParameter("@minor", minor),
                    new SqlParameter("@sex", sex),
                    new SqlParameter("@id_judet_nastere", id_judet_nastere),
                    new SqlParameter("@judecat_arest",judecat_arest),
                    new SqlParameter("@JudecatInArestDays",JudecatInArestDays),
                    new SqlParameter("@JudecatInArestMonths",JudecatInArestMonths),
                    new SqlParameter("@JudecatInArestYears",JudecatInArestYears)
                };

                return ExecuteProcedure("Participant_Adauga", parms);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Removes a participant through Participant_Sterge; id_adresa is nullable and is passed
        /// through exactly as given.
        /// </summary>
        public int Delete(long id_participant, long? id_adresa)
        {
            SqlParameter[] parms = new SqlParameter[2]
            {
                new SqlParameter("@id_participant", id_participant),
                new SqlParameter("@id_adresa", id_adresa)
            };
            try
            {
                return ExecuteProcedure("Participant_Sterge",parms);
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
