/*
 * A serializable name–value record. Nume_parametru names a setting, and its value sits in one of
 * three typed slots (Valoare_str, Valoare_data or Valoare_int), with Tip_valoare and Descriere as
 * text beside them.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class MasterConfig
    {
        private string _nume_parametru;
        /// <summary>
        /// Nothing here ties Tip_valoare to a slot or clears the other slots. All three slots can
        /// be set, or all null, at the same time, and readers decide which one to use.
        /// </summary>
        private string _valoare_str;
        private DateTime? _valoare_data;
        private int? _valoare_int;
        private string _tip_valoare;
        private string _descriere;

        public string Nume_parametru
        {
            get { return _nume_parametru; }
            set { _nume_parametru = value; }
        }

        public string Valoare_str
        {
            get { return _valoare_str; }
            set { _valoare_str = value; }
        }

        public DateTime? Valoare_data
        {
            get { return _valoare_data; }
            set { _valoare_data = value; }
        }

        public int? Valoare_int
        {
            get { return _valoare_int; }
            set { _valoare_int = value; }
        }

        public string Tip_valoare
        {
            get { return _tip_valoare; }
            set { _tip_valoare = value; }
        }

        public string Descriere
        {
            get { return _descriere; }
            set { _descriere = value; }
        }
    }
}
