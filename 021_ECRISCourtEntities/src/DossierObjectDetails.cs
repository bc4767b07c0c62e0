/*
 * A serializable record that pairs an ID with an Id_dosar_obiect, which shares its name and long
 * type with DossierObject.Id_dosar_obiect, and adds an optional N_ObjectAttribute_ID.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class DossierObjectDetails
    {
        private long _ID;
        private long _id_dosar_obiect;
        /// <summary>
        /// This field is nullable, so it can hold null. The parameterless constructor leaves it
        /// null and both longs at zero.
        /// </summary>
        private int? _N_ObjectAttribute_ID;

        public DossierObjectDetails()
        {
        }

        public DossierObjectDetails(long iD, long id_dosar_obiect, int? n_ObjectAttribute_ID)
        {
            _ID = iD;
            _id_dosar_obiect = id_dosar_obiect;
            _N_ObjectAttribute_ID = n_ObjectAttribute_ID;
        }

        public long ID
        {
            get { return _ID; }
            set { _ID = value; }
        }

        public long Id_dosar_obiect
        {
            get { return _id_dosar_obiect; }
            set { _id_dosar_obiect = value; }
        }

        public int? N_ObjectAttribute_ID
        {
            get { return _N_ObjectAttribute_ID; }
            set { _N_ObjectAttribute_ID = value; }
        }
    }
}
