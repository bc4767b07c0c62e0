/*
 * Serializable nomenclature entity whose properties override BaseNationalNomenclature members and
 * pass straight through to the inherited fields, with no validation or notification.
 * N_TipObiectDosar holds an instance of this class in its N_TipCategorieCaz property and creates a
 * default one in its constructor.
 */
namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipCategorieCaz : BaseNationalNomenclature
    {
        public override int Id
        {
            get
            {
                return _id;
            }
            set
            {
                // this._id and plain _id name the same inherited field, so the qualifier changes
                // nothing.
                this._id = value;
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

        /// <summary>
        /// Filtru1 to Filtru3 are int?, so an assigned null is kept as null rather than turned into
        /// 0.
        /// </summary>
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
