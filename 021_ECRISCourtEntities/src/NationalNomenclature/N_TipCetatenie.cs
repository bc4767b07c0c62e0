/*
 * Serializable nomenclature entity that adds one field, Id_parinte, to the
 * BaseNationalNomenclature members it overrides. Every accessor reads or writes its field
 * directly, with no checks or notification.
 */
namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipCetatenie : BaseNationalNomenclature
    {
        /// <summary>
        /// Id_parinte is the only state declared in this class. Null is a valid value. Nothing
        /// checks that it matches an existing Id or differs from this entry's own Id, so a
        /// self-reference such as Id = 4 with Id_parinte = 4, or a longer cycle, is stored as
        /// given.
        /// </summary>
        private int? _id_parinte;

        public override int Id
        {
            get
            {
                return _id;
            }
            set
            {
                _id = value;
            }
        }

        /// <summary>
        /// Not an override, so this member exists only on N_TipCetatenie and cannot be reached
        /// through a BaseNationalNomenclature reference.
        /// </summary>
        public int? Id_parinte
        {
            get
            {
                return this._id_parinte;
            }
            set
            {
                this._id_parinte = value;
            }
        }

        public override string Nume
        {
            get
            {
                return _nume;
            }
            set
            {
                _nume = value;
            }
        }

        public override byte Activ
        {
            get
            {
                return _activ;
            }
            set
            {
                _activ = value;
            }
        }

        public override int? Filtru1
        {
            get
            {
                return _filtru1;
            }
            set
            {
                _filtru1 = value;
            }
        }

        public override int? Filtru2
        {
            get
            {
                return _filtru2;
            }
            set
            {
                _filtru2 = value;
            }
        }

        public override int? Filtru3
        {
            get
            {
                return _filtru3;
            }
            set
            {
                _filtru3 = value;
            }
        }

        public override string Filtru4
        {
            get
            {
                return _filtru4;
            }
            set
            {
                _filtru4 = value;
            }
        }
    }
}
