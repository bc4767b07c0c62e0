/*
 * Represents one Document record. It has its key, the owning Id_dosar, type and department ids, a
 * number kept as text and as separate int parts, dates, closing and editing state, penalty flags,
 * raw content bytes, an ECLI code field and two attached objects: a list of DocumentFluxExtern
 * entries and an N_TipDocument. The constructor creates both attached objects empty. GetECLICode
 * is the only member with logic. It builds an identifier string from Data, RedactorID and the
 * leading number in Numar, and returns an empty string when any of the three is missing.
 */
using System;
using System.Collections.Generic;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class Document
    {
        private long _id_document;

        public long Id_document
        {
            get { return _id_document; }
            set { _id_document = value; }
        }
        private long _id_dosar;

        public long Id_dosar
        {
            get { return _id_dosar; }
            set { _id_dosar = value; }
        }
        private int _id_tipdocument;

        public int Id_tipdocument
        {
            get { return _id_tipdocument; }
            set { _id_tipdocument = value; }
        }
        private Nullable<int> _id_departament;

        public Nullable<int> Id_departament
        {
            get { return _id_departament; }
            set { _id_departament = value; }
        }
        /// <summary>
        /// Numar, Numar_full, NumarInt and NumarYear are all set separately and never kept in step;
        /// GetECLICode reads only Numar.
        /// </summary>
        private string _numar;

        public string Numar
        {
            get { return _numar; }
            set { _numar = value; }
        }
        private string _numar_full;

        public string Numar_full
        {
            get { return _numar_full; }
            set { _numar_full = value; }
        }
        private Nullable<DateTime> _data;

        public Nullable<DateTime> Data
        {
            get { return _data; }
            set { _data = value; }
        }

        /// <summary>
        /// Data_Inchidere has no setter and no code in this class assigns its field, so outside
        /// code cannot set it through the property; it carries a value only when the private field
        /// is filled, for example by deserialization.
        /// </summary>
        private Nullable<DateTime> _data_Inchidere;

        public Nullable<DateTime> Data_Inchidere
        {
            get { return _data_Inchidere; }            
        }

        private bool _genereaza_dosar;

        public bool Genereaza_dosar
        {
            get { return _genereaza_dosar; }
            set { _genereaza_dosar = value; }
        }
        /// <summary>
        /// Id_parte is a string here, while other classes hold the same-named link as
        /// Nullable&lt;long&gt;.
        /// </summary>
        private string _id_parte;

        public string Id_parte
        {
            get { return _id_parte; }
            set { _id_parte = value; }
        }

        private Nullable<bool> _inchis;

        public Nullable<bool> Inchis
        {
            get { return _inchis; }
            set { _inchis = value; }
        }
        private string _descriere;

        public string Descriere
        {
            get { return _descriere; }
            set { _descriere = value; }
        }
        private Nullable<DateTime> _data_redactare;

        public Nullable<DateTime> Data_redactare
        {
            get { return _data_redactare; }
            set { _data_redactare = value; }
        }
        private Nullable<int> _id_personal_redactare;

        public Nullable<int> Id_personal_redactare
        {
            get { return _id_personal_redactare; }
            set { _id_personal_redactare = value; }
        }
        private Nullable<short> _id_cale_fisier;

        public Nullable<short> Id_cale_fisier
        {
            get { return _id_cale_fisier; }
            set { _id_cale_fisier = value; }
        }

        private Nullable<short> _numar_exemplare;

        public Nullable<short> Numar_exemplare
        {
            get { return _numar_exemplare; }
            set { _numar_exemplare = value; }
        }
        private Nullable<byte> _tip;

        public Nullable<byte> Tip
        {
            get { return _tip; }
            set { _tip = value; }
        }
        private bool _principal_penalty;

        public bool Principal_penalty
        {
            get { return _principal_penalty; }
            set { _principal_penalty = value; }
        }
        private bool _complementary_penalty;

        public bool Complementary_penalty
        {
            get { return _complementary_penalty; }
            set { _complementary_penalty = value; }
        }
        private Nullable<bool> _comunicareaHotarari;


        public Nullable<bool> ComunicareaHotarari
        {
            get { return _comunicareaHotarari; }
            set { _comunicareaHotarari = value; }
        }
        private Nullable<bool> _confirmareaInceperii;

        public Nullable<bool> ConfirmareaInceperii
        {
            get { return _confirmareaInceperii; }
            set { _confirmareaInceperii = value; }
        }
        private Nullable<DateTime> _data_conceptei;

        public Nullable<DateTime> Data_conceptei
        {
            get { return _data_conceptei; }
            set { _data_conceptei = value; }
        }

        private string _reasonForDelayedEditing;

        public string ReasonForDelayedEditing
        {
            get { return _reasonForDelayedEditing; }
            set { _reasonForDelayedEditing = value; }
        }

        /// <summary>
        /// RedactorID is separate from Id_personal_redactare and Creator_id_personal, and it is the
        /// only one of them that GetECLICode uses.
        /// </summary>
        private Nullable<int> _redactorID;

        public Nullable<int> RedactorID
        {
            get { return _redactorID; }
            set { _redactorID = value; }
        }

        private Nullable<int> _numar_int;

        public Nullable<int> NumarInt
        {
            get { return _numar_int; }
            set { _numar_int = value; }
        }
        private Nullable<int> _numar_year;

        public Nullable<int> NumarYear
        {
            get { return _numar_year; }
            set { _numar_year = value; }
        }

        private byte[] _documentContent;

        public byte[] DocumentContent
        {
            get { return _documentContent; }
            set { _documentContent = value; }
        }


        private string _extension;

        public string Extension
        {
            get { return _extension; }
            set { _extension = value; }
        }

        private bool _isDocumentTransferred;

        public bool IsDocumentTransferred
        {
            get { return _isDocumentTransferred; }
            set { _isDocumentTransferred = value; }
        }


        private Nullable<int> _Creator_id_personal;

        public Nullable<int> Creator_id_personal
        {
            get { return _Creator_id_personal; }
            set { _Creator_id_personal = value; }
        }

        private Nullable<long> _sedintaID;

        public Nullable<long> SedintaID
        {
            get { return _sedintaID; }
            set { _sedintaID = value; }
        }

        /// <summary>
        /// The list is created in the constructor, but the setter accepts null, so callers that
        /// replace it must not assume it is non-null.
        /// </summary>
        private List<DocumentFluxExtern> _documentFlux;

        public List<DocumentFluxExtern> DocumentFlux
        {
            get { return _documentFlux; }
            set { _documentFlux = value; }
        }

        private ECRIS.Court.Entities.NationalNomenclature.N_TipDocument _N_Tipdocument;

        public ECRIS.Court.Entities.NationalNomenclature.N_TipDocument N_Tipdocument
        {
            get { return _N_Tipdocument; }
            set { _N_Tipdocument = value; }
        }

        private Nullable<int> _id_sediu_instanta;

        public Nullable<int> Id_sediu_instanta
        {
            get { return _id_sediu_instanta; }
            set { _id_sediu_instanta = value; }
        }


        /// <summary>
        /// CodECLI is stored as given; GetECLICode does not write to it, so callers that want the
        /// generated code here must assign it themselves.
        /// </summary>
        private string _codECLI;

        public string CodECLI
        {
            get { return _codECLI; }
            set { _codECLI = value; }
        }
        
        
        /// <summary>
        /// Both attached objects are created through their setters, so a new Document can take
        /// DocumentFlux.Add calls at once without a null check.
        /// </summary>
        public Document()
        {
            this.DocumentFlux = new List<DocumentFluxExtern>();
            this.N_Tipdocument = new ECRIS.Court.Entities.NationalNomenclature.N_TipDocument();
        }

        /// <summary>
        /// Joins "ECLI:RO:", the given court code, the year of Data, RedactorID padded to 3 digits,
        /// and the number before the first "/" in Numar padded to 6 digits. For example, with
        /// codInstanta "ABC", Data in 2021, RedactorID 7 and Numar "123/2021" it returns
        /// "ECLI:RO:ABC:2021:007.000123". A null codInstanta is concatenated as empty text.
        /// </summary>
        public string GetECLICode(string codInstanta)
        {
            // This value is returned unchanged when RedactorID or Data is null, or Numar is null
            // or empty.
            string ECLICode = "";
            // Only a slash after the first character is split on, so Numar "45" gives "000045". A
            // leading slash or non-digit text makes Convert.ToInt32 throw FormatException, and a
            // number beyond int range throws OverflowException. "D3" and "D6" only pad; longer
            // values such as 1234 are kept whole.
            if (RedactorID != null && !string.IsNullOrEmpty(Numar) && Data != null)
                 ECLICode = "ECLI:RO:" + codInstanta + ":" + Data.Value.Year + ":" + RedactorID.Value.ToString("D3") 
                     + "." + (Numar.IndexOf("/") > 0 ? Convert.ToInt32(Numar.Substring(0, Numar.IndexOf("/"))).ToString("D6") : Convert.ToInt32(Numar).ToString("D6"));

            return ECLICode;

        
        }

    }
}
