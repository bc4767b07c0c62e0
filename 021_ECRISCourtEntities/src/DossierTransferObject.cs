/*
 * A serializable record of one object entry attached to a transfer. It is keyed by
 * Id_dosar_transfer_obiect and holds Id_dosar_transfer. It carries the same type id, text,
 * Principal flag and nullable flags as DossierObject, but it has no Closed flag and no
 * constructors, so it is filled only through its setters.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class DossierTransferObject
    {
        private long _id_dosar_transfer_obiect;
        private long _id_dosar_transfer;
        private int _id_tipobiectdosar;
        private string _obiectdosar;
        private bool _principal;
        /// <summary>
        /// Both nullable flags have three states, and they stay null when nothing sets them.
        /// </summary>
        private bool? _obiectdosarart13cp;
        private bool? _family_violence;

        public long Id_dosar_transfer_obiect
        {
            get { return _id_dosar_transfer_obiect; }
            set { _id_dosar_transfer_obiect = value; }
        }

        public long Id_dosar_transfer
        {
            get { return _id_dosar_transfer; }
            set { _id_dosar_transfer = value; }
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
    }
}
