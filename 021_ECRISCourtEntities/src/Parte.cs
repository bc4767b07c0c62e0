/*
 * Serializable aggregate whose outer Parte holds identifiers, a name, an order and three owned
 * members: a ParteDetalii, a list of ParteCetatenie rows and an Address. The constructor creates
 * all three, so they are non-null on a fresh instance. Every property is a plain get/set with no
 * validation, equality guard or derived value. Links between the pieces are not maintained here,
 * such as Parte.Id and the Id_parte values in ParteDetalii and each ParteCetatenie, or the list
 * and Parte_Cetatenii_CSV. Whoever builds or loads the object must set them.
 */
namespace ECRIS.Court.Entities
{
    [System.SerializableAttribute()]
    public class Parte
    {
        /// <summary>
        /// Non-nullable long, so a new Parte reads 0 until something assigns Id; nothing in this
        /// class assigns it.
        /// </summary>
        private long _id;

        /// <summary>
        /// Id_dosar is nullable, so a Parte can hold no value in it, whereas Id cannot be null.
        /// </summary>
        private System.Nullable<long> _id_dosar;

        private string _nume;

        /// <summary>
        /// Id_tipcalitateparte and Completare_tipcalitateparte are separate values, and neither is
        /// filled from the other.
        /// </summary>
        private System.Nullable<int> _id_tipcalitateparte;

        private System.Nullable<int> _id_tipclass_fond;

        private string _completare_tipcalitateparte;

        /// <summary>
        /// Numar_identificare is a free string; no code in this class ties its format to
        /// Id_tipnumaridentificare.
        /// </summary>
        private string _numar_identificare;

        private System.Nullable<int> _id_tipnumaridentificare;

        /// <summary>
        /// This Ordine is int and starts at 0, while ParteDetalii.Ordine is int?. They are separate
        /// values, and setting one leaves the other unchanged.
        /// </summary>
        private int _ordine;

        /// <summary>
        /// ModeOfParticipation is a nullable int and ModeOfInfractions a string; neither is parsed
        /// or validated.
        /// </summary>
        private System.Nullable<int> _ModeOfParticipation;

        private string _ModeOfInfractions;

        private ParteDetalii _parte_detalii;

        /// <summary>
        /// The setter replaces the list reference rather than merging into it. After
        /// Parte_Cetatenie = null, any loop or Add on the property throws NullReferenceException.
        /// </summary>
        private System.Collections.Generic.List<ParteCetatenie> _parte_Cetatenie;

        /// <summary>
        /// Parte_Cetatenii_CSV is stored independently of Parte_Cetatenie. Adding a ParteCetatenie
        /// with Id_tipcetatenie 3 does not change this string, and setting the string does not
        /// rebuild the list.
        /// </summary>
        private string _parte_Cetatenii_CSV;

        private Address _adresa;

        public long Id
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }

        public System.Nullable<long> Id_dosar
        {
            get
            {
                return _id_dosar;
            }
            set
            {
                _id_dosar = value;
            }
        }

        public string Nume
        {
            get
            {
                return _nume;
            }
            set
            {
                _nume = value;
            }
        }

        public System.Nullable<int> Id_tipcalitateparte
        {
            get
            {
                return _id_tipcalitateparte;
            }
            set
            {
                _id_tipcalitateparte = value;
            }
        }

        public System.Nullable<int> Id_tipclass_fond
        {
            get
            {
                return _id_tipclass_fond;
            }
            set
            {
                _id_tipclass_fond = value;
            }
        }

        public string Completare_tipcalitateparte
        {
            get
            {
                return _completare_tipcalitateparte;
            }
            set
            {
                _completare_tipcalitateparte = value;
            }
        }

        public string Numar_identificare
        {
            get
            {
                return _numar_identificare;
            }
            set
            {
                _numar_identificare = value;
            }
        }

        public System.Nullable<int> Id_tipnumaridentificare
        {
            get
            {
                return _id_tipnumaridentificare;
            }
            set
            {
                _id_tipnumaridentificare = value;
            }
        }

        public int Ordine
        {
            get
            {
                return _ordine;
            }
            set
            {
                _ordine = value;
            }
        }

        /// <summary>
        /// Replacing Parte_detalii swaps the whole object. Values set on the previous instance are
        /// not copied across, and null is accepted.
        /// </summary>
        public ParteDetalii Parte_detalii
        {
            get
            {
                return _parte_detalii;
            }
            set
            {
                _parte_detalii = value;
            }
        }

        public System.Collections.Generic.List<ParteCetatenie> Parte_Cetatenie
        {
            get
            {
                return _parte_Cetatenie;
            }
            set
            {
                _parte_Cetatenie = value;
            }
        }

        public string Parte_Cetatenii_CSV
        {
            get
            {
                return _parte_Cetatenii_CSV;
            }
            set
            {
                _parte_Cetatenii_CSV = value;
            }
        }

        public Address Adresa
        {
            get
            {
                return _adresa;
            }
            set
            {
                _adresa = value;
            }
        }

        public System.Nullable<int> ModeOfParticipation
        {
            get
            {
                return _ModeOfParticipation;
            }
            set
            {
                _ModeOfParticipation = value;
            }
        }

        public string ModeOfInfractions
        {
            get
            {
                return _ModeOfInfractions;
            }
            set
            {
                _ModeOfInfractions = value;
            }
        }

        /// <summary>
        /// Creating the list, the details and the address here means a fresh Parte can be filled
        /// with p.Parte_detalii.Pf_nume = ... or p.Parte_Cetatenie.Add(...) without null checks.
        /// The nested objects start with their own defaults, so Parte_detalii.Id_parte is 0, not
        /// this Parte's Id.
        /// </summary>
        public Parte()
        {
            this.Parte_Cetatenie = new System.Collections.Generic.List<ParteCetatenie>();
            this.Parte_detalii = new ParteDetalii();
            // Address is built with its parameterless constructor, so its contents are whatever
            // that constructor sets.
            this.Adresa = new Address();
        }
        
        /// <summary>
        /// Nested serializable class for the detail fields of a Parte. It keeps its own Id_parte,
        /// which the outer class never copies from Parte.Id, so a loader must set both to the same
        /// number.
        /// </summary>
        [System.SerializableAttribute()]
        public class ParteDetalii
        {
            private long _id_parte;

            /// <summary>
            /// Pf_nume, Pf_initiala and Pf_prenume are stored separately. Nothing combines them
            /// into the outer Parte.Nume, and nothing checks the length of Pf_initiala.
            /// </summary>
            private string _pf_nume;

            private string _pf_initiala;

            private string _pf_prenume;

            private System.Nullable<int> _id_tipantecedente;

            private string _ocupatie;

            private System.Nullable<int> _id_tiporganizatieparte;

            private string _nume_tata;

            private string _nume_mama;

            /// <summary>
            /// Data_nastere is DateTime?, and Minor is a separate bool? that is not computed from
            /// this date, so the two can disagree.
            /// </summary>
            private System.Nullable<System.DateTime> _data_nastere;

            private string _loc_nastere;

            private System.Nullable<int> _id_judet_nastere;

            private System.Nullable<bool> _minor;

            /// <summary>
            /// Sex is bool?, giving three states: null, false and true.
            /// </summary>
            private System.Nullable<bool> _sex;

            /// <summary>
            /// Judecat_in_arest, JudecatInStareDeArestInAceastaCauza and the Days/Months/Years
            /// counts are independent; setting the counts does not set either flag.
            /// </summary>
            private System.Nullable<bool> _judecat_in_arest;

            private System.Nullable<int> _id_nationalitate;

            /// <summary>
            /// Stagiu_militar is byte?, so it holds null or 0 to 255.
            /// </summary>
            private System.Nullable<byte> _stagiu_militar;

            private System.Nullable<int> _ordine;

            private string _despagubiri_civile;

            /// <summary>
            /// Days, Months and Years are three separate short? values and are not normalised: 40
            /// days stays 40 days rather than becoming 1 month and 10 days. Negative shorts are
            /// accepted, and any one of the three can be null while the others hold numbers.
            /// </summary>
            private System.Nullable<short> _JudecatInArestDays;

            private System.Nullable<short> _JudecatInArestMonths;

            private System.Nullable<short> _JudecatInArestYears;

            private System.Nullable<bool> _FiscalCriminalRecord;

            /// <summary>
            /// RegistrationNumber, FiscalCode and IBAN are plain strings; no format or checksum
            /// check is done here.
            /// </summary>
            private string _RegistrationNumber;

            private string _FiscalCode;

            private string _IBAN;

            private System.Nullable<bool> _AssistentaJuridicaDinOficiu;

            private System.Nullable<bool> _JudecatInStareDeArestInAceastaCauza;

            private System.Nullable<int> _Limba;

            private System.Nullable<bool> _Interpret;

            private System.Nullable<int> _Professions;

            /// <summary>
            /// DataEmiteriiMandatulu and DataExpirariiMandatulu are independent DateTime? values,
            /// and nothing requires one to come before the other.
            /// </summary>
            private System.Nullable<System.DateTime> _dataEmiteriiMandatulu;

            private System.Nullable<System.DateTime> _dataExpirariiMandatulu;

            /// <summary>
            /// IsCompleted and Closed are non-nullable bools that start as false, and neither
            /// setter touches the other, so both can be true together.
            /// </summary>
            private bool _IsCompleted;

            private bool _Closed;

            private System.Nullable<int> _studiesId;

            /// <summary>
            /// StudiesId, QualityOfAccusedPartyId and EvdetPrisonerId are bare nullable ints, with
            /// no lookup or existence check done here.
            /// </summary>
            private System.Nullable<int> _qualityOfAccusedPartyId;

            /// <summary>
            /// CompanyAntecedente is a bool? while Id_tipantecedente is an int?; they are stored
            /// independently and never cross-checked.
            /// </summary>
            private System.Nullable<bool> _companyAntecedente;

            private System.Nullable<int> _EvdetPrisonerId;

            public long Id_parte
            {
                get
                {
                    return _id_parte;
                }
                set
                {
                    _id_parte = value;
                }
            }

            public string Pf_nume
            {
                get
                {
                    return _pf_nume;
                }
                set
                {
                    _pf_nume = value;
                }
            }

            public string Pf_initiala
            {
                get
                {
                    return _pf_initiala;
                }
                set
                {
                    _pf_initiala = value;
                }
            }

            public string Pf_prenume
            {
                get
                {
                    return _pf_prenume;
                }
                set
                {
                    _pf_prenume = value;
                }
            }

            public System.Nullable<int> Id_tipantecedente
            {
                get
                {
                    return _id_tipantecedente;
                }
                set
                {
                    _id_tipantecedente = value;
                }
            }

            public string Ocupatie
            {
                get
                {
                    return _ocupatie;
                }
                set
                {
                    _ocupatie = value;
                }
            }

            public System.Nullable<int> Id_tiporganizatieparte
            {
                get
                {
                    return _id_tiporganizatieparte;
                }
                set
                {
                    _id_tiporganizatieparte = value;
                }
            }

            public string Nume_tata
            {
                get
                {
                    return _nume_tata;
                }
                set
                {
                    _nume_tata = value;
                }
            }

            public string Nume_mama
            {
                get
                {
                    return _nume_mama;
                }
                set
                {
                    _nume_mama = value;
                }
            }

            public System.Nullable<System.DateTime> Data_nastere
            {
                get
                {
                    return _data_nastere;
                }
                set
                {
                    _data_nastere = value;
                }
            }

            public string Loc_nastere
            {
                get
                {
                    return _loc_nastere;
                }
                set
                {
                    _loc_nastere = value;
                }
            }

            public System.Nullable<int> Id_judet_nastere
            {
                get
                {
                    return _id_judet_nastere;
                }
                set
                {
                    _id_judet_nastere = value;
                }
            }

            public System.Nullable<bool> Minor
            {
                get
                {
                    return _minor;
                }
                set
                {
                    _minor = value;
                }
            }

            public System.Nullable<bool> Sex
            {
                get
                {
                    return _sex;
                }
                set
                {
                    _sex = value;
                }
            }

            public System.Nullable<bool> Judecat_in_arest
            {
                get
                {
                    return _judecat_in_arest;
                }
                set
                {
                    _judecat_in_arest = value;
                }
            }

            public System.Nullable<int> Id_nationalitate
            {
                get
                {
                    return _id_nationalitate;
                }
                set
                {
                    _id_nationalitate = value;
                }
            }

            public System.Nullable<byte> Stagiu_militar
            {
                get
                {
                    return _stagiu_militar;
                }
                set
                {
                    _stagiu_militar = value;
                }
            }

            public System.Nullable<int> Ordine
            {
                get
                {
                    return _ordine;
                }
                set
                {
                    _ordine = value;
                }
            }

            public string Despagubiri_civile
            {
                get
                {
                    return _despagubiri_civile;
                }
                set
                {
                    _despagubiri_civile = value;
                }
            }

            public System.Nullable<short> JudecatInArestDays
            {
                get
                {
                    return _JudecatInArestDays;
                }
                set
                {
                    _JudecatInArestDays = value;
                }
            }

            public System.Nullable<short> JudecatInArestMonths
            {
                get
                {
                    return _JudecatInArestMonths;
                }
                set
                {
                    _JudecatInArestMonths = value;
                }
            }

            public System.Nullable<short> JudecatInArestYears
            {
                get
                {
                    return _JudecatInArestYears;
                }
                set
                {
                    _JudecatInArestYears = value;
                }
            }

            public System.Nullable<bool> FiscalCriminalRecord
            {
                get
                {
                    return _FiscalCriminalRecord;
                }
                set
                {
                    _FiscalCriminalRecord = value;
                }
            }

            public string RegistrationNumber
            {
                get
                {
                    return _RegistrationNumber;
                }
                set
                {
                    _RegistrationNumber = value;
                }
            }

            public string FiscalCode
            {
                get
                {
                    return _FiscalCode;
                }
                set
                {
                    _FiscalCode = value;
                }
            }

            public string IBAN
            {
                get
                {
                    return _IBAN;
                }
                set
                {
                    _IBAN = value;
                }
            }

            public System.Nullable<bool> AssistentaJuridicaDinOficiu
            {
                get
                {
                    return _AssistentaJuridicaDinOficiu;
                }
                set
                {
                    _AssistentaJuridicaDinOficiu = value;
                }
            }

            public System.Nullable<bool> JudecatInStareDeArestInAceastaCauza
            {
                get
                {
                    return _JudecatInStareDeArestInAceastaCauza;
                }
                set
                {
                    _JudecatInStareDeArestInAceastaCauza = value;
                }
            }

            /// <summary>
            /// Limba and Interpret are independent, so Interpret may be true while Limba is null.
            /// </summary>
            public System.Nullable<int> Limba
            {
                get
                {
                    return _Limba;
                }
                set
                {
                    _Limba = value;
                }
            }

            public System.Nullable<bool> Interpret
            {
                get
                {
                    return _Interpret;
                }
                set
                {
                    _Interpret = value;
                }
            }

            public System.Nullable<int> Professions
            {
                get
                {
                    return _Professions;
                }
                set
                {
                    _Professions = value;
                }
            }

            public System.Nullable<System.DateTime> DataEmiteriiMandatulu
            {
                get
                {
                    return _dataEmiteriiMandatulu;
                }
                set
                {
                    _dataEmiteriiMandatulu = value;
                }
            }

            public System.Nullable<System.DateTime> DataExpirariiMandatulu
            {
                get
                {
                    return _dataExpirariiMandatulu;
                }
                set
                {
                    _dataExpirariiMandatulu = value;
                }
            }

            public bool IsCompleted
            {
                get
                {
                    return _IsCompleted;
                }
                set
                {
                    _IsCompleted = value;
                }
            }

            public bool Closed
            {
                get
                {
                    return _Closed;
                }
                set
                {
                    _Closed = value;
                }
            }

            public System.Nullable<int> StudiesId
            {
                get
                {
                    return _studiesId;
                }
                set
                {
                    _studiesId = value;
                }
            }

            public System.Nullable<int> QualityOfAccusedPartyId
            {
                get
                {
                    return _qualityOfAccusedPartyId;
                }
                set
                {
                    _qualityOfAccusedPartyId = value;
                }
            }

            public System.Nullable<bool> CompanyAntecedente
            {
                get
                {
                    return _companyAntecedente;
                }
                set
                {
                    _companyAntecedente = value;
                }
            }

            public System.Nullable<int> EvdetPrisonerId
            {
                get
                {
                    return _EvdetPrisonerId;
                }
                set
                {
                    _EvdetPrisonerId = value;
                }
            }
        }

        /// <summary>
        /// Nested serializable pair of a Parte id and an Id_tipcetatenie value. Both fields are
        /// non-nullable, so a new row holds 0 and 0 until assigned. The List that holds these rows
        /// accepts two rows with identical values.
        /// </summary>
        [System.SerializableAttribute()]
        public class ParteCetatenie
        {
            private long _id_parte;

            private int _id_tipcetatenie;

            public long Id_parte
            {
                get
                {
                    return _id_parte;
                }
                set
                {
                    _id_parte = value;
                }
            }

            public int Id_tipcetatenie
            {
                get
                {
                    return _id_tipcetatenie;
                }
                set
                {
                    _id_tipcetatenie = value;
                }
            }
        }    
    }
}
