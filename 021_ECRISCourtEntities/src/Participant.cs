/*
 * A serializable data holder for a participant record: plain fields with pass-through properties,
 * plus three owned sub-objects, which are a ParticipantDetalii, an Address and a list of
 * DosarParticipant entries. The constructor creates all three up front, so a new instance can be
 * filled in through property chains without null checks. The nested classes only hold fields and
 * have no logic. Id_participant and Id_dosar repeat across the outer and nested types, and no code
 * here keeps those copies equal, so whoever builds the object graph must set each one.
 */
using System;
using System.Collections.Generic;

namespace ECRIS.Court.Entities
{
    /// <summary>
    /// Binary serialization of a Participant walks every object it references, so
    /// ParticipantDetalii, Address and each DosarParticipant in the list must also be serializable,
    /// or serialization throws.
    /// </summary>
    [Serializable]
    public class Participant
    {
        private Int64 _id_participant;
        private Int32 _id_tipparticipant;
        private String _nume;
        private Int64 _id_dosar;
        /// <summary>
        /// Nullable, so an unset source institution is null rather than 0. No code ties
        /// Nume_institutie_src to this id.
        /// </summary>
        private Int32? _id_institutie_src;
        private String _nume_institutie_src;
        private ParticipantDetalii _participant_detalii;
        private Address _adresa;
        private List<DosarParticipant> _dosar_Participant;
        public Int64 Id_participant { get { return _id_participant; } set { _id_participant = value; } }
        public Int32 Id_tipparticipant { get { return _id_tipparticipant; } set { _id_tipparticipant = value; } }
        public String Nume { get { return _nume; } set { _nume = value; } }
        public Int64 Id_dosar { get { return _id_dosar; } set { _id_dosar = value; } }
        public Int32? Id_institutie_src { get { return _id_institutie_src; } set { _id_institutie_src = value; } }
        public String Nume_institutie_src { get { return _nume_institutie_src; } set { _nume_institutie_src = value; } }

        public ParticipantDetalii Participant_detalii { get { return _participant_detalii; } set { _participant_detalii = value; } }
        public Address Adresa { get { return _adresa; } set { _adresa = value; } }
        /// <summary>
        /// Like the Participant_detalii and Adresa setters, this one replaces the reference and
        /// accepts null, which undoes the object made in the constructor. Code that reads the
        /// property after such an assignment must check for null.
        /// </summary>
        public List<DosarParticipant> Dosar_Participant { get { return _dosar_Participant; } set { _dosar_Participant = value; } }
        public Participant()
            : base()
        {
            // Created here so that, for example, p.Participant_detalii.Minor = true works on a new
            // instance. Id_participant inside it stays 0 until it is set separately.
            Participant_detalii = new ParticipantDetalii();
            Dosar_Participant = new List<DosarParticipant>();
            Adresa = new Address();
        }

        
        [Serializable]
        public class ParticipantDetalii
        {
            private Int64 _id_participant;
            private DateTime? _data_nasterii;
            private String _nume_mama;
            private String _nume_tata;
            private String _locul_nasterii;
            /// <summary>
            /// Every flag in this class is Boolean?, giving three states: true, false, and null for
            /// not recorded.
            /// </summary>
            private Boolean? _minor;
            private Boolean? _sex;
            private Int32? _id_judet_nastere;
            private Boolean? _judecat_in_arest;
            /// <summary>
            /// Days, months and years are stored as three separate Int16? values with no
            /// normalization, so 40 days stays 40 days and is not carried into months.
            /// </summary>
            private Int16? _JudecatInArestDays;
            private Int16? _JudecatInArestMonths;
            private Int16? _JudecatInArestYears;
            
            public Int64 Id_participant { get { return _id_participant; } set { _id_participant = value; } }
            public DateTime? Data_nasterii { get { return _data_nasterii; } set { _data_nasterii = value; } }
            public String Nume_mama { get { return _nume_mama; } set { _nume_mama = value; } }
            public String Nume_tata { get { return _nume_tata; } set { _nume_tata = value; } }
            public String Locul_nasterii { get { return _locul_nasterii; } set { _locul_nasterii = value; } }
            public Boolean? Minor { get { return _minor; } set { _minor = value; } }
            public Boolean? Sex { get { return _sex; } set { _sex = value; } }
            public Int32? Id_judet_nastere { get { return _id_judet_nastere; } set { _id_judet_nastere = value; } }
            public Boolean? Judecat_in_arest { get { return _judecat_in_arest; } set { _judecat_in_arest = value; } }
            public Int16? JudecatInArestDays { get { return _JudecatInArestDays; } set { _JudecatInArestDays = value; } }
            public Int16? JudecatInArestMonths { get { return _JudecatInArestMonths; } set { _JudecatInArestMonths = value; } }
            public Int16? JudecatInArestYears { get { return _JudecatInArestYears; } set { _JudecatInArestYears = value; } }
         }

     [Serializable]
     public class DosarParticipant
     {
         private Int64 _id;
         private Int64 _id_dosar;
         private Int64 _id_participant;
         private Int32? _tip_relatie_cu_partea;
         /// <summary>
         /// Both fields are nullable, so a row can have null Tip_relatie_cu_partea and Id_parte and
         /// carry no linked value.
         /// </summary>
         private Int64? _id_parte;
         
         public Int64 Id { get { return _id; } set { _id = value; } }
         public Int64 Id_dosar { get { return _id_dosar; } set { _id_dosar =  value; } }
         public Int64 Id_participant { get { return _id_participant; } set { _id_participant =  value; } }
         public Int32? Tip_relatie_cu_partea { get { return _tip_relatie_cu_partea; } set { _tip_relatie_cu_partea =  value; } }
         public Int64? Id_parte { get { return _id_parte; } set { _id_parte =  value; } }
     }
    }
}
