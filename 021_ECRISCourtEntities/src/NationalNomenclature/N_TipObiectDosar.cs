/*
 * Serializable nomenclature entity that backs Id and Nume with its own fields, _id_tipobiectdosar
 * and _denumire, rather than the inherited _id and _nume. Activ and the four filters still use the
 * inherited fields. It holds a full N_TipCategorieCaz object next to the scalar
 * Id_tipcategoriecaz; the constructor creates an empty one, and the two are not kept in step. Most
 * setters skip writing an equal value, which has the same effect as a plain assignment.
 */
namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipObiectDosar : BaseNationalNomenclature
    {
        private int _id_tipobiectdosar;

        private string _denumire;

        private int _id_tipcategoriecaz;

        private int? _id_tiptermen;

        private int? _complexitate;

        private byte? _perioda_archivare;

        private bool _family_violence;

        private N_TipCategorieCaz _n_TipCategorieCaz;

        /// <summary>
        /// Creating a default N_TipCategorieCaz keeps the N_TipCategorieCaz property non-null on a
        /// fresh instance, so callers can write obj.N_TipCategorieCaz.Nume at once. A later
        /// assignment through the setter can still store null.
        /// </summary>
        public N_TipObiectDosar()
        {
            this.N_TipCategorieCaz = new N_TipCategorieCaz();
        }

        /// <summary>
        /// Because Id uses _id_tipobiectdosar, code that reads the inherited _id directly on this
        /// type sees a different value from Id. For example, after Id = 12 the base field keeps
        /// whatever it held before.
        /// </summary>
        public override int Id
        {
            get
            {
                return _id_tipobiectdosar;
            }
            set
            {
                if ((this._id_tipobiectdosar != value))
                {
                    this._id_tipobiectdosar = value;
                }
            }
        }

        /// <summary>
        /// Nume likewise reads and writes _denumire; the inherited _nume is left untouched by this
        /// property.
        /// </summary>
        public override string Nume
        {
            get
            {
                return this._denumire;
            }
            set
            {
                if ((this._denumire != value))
                {
                    this._denumire = value;
                }
            }
        }

        /// <summary>
        /// Non-nullable int, so a fresh instance reads 0 and null cannot be stored. Setting it does
        /// not update N_TipCategorieCaz.Id, and replacing N_TipCategorieCaz does not update it.
        /// </summary>
        public int Id_tipcategoriecaz
        {
            get
            {
                return this._id_tipcategoriecaz;
            }
            set
            {
                if ((this._id_tipcategoriecaz != value))
                {
                    this._id_tipcategoriecaz = value;
                }
            }
        }

        public int? Id_tiptermen
        {
            get
            {
                return this._id_tiptermen;
            }
            set
            {
                if ((this._id_tiptermen != value))
                {
                    this._id_tiptermen = value;
                }
            }
        }

        public int? Complexitate
        {
            get
            {
                return this._complexitate;
            }
            set
            {
                if ((this._complexitate != value))
                {
                    this._complexitate = value;
                }
            }
        }

        public override byte Activ
        {
            get
            {
                return this._activ;
            }
            set
            {
                if ((this._activ != value))
                {
                    this._activ = value;
                }
            }
        }

        public override int? Filtru1
        {
            get
            {
                return this._filtru1;
            }
            set
            {
                if ((this._filtru1 != value))
                {
                    this._filtru1 = value;
                }
            }
        }

        public override int? Filtru2
        {
            get
            {
                return this._filtru2;
            }
            set
            {
                if ((this._filtru2 != value))
                {
                    this._filtru2 = value;
                }
            }
        }

        public override int? Filtru3
        {
            get
            {
                return this._filtru3;
            }
            set
            {
                if ((this._filtru3 != value))
                {
                    this._filtru3 = value;
                }
            }
        }

        public override string Filtru4
        {
            get
            {
                return this._filtru4;
            }
            set
            {
                if ((this._filtru4 != value))
                {
                    this._filtru4 = value;
                }
            }
        }

        /// <summary>
        /// Perioda_archivare is byte?, limited to null or 0 to 255.
        /// </summary>
        public byte? Perioda_archivare
        {
            get
            {
                return this._perioda_archivare;
            }
            set
            {
                if ((this._perioda_archivare != value))
                {
                    this._perioda_archivare = value;
                }
            }
        }

        /// <summary>
        /// Family_violence and N_TipCategorieCaz assign without the equality check used above; the
        /// stored result is the same either way.
        /// </summary>
        public bool Family_violence
        {
            get
            {
                return this._family_violence;
            }
            set
            {
                this._family_violence = value;
            }
        }

        public N_TipCategorieCaz N_TipCategorieCaz
        {
            get
            {
                return this._n_TipCategorieCaz;
            }
            set
            {
                this._n_TipCategorieCaz = value;
            }
        }
    }
}
