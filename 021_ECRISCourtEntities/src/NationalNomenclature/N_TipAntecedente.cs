/*
 * Serializable nomenclature entity with no state of its own. Each property overrides a
 * BaseNationalNomenclature member and reads or writes a field declared in that base class, with no
 * checks, conversion or change notification. Whatever a caller assigns, including null or any byte
 * value, is stored exactly as given.
 */
namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipAntecedente : BaseNationalNomenclature
    {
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

        /// <summary>
        /// Activ is a byte, so it holds 0 to 255, and the setter accepts every one of them.
        /// </summary>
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

        /// <summary>
        /// Unlike the three int? filters, Filtru4 is a string, so null and the empty string are
        /// distinct values here.
        /// </summary>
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
