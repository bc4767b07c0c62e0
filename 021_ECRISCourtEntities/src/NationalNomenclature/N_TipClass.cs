/*
 * Serializable nomenclature entity with no fields of its own. Every property overrides a
 * BaseNationalNomenclature member and passes the value straight to or from the inherited field, so
 * there is no validation, default substitution or notification.
 */
namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipClass : BaseNationalNomenclature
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
        /// A byte, so only 0 to 255 can be stored; a wider int must be cast by the caller before
        /// assignment.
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
        /// The one string filter; null and empty are different values, and neither is normalised
        /// here.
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
