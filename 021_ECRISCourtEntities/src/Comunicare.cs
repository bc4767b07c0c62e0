/*
 * Holds one Comunicare record as serializable data. It links to an Id_sedinta, an Id_dosar, an
 * optional party or participant and an Id_adresa, and carries a type, a number, starting text, an
 * Id_cale_fisier, several nullable dates, a document-type code and a PersonalId. No member
 * validates or derives anything.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class Comunicare
    {
        private long _id_comunicare;

        public long Id_comunicare
        {
            get { return _id_comunicare; }
            set { _id_comunicare = value; }
        }
        /// <summary>
        /// Id_sedinta and Id_dosar are non-nullable longs, so a missing link reads as 0 rather than
        /// null.
        /// </summary>
        private long _id_sedinta;

        public long Id_sedinta
        {
            get { return _id_sedinta; }
            set { _id_sedinta = value; }
        }
        private long _id_dosar;

        public long Id_dosar
        {
            get { return _id_dosar; }
            set { _id_dosar = value; }
        }

        private Nullable<long> _id_parte;

        public Nullable<long> Id_parte
        {
            get { return _id_parte; }
            set { _id_parte = value; }
        }
        private Nullable<long> _id_participant;

        public Nullable<long> Id_participant
        {
            get { return _id_participant; }
            set { _id_participant = value; }
        }
        /// <summary>
        /// Id_adresa is a plain long here, so it is always present and defaults to 0; Citatie holds
        /// the same link as Nullable&lt;long&gt;.
        /// </summary>
        private long _id_adresa;

        public long Id_adresa
        {
            get { return _id_adresa; }
            set { _id_adresa = value; }
        }
        private int _tip;

        public int Tip
        {
            get { return _tip; }
            set { _tip = value; }
        }
        private Nullable<int> _numar;

        public Nullable<int> Numar
        {
            get { return _numar; }
            set { _numar = value; }
        }
        private string _text_inceput;

        public string Text_inceput
        {
            get { return _text_inceput; }
            set { _text_inceput = value; }
        }
        /// <summary>
        /// Id_cale_fisier is an int here but a Nullable&lt;short&gt; in Citatie and Document;
        /// copying from here to there overflows for values above 32767 and must handle a missing
        /// value in the other direction.
        /// </summary>
        private int _id_cale_fisier;

        public int Id_cale_fisier
        {
            get { return _id_cale_fisier; }
            set { _id_cale_fisier = value; }
        }
        private Nullable<DateTime> _data_primire_dovada;

        public Nullable<DateTime> Data_primire_dovada
        {
            get { return _data_primire_dovada; }
            set { _data_primire_dovada = value; }
        }
        private Nullable<DateTime> _data_expediere;

        public Nullable<DateTime> Data_expediere
        {
            get { return _data_expediere; }
            set { _data_expediere = value; }
        }

        private Nullable<int> _CommunicationDocumentType;

        public Nullable<int> CommunicationDocumentType
        {
            get { return _CommunicationDocumentType; }
            set { _CommunicationDocumentType = value; }
        }
        /// <summary>
        /// Data_Primire_Comunicare, Data_primire_dovada and Data_expediere are separate nullable
        /// dates; nothing enforces an order or keeps any of them in step with the others.
        /// </summary>
        private Nullable<DateTime> _Data_Primire_Comunicare;

        public Nullable<DateTime> Data_Primire_Comunicare
        {
            get { return _Data_Primire_Comunicare; }
            set { _Data_Primire_Comunicare = value; }
        }

        /// <summary>
        /// PersonalId is a nullable int, while the record's own keys are longs.
        /// </summary>
        private Nullable<int> _PersonalId;

        public Nullable<int> PersonalId
        {
            get { return _PersonalId; }
            set { _PersonalId = value; }
        }




    }
}
