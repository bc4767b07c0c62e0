/*
 * Holds one object entry of a dossier as a serializable record: its own key, the owning Id_dosar,
 * a type id, free text, a Principal flag, two nullable flags and a Closed flag. Data passes only
 * through plain properties, each of which reads or writes its own private field with no checks, so
 * any value, null or duplicate is kept exactly as given.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class DossierObject
    {
        private long _id_dosar_obiect;
        private long _id_dosar;
        private int _id_tipobiectdosar;
        private string _obiectdosar;
        private bool _principal;
        private bool? _obiectdosarart13cp;
        private bool? _family_violence;
        private bool _closed;

        /// <summary>
        /// The empty constructor leaves every field at its default: the ids are zero, the strings
        /// null, the plain flags false and the nullable flags null.
        /// </summary>
        public DossierObject()
        {
        }

        /// <summary>
        /// Copies each argument into its field in order. _closed is not a parameter, so it starts
        /// false and can only be changed afterwards through Closed.
        /// </summary>
        public DossierObject(long id_dosar_obiect, long id_dosar, int id_tipobiectdosar, string obiectdosar, bool principal, bool? obiectdosarart13cp, bool? family_violence)
        {
            _id_dosar_obiect = id_dosar_obiect;
            _id_dosar = id_dosar;
            _id_tipobiectdosar = id_tipobiectdosar;
            _obiectdosar = obiectdosar;
            _principal = principal;
            _obiectdosarart13cp = obiectdosarart13cp;
            _family_violence = family_violence;
        }

        public long Id_dosar_obiect
        {
            get { return _id_dosar_obiect; }
            set { _id_dosar_obiect = value; }
        }

        public long Id_dosar
        {
            get { return _id_dosar; }
            set { _id_dosar = value; }
        }

        public int Id_tipobiectdosar
        {
            get { return _id_tipobiectdosar; }
            set { _id_tipobiectdosar = value; }
        }

        public string Obiectdosar
        {
            get { return _obiectdosar; }
            set { _obiectdosar = value; }
        }

        public bool Principal
        {
            get { return _principal; }
            set { _principal = value; }
        }

        public bool? Obiectdosarart13cp
        {
            get { return _obiectdosarart13cp; }
            set { _obiectdosarart13cp = value; }
        }

        public bool? Family_violence
        {
            get { return _family_violence; }
            set { _family_violence = value; }
        }
        /// <summary>
        /// This element was closed, its edit should be blocked
        /// </summary>
        public bool Closed
        {
            get => _closed;
            set => _closed = value;
        }
    }
}
