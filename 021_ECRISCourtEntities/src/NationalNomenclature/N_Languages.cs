/*
 * A serializable nomenclature entry with no members of its own. Each of the seven overrides reads
 * or writes the matching protected field of BaseNationalNomenclature, so the class stores exactly
 * the shared columns.
 */
using System;

namespace ECRIS.Court.Entities.NationalNomenclature
{
    [Serializable]
    public class N_Languages : BaseNationalNomenclature
    {
        /// <summary>
        /// These overrides are required because the base declares the properties abstract. Leaving
        /// one out would stop the class from compiling.
        /// </summary>
        public override int Id
        {
            get { return _id; }
            set { _id = value; }
        }

        public override string Nume
        {
            get { return _nume; }
            set { _nume = value; }
        }

        public override byte Activ
        {
            get { return _activ; }
            set { _activ = value; }
        }

        public override int? Filtru1
        {
            get { return _filtru1; }
            set { _filtru1 = value; }
        }

        public override int? Filtru2
        {
            get { return _filtru2; }
            set { _filtru2 = value; }
        }

        public override int? Filtru3
        {
            get { return _filtru3; }
            set { _filtru3 = value; }
        }

        public override string Filtru4
        {
            get { return _filtru4; }
            set { _filtru4 = value; }
        }
    }
}
