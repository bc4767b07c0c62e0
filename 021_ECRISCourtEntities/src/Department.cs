/*
 * Holds one Department record as serializable data. It has an id and a name, a stamp text, a group
 * of Citatie-related bool switches, several free-text blocks, counters and a load percentage, a
 * flat postal address, contact details and a data-operator code. Every property is a direct field
 * accessor with no checks, so the switches and their matching texts stay consistent only if the
 * callers keep them so.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class Department
    {
        private int _id_departament;

        public int Id_departament
        {
            get { return _id_departament; }
            set { _id_departament = value; }
        }
        private string _nume;

        public string Nume
        {
            get { return _nume; }
            set { _nume = value; }
        }
        /// <summary>
        /// Stampila_citatie, Cu_stampila_unitatii and Text_stampila_unitatii are three separate
        /// values; turning the flag on does not fill either text.
        /// </summary>
        private string _stampila_citatie;

        public string Stampila_citatie
        {
            get { return _stampila_citatie; }
            set { _stampila_citatie = value; }
        }
        /// <summary>
        /// The Citatie_cu_* switches are plain bools, so each one defaults to false and cannot tell
        /// "off" from "never loaded".
        /// </summary>
        private bool _citatie_cu_intampinare;

        public bool Citatie_cu_intampinare
        {
            get { return _citatie_cu_intampinare; }
            set { _citatie_cu_intampinare = value; }
        }
        private bool _citatie_cu_amenda;

        public bool Citatie_cu_amenda
        {
            get { return _citatie_cu_amenda; }
            set { _citatie_cu_amenda = value; }
        }
        private bool _citatie_cu_termen;

        public bool Citatie_cu_termen
        {
            get { return _citatie_cu_termen; }
            set { _citatie_cu_termen = value; }
        }
        private bool _citatie_cu_info_nastere;

        public bool Citatie_cu_info_nastere
        {
            get { return _citatie_cu_info_nastere; }
            set { _citatie_cu_info_nastere = value; }
        }
        private bool _citatie_cu_adresanecunoscuta;

        public bool Citatie_cu_adresanecunoscuta
        {
            get { return _citatie_cu_adresanecunoscuta; }
            set { _citatie_cu_adresanecunoscuta = value; }
        }
        private bool _citatie_cu_copieactiune;

        public bool Citatie_cu_copieactiune
        {
            get { return _citatie_cu_copieactiune; }
            set { _citatie_cu_copieactiune = value; }
        }
        private bool _citatie_cu_copiemotive;

        public bool Citatie_cu_copiemotive
        {
            get { return _citatie_cu_copiemotive; }
            set { _citatie_cu_copiemotive = value; }
        }
        private bool _cu_nr_complet;

        public bool Cu_nr_complet
        {
            get { return _cu_nr_complet; }
            set { _cu_nr_complet = value; }
        }
        private bool _cu_stampila_unitatii;

        public bool Cu_stampila_unitatii
        {
            get { return _cu_stampila_unitatii; }
            set { _cu_stampila_unitatii = value; }
        }
        private string _text_stampila_unitatii;

        public string Text_stampila_unitatii
        {
            get { return _text_stampila_unitatii; }
            set { _text_stampila_unitatii = value; }
        }
        /// <summary>
        /// The text fields may be null or empty; no default text is supplied here.
        /// </summary>
        private string _text_taxe;

        public string Text_taxe
        {
            get { return _text_taxe; }
            set { _text_taxe = value; }
        }
        private string _text_neprezentare;

        public string Text_neprezentare
        {
            get { return _text_neprezentare; }
            set { _text_neprezentare = value; }
        }
        /// <summary>
        /// Cu_text_neprezentare does not check that Text_neprezentare holds anything, and clearing
        /// it does not clear the text.
        /// </summary>
        private bool _cu_text_neprezentare;

        public bool Cu_text_neprezentare
        {
            get { return _cu_text_neprezentare; }
            set { _cu_text_neprezentare = value; }
        }
        /// <summary>
        /// Nr_parti_adverse is a plain int with no range check, so 0 or a negative value is stored
        /// as given.
        /// </summary>
        private int _nr_parti_adverse;

        public int Nr_parti_adverse
        {
            get { return _nr_parti_adverse; }
            set { _nr_parti_adverse = value; }
        }
        private string _tipcategoriecaz;

        public string Tipcategoriecaz
        {
            get { return _tipcategoriecaz; }
            set { _tipcategoriecaz = value; }
        }
        private bool _este_registratura;

        public bool Este_registratura
        {
            get { return _este_registratura; }
            set { _este_registratura = value; }
        }

        /// <summary>
        /// Procent_incarcare is a nullable single-precision float with no range limit, so values
        /// outside 0–100 are accepted, and its precision is about 7 significant digits.
        /// </summary>
        private Nullable<float> _procent_incarcare;

        public Nullable<float> Procent_incarcare
        {
            get { return _procent_incarcare; }
            set { _procent_incarcare = value; }
        }
        /// <summary>
        /// Adresa, Localitate and Cod_postal are flat strings, not an Address object, so they do
        /// not get the itemised parts or link ids that Address carries.
        /// </summary>
        private string _adresa;

        public string Adresa
        {
            get { return _adresa; }
            set { _adresa = value; }
        }
        private string _localitate;

        public string Localitate
        {
            get { return _localitate; }
            set { _localitate = value; }
        }
        private string _cod_postal;

        public string Cod_postal
        {
            get { return _cod_postal; }
            set { _cod_postal = value; }
        }
        /// <summary>
        /// Minori_arestati is a Nullable&lt;byte&gt;, so it holds only 0–255 or null; Complet keeps
        /// the same-named value as a string.
        /// </summary>
        private Nullable<byte> _minori_arestati;

        public Nullable<byte> Minori_arestati
        {
            get { return _minori_arestati; }
            set { _minori_arestati = value; }
        }
        private string _phone;

        public string Phone
        {
            get { return _phone; }
            set { _phone = value; }
        }
        private string _fax;

        public string Fax
        {
            get { return _fax; }
            set { _fax = value; }
        }
        private string _email;

        public string Email
        {
            get { return _email; }
            set { _email = value; }
        }

        private string _codeOfDataOperator;
        public string CodeOfDataOperator
        {
            get { return _codeOfDataOperator; }
            set { _codeOfDataOperator = value; }
        }
    }
}
