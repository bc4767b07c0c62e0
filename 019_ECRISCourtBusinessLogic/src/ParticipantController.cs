/*
 * Maps participant data between SqlClientParticipant DataSets and the Participant entity. The read
 * methods fetch a DataSet and turn its first row, or every row for case links, into entities
 * through the private Create*FromRow methods. They return null or an empty list when no rows come
 * back. GetFullParticipantObject combines the participant, its details and its case links, and
 * GetFullParticipantWithAdresa adds the address from AddressController. Update and Insert flatten
 * the participant, its address and its details into one DAL call, folding the case links into a
 * comma-separated id list and a single relation type.
 */
using System;
using System.Collections.Generic;
using System.Data;

using log4net;

using ECRIS.Court.DAL;
using ECRIS.Court.Entities;

namespace ECRIS.Court.BusinessLogic
{
    /// <summary>
    /// Summary description for ParticipantController
    /// </summary>
    public class ParticipantController
    {
        public ParticipantController()
        {
        }

        /// <summary>
        /// Looks up by participant id, with null passed to the DAL as the second argument, and maps
        /// only the first row of the first table; returns null when that table is empty.
        /// </summary>
        public Participant GetParticipantById(long id_participant)
        {
            try
            {
                SqlClientParticipant sqlClientParticipant = new SqlClientParticipant();
                DataSet ds = sqlClientParticipant.GetParticipant(id_participant, null);

                Participant participant = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    participant = CreateParticipantFromRow(ds.Tables[0].Rows[0]);
                }

                return participant;
            }
            catch (Exception)
            {
                // A bare throw keeps the original stack trace, and the catch adds no handling, so
                // DAL and mapping errors reach the caller as they were thrown; the same holds for
                // every catch in this class.
                throw;
            }
        }

        /// <summary>
        /// Follows the GetParticipantById pattern over the details query: the first row is mapped
        /// and null is returned when there is none.
        /// </summary>
        public Participant.ParticipantDetalii GetParticipantDetaliiById(long id_participant)
        {
            try
            {
                SqlClientParticipant sqlClientParticipant = new SqlClientParticipant();
                DataSet ds = sqlClientParticipant.GetParticipantDetalii(id_participant);

                Participant.ParticipantDetalii participantDetalii = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    participantDetalii = CreateParticipantDetaliiFromRow(ds.Tables[0].Rows[0]);
                }

                return participantDetalii;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public Participant GetFullParticipantObject(long id_participant)
        {
            try
            {
                // The id must match a stored participant, because GetParticipantById yields null
                // when there is no row and the property assignments below dereference the result.
                Participant participant = GetParticipantById(id_participant);
                // Details may be null when the details query returns no row; the property is set
                // either way.
                participant.Participant_detalii = GetParticipantDetaliiById(id_participant);
                // Passes the case id read from the participant row along with the participant id,
                // so the links are looked up for that case.
                participant.Dosar_Participant = GetDosarParticipantList(id_participant, participant.Id_dosar);

                return participant;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public Participant GetFullParticipantWithAdresa(long id_participant)
        {
            try
            {
                AddressController ac = new AddressController();

                Participant participant = GetFullParticipantObject(id_participant);
                Address adresa = null;
                // An address must exist for the participant, since the next line reads its
                // Id_adresa before anything is attached.
                adresa = ac.GetByParticipantId(id_participant);
                // Address details are fetched in a separate call by the address id and hung on the
                // address before the address is attached to the participant.
                adresa.AdresaDetalii = ac.GetAdresaDetalii(adresa.Id_adresa);
                participant.Adresa = adresa;

                return participant;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Uses the same DAL query as GetDosarParticipantList but keeps only the first row; returns
        /// null when no row matches.
        /// </summary>
        public Participant.DosarParticipant GetDosarParticipant(long id_participant, long id_dosar)
        {
            try
            {
                SqlClientParticipant sqlClientParticipant = new SqlClientParticipant();
                Participant.DosarParticipant dosarParticipant = null;
                DataSet ds = sqlClientParticipant.GetDosarParticipant(id_participant, id_dosar);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    dosarParticipant = CreateDosarParticipantFromRow(ds.Tables[0].Rows[0]);
                }
                return dosarParticipant;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Maps every returned row in table order and returns an empty list, not null, when nothing
        /// matches.
        /// </summary>
        public List<Participant.DosarParticipant> GetDosarParticipantList(long id_participant, long id_dosar)
        {
            try
            {
                SqlClientParticipant sp = new SqlClientParticipant();
                List<Participant.DosarParticipant> l = new List<Participant.DosarParticipant>();
                DataSet ds = sp.GetDosarParticipant(id_participant, id_dosar);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drow in ds.Tables[0].Rows)
                    {
                        l.Add(CreateDosarParticipantFromRow(drow));
                    }
                }

                return l;
            }
            catch (Exception)
            {
                throw;
            }
        }


        /// <summary>
        /// Passes a case id, not a participant id, to GetParticipantWithAdresa and returns the
        /// DataSet unmapped.
        /// </summary>
        public DataSet GetDataSetByDosarId(long id_dosar)
        {
            try
            {
                SqlClientParticipant sqlClientParticipant = new SqlClientParticipant();
                return sqlClientParticipant.GetParticipantWithAdresa(id_dosar);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Sends the participant, its address, its address details and its personal details in one
        /// DAL Update and returns the DAL's int result. Adresa, AdresaDetalii, Participant_detalii
        /// and Dosar_Participant are all dereferenced, so each must be non-null.
        /// </summary>
        public int Update(Participant participant)
        {
            try
            {
                SqlClientParticipant sqlClientParticipant = new SqlClientParticipant();
                string idParticipanti = null;

                // Stays 1 when no case link that has an Id_parte carries a relation type; Insert
                // starts from null instead.
                int tip_relatie_cu_partea = 1;
                #region Corelare vechile codificari
                // Builds idParticipanti from the Id_parte of each case link and keeps the relation
                // type of the last such link that has one. Example: links (Id_parte 5, type 2) and
                // (Id_parte 9, type null) give "5,9" and 2.
                if (participant.Dosar_Participant.Count > 0)
                {
                    for (int dos_index = 0; dos_index < participant.Dosar_Participant.Count; dos_index++)
                    {
                        // A link without an Id_parte is skipped entirely and contributes neither
                        // an id nor a relation type.
                        if (participant.Dosar_Participant[dos_index].Id_parte != null)
                        {
                            if (participant.Dosar_Participant[dos_index].Tip_relatie_cu_partea != null)
                            {
                                tip_relatie_cu_partea = participant.Dosar_Participant[dos_index].Tip_relatie_cu_partea.Value;
                            }
                            idParticipanti = idParticipanti + participant.Dosar_Participant[dos_index].Id_parte;
                            // The comma is appended after each entry except the one at the last
                            // list index.
                            if (dos_index != (participant.Dosar_Participant.Count - 1))
                            {
                                idParticipanti = idParticipanti + ",";
                            }
                        }
                    }
                }
                #endregion

                // When no link has an Id_parte, idParticipanti stays null and is passed to the DAL
                // as null.
                int RetVal = sqlClientParticipant.Update(participant.Id_dosar,
                    participant.Id_participant,
                    participant.Adresa.Id_adresa,
                    participant.Id_tipparticipant,
                    participant.Nume,
                    participant.Adresa.Id_judet,
                    participant.Adresa.AdresaDetalii.Localitate,
                    participant.Adresa.AdresaDetalii.Sector,
                    participant.Adresa.AdresaDetalii.Strada,
                    participant.Adresa.AdresaDetalii.Numar,
                    participant.Adresa.AdresaDetalii.Bloc,
                    participant.Adresa.AdresaDetalii.Scara,
                    participant.Adresa.AdresaDetalii.Etaj,
                    participant.Adresa.AdresaDetalii.Apartament,
                    participant.Adresa.AdresaDetalii.Cod_postal,
                    participant.Adresa.Adresa,
                    participant.Adresa.AdresaDetalii.Id_tara,
                    participant.Adresa.Se_emit_citatii,
                    participant.Adresa.Este_domiciliu,
                    idParticipanti,
                    tip_relatie_cu_partea,
                    participant.Id_institutie_src,
                    participant.Nume_institutie_src,
                    participant.Participant_detalii.Data_nasterii,
                    participant.Participant_detalii.Nume_tata,
                    participant.Participant_detalii.Nume_mama,
                    participant.Participant_detalii.Locul_nasterii,
                    participant.Participant_detalii.Minor,
                    participant.Participant_detalii.Sex,
                    participant.Participant_detalii.Id_judet_nastere);

                return RetVal;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Folds the case links the same way as Update, but the relation type stays null when no
        /// link carries one. No address id is sent, and the arrest flag with its day, month and
        /// year counts is passed in addition.
        /// </summary>
        public int Insert(Participant participant)
        {
            try
            {
                SqlClientParticipant sqlClientParticipant = new SqlClientParticipant();
                string idParticipanti = null;
                int? tip_relatie_cu_partea = null;

                #region Corelare vechile codificari
                
                if (participant.Dosar_Participant.Count > 0)
                {
                    for (int dos_index = 0; dos_index < participant.Dosar_Participant.Count; dos_index++)
                    {
                        if (participant.Dosar_Participant[dos_index].Id_parte != null)
                        {
                            if (participant.Dosar_Participant[dos_index].Tip_relatie_cu_partea != null)
                            {
                                tip_relatie_cu_partea = participant.Dosar_Participant[dos_index].Tip_relatie_cu_partea.Value;
                            }
                            idParticipanti = idParticipanti + participant.Dosar_Participant[dos_index].Id_parte;
                            if (dos_index != (participant.Dosar_Participant.Count - 1))
                            {
                                idParticipanti = idParticipanti + ",";
                            }
                        }
                    }
                }
                #endregion

                // Returns the DAL's int result unchanged, as Update does.
                int RetVal = sqlClientParticipant.Insert(participant.Id_dosar,
                    participant.Id_participant,
                    participant.Id_tipparticipant,
                    participant.Nume,
                    participant.Adresa.Id_judet,
                    participant.Adresa.AdresaDetalii.Localitate,
                    participant.Adresa.AdresaDetalii.Sector,
                    participant.Adresa.AdresaDetalii.Strada,
                    participant.Adresa.AdresaDetalii.Numar,
                    participant.Adresa.AdresaDetalii.Bloc,
                    participant.Adresa.AdresaDetalii.Scara,
                    participant.Adresa.AdresaDetalii.Etaj,
                    participant.Adresa.AdresaDetalii.Apartament,
                    participant.Adresa.AdresaDetalii.Cod_postal,
                    participant.Adresa.Adresa,
                    participant.Adresa.AdresaDetalii.Id_tara,
                    participant.Adresa.Se_emit_citatii,
                    participant.Adresa.Este_domiciliu,
                    idParticipanti,
                    tip_relatie_cu_partea,
                    participant.Id_institutie_src,
                    participant.Nume_institutie_src,
                    participant.Participant_detalii.Data_nasterii,
                    participant.Participant_detalii.Nume_tata,
                    participant.Participant_detalii.Nume_mama,
                    participant.Participant_detalii.Locul_nasterii,
                    participant.Participant_detalii.Minor,
                    participant.Participant_detalii.Sex,
                    participant.Participant_detalii.Id_judet_nastere,
                    participant.Participant_detalii.Judecat_in_arest,
                    participant.Participant_detalii.JudecatInArestDays,
                    participant.Participant_detalii.JudecatInArestMonths,
                    participant.Participant_detalii.JudecatInArestYears);

                return RetVal;
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The address id is passed as null when the participant has no address.
        /// </summary>
        public int Delete(Participant participant)
        {
            try
            {
                SqlClientParticipant sqlClientParticipant = new SqlClientParticipant();
                long? id_adresa = null;
                if (participant.Adresa != null)
                {
                    id_adresa = participant.Adresa.Id_adresa;
                }

                int RetVal = sqlClientParticipant.Delete(participant.Id_participant, id_adresa);

                return RetVal;
            }
            catch (Exception)
            {
                throw;
            }
        }

        #region Private methods
        /// <summary>
        /// The id columns go through Convert, which throws on DBNull, so id_dosar, id_participant
        /// and id_tipparticipant must be non-null. The text columns become an empty string when
        /// null, and only id_institutie_src maps to null.
        /// </summary>
        private Participant CreateParticipantFromRow(DataRow drow)
        {
            Participant participant = new Participant();
            participant.Id_dosar = Convert.ToInt64(drow["id_dosar"]);
            participant.Id_participant = Convert.ToInt64(drow["id_participant"]);
            participant.Id_tipparticipant = Convert.ToInt32(drow["id_tipparticipant"]);
            participant.Nume = drow["nume"].ToString();
            participant.Id_institutie_src = drow.IsNull("id_institutie_src") ? null : (int?)Convert.ToInt32(drow["id_institutie_src"]);
            participant.Nume_institutie_src = drow["nume_institutie_src"].ToString();

            return participant;
        }

        /// <summary>
        /// Only id_participant is required here. Birth date, minor, sex and birth county map DBNull
        /// to null, while the parent names and the birthplace map it to an empty string. The arrest
        /// fields are not set by this method.
        /// </summary>
        private Participant.ParticipantDetalii CreateParticipantDetaliiFromRow(DataRow drow)
        {
            Participant.ParticipantDetalii participantDetalii = new Participant.ParticipantDetalii();
            participantDetalii.Id_participant = Convert.ToInt64(drow["id_participant"]);
            participantDetalii.Data_nasterii = drow.IsNull("data_nasterii") ? null : (Convert.ToDateTime(drow["data_nasterii"]) as DateTime?);
            // The source column is locul_nastere, while the property is Locul_nasterii.
            participantDetalii.Locul_nasterii = drow["locul_nastere"].ToString();
            participantDetalii.Nume_mama = drow["nume_mama"].ToString();
            participantDetalii.Nume_tata = drow["nume_tata"].ToString();
            // When minor and sex are not null they are read with Convert.ToBoolean, so a stored
            // bit gives true or false.
            participantDetalii.Minor = drow.IsNull("minor") ? null : (bool?)Convert.ToBoolean(drow["minor"]);
            participantDetalii.Sex = drow.IsNull("sex") ? null : (bool?)Convert.ToBoolean(drow["sex"]);
            participantDetalii.Id_judet_nastere = drow.IsNull("id_judet_nastere") ? null : (int?)Convert.ToInt32(drow["id_judet_nastere"]);


            return participantDetalii;
        }


        /// <summary>
        /// id, id_dosar and id_participant must be non-null. id_parte and tip_relatie_cu_partea
        /// stay null when null, which the Id_parte and relation-type checks in Update and Insert
        /// depend on.
        /// </summary>
        private Participant.DosarParticipant CreateDosarParticipantFromRow(DataRow drow)
        {
            Participant.DosarParticipant dosarParticipant = new Participant.DosarParticipant();
            dosarParticipant.Id = Convert.ToInt64(drow["id"]);
            dosarParticipant.Id_dosar = Convert.ToInt64(drow["id_dosar"]);
            dosarParticipant.Id_parte = drow.IsNull("id_parte") ? null : (long?)Convert.ToInt64(drow["id_parte"]);
            dosarParticipant.Id_participant = Convert.ToInt64(drow["id_participant"]);
            dosarParticipant.Tip_relatie_cu_partea = drow.IsNull("tip_relatie_cu_partea") ? null : (int?)Convert.ToInt32(drow["tip_relatie_cu_partea"]);

            return dosarParticipant;
        }
        #endregion
    }
}
