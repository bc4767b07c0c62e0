/*
 * Stores one Citatie record as a serializable set of values. It has nullable link ids (Id_citativ,
 * Id_parte, Id_participant, Id_adresa), an Id_cale_fisier, a number, two nullable dates, a decimal
 * amount, free text, a row of bool Chk flags, a TipCitatie code and two text-state flags. Every
 * member is a plain field behind a property with no checks, so any rule about which combinations
 * are valid has to be kept by the callers.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class Citatie
    {
        private long _id_citatie;

        public long Id_citatie
        {
            get { return _id_citatie; }
            set { _id_citatie = value; }
        }

        private Nullable<long> _id_citativ;

        public Nullable<long> Id_citativ
        {
            get { return _id_citativ; }
            set { _id_citativ = value; }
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
        /// Id_adresa is nullable here, so a Citatie may have no address link; in Comunicare the
        /// same id is a plain long that defaults to 0.
        /// </summary>
        private Nullable<long> _id_adresa;

        public Nullable<long> Id_adresa
        {
            get { return _id_adresa; }
            set { _id_adresa = value; }
        }

        /// <summary>
        /// Id_cale_fisier is Nullable&lt;short&gt; here and in Document, but int in Comunicare;
        /// copying an int value above 32767 into this property needs a cast that overflows.
        /// </summary>
        private Nullable<short> _id_cale_fisier;

        public Nullable<short> Id_cale_fisier
        {
            get { return _id_cale_fisier; }
            set { _id_cale_fisier = value; }
        }


        private Nullable<int> _numar;

        public Nullable<int> Numar
        {
            get { return _numar; }
            set { _numar = value; }
        }
        private Nullable<DateTime> _data_expediere;

        public Nullable<DateTime> DataExpediere
        {
            get { return _data_expediere; }
            set { _data_expediere = value; }
        }
        private Nullable<DateTime> _data_primire_dovada;

        public Nullable<DateTime> DataPrimireDovada
        {
            get { return _data_primire_dovada; }
            set { _data_primire_dovada = value; }
        }

        /// <summary>
        /// ValAmenda and ChkValAmenda are stored separately; setting the amount does not set the
        /// flag, and clearing the flag does not clear the amount.
        /// </summary>
        private Nullable<decimal> _val_amenda;

        public Nullable<decimal> ValAmenda
        {
            get { return _val_amenda; }
            set { _val_amenda = value; }
        }
        private string _informatii;

        public string Informatii
        {
            get { return _informatii; }
            set { _informatii = value; }
        }
        /// <summary>
        /// The Chk flags are plain bools, so false means both "cleared" and "never set"; unlike the
        /// nullable fields, they cannot show an unknown state.
        /// </summary>
        private bool _chk_intampinare;

        public bool ChkIntampinare
        {
            get { return _chk_intampinare; }
            set { _chk_intampinare = value; }
        }
        private bool _chk_val_amenda;

        public bool ChkValAmenda
        {
            get { return _chk_val_amenda; }
            set { _chk_val_amenda = value; }
        }
        private bool _chk_termen_incunostiintare;

        public bool ChkTermenIncunostiintare
        {
            get { return _chk_termen_incunostiintare; }
            set { _chk_termen_incunostiintare = value; }
        }
        private bool _chk_adresanecunoscuta;

        public bool ChkAdresanecunoscuta
        {
            get { return _chk_adresanecunoscuta; }
            set { _chk_adresanecunoscuta = value; }
        }

        private bool _chk_copieactiune;

        public bool ChkCopieactiune
        {
            get { return _chk_copieactiune; }
            set { _chk_copieactiune = value; }
        }
        private bool _chk_copiemotive;

        public bool ChkCopiemotive
        {
            get { return _chk_copiemotive; }
            set { _chk_copiemotive = value; }
        }
        private bool _chk_stampila_unitatii;

        public bool ChkStampilaUnitatii
        {
            get { return _chk_stampila_unitatii; }
            set { _chk_stampila_unitatii = value; }
        }
        private bool _chkTrimitere;

        public bool ChkTrimitere
        {
            get { return _chkTrimitere; }
            set { _chkTrimitere = value; }
        }

        /// <summary>
        /// TipCitatie is a non-nullable int, so an unset value reads as 0.
        /// </summary>
        private int _tip_citatie;

        public int TipCitatie
        {
            get { return _tip_citatie; }
            set { _tip_citatie = value; }
        }
        /// <summary>
        /// AFostEditatTextul and ExistaText are set independently; nothing here keeps them
        /// consistent with Informatii or with each other.
        /// </summary>
        private bool _a_fost_editat_textul;

        public bool AFostEditatTextul
        {
            get { return _a_fost_editat_textul; }
            set { _a_fost_editat_textul = value; }
        }

        private bool _exista_text;

        public bool ExistaText
        {
            get { return _exista_text; }
            set { _exista_text = value; }
        }
    }
}
