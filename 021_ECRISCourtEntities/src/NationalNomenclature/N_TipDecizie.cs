/*
 * Serializable nomenclature entity that adds six fields of its own (Id_parinte, Urma,
 * Tip_institutie_src, Lungime, Calea_completa, Filtru_rezervat) to the BaseNationalNomenclature
 * members it overrides. Every setter compares the incoming value with the stored one and assigns
 * only when they differ. That leaves the same stored value as a plain assignment, and no event or
 * flag is raised either way. No property is derived from another, so Calea_completa, Lungime and
 * Id_parinte are only as consistent as the caller makes them.
 */
using System;

namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipDecizie : BaseNationalNomenclature
    {
        private int? _id_parinte;
        private string _urma;
        private int? _tip_institutie_src;
        private int? _lungime;
        private string _calea_completa;
        private string _filtru_rezervat;

        public override int Id
        {
            get
            {
                return this._id;
            }
            set
            {
                // For an int the != guard only skips rewriting an equal value: assigning 7 when
                // _id is already 7 leaves the object untouched, and assigning 8 stores 8.
                if ((this._id != value))
                {
                    this._id = value;
                }
            }
        }

        public override string Nume
        {
            get
            {
                return this._nume;
            }
            set
            {
                // String != compares content. Assigning a different string object with the same
                // characters therefore keeps the existing reference, and assigning null when the
                // field is already null is also skipped.
                if ((this._nume != value))
                {
                    this._nume = value;
                }
            }
        }

        public int? Id_parinte
        {
            get
            {
                return this._id_parinte;
            }
            set
            {
                // Lifted != on int?: null against 5 differs and is written, while null against
                // null is equal and skipped. Assigning null therefore clears a stored value.
                if ((this._id_parinte != value))
                {
                    this._id_parinte = value;
                }
            }
        }

        public string Urma
        {
            get
            {
                return this._urma;
            }
            set
            {
                if ((this._urma != value))
                {
                    this._urma = value;
                }
            }
        }

        public int? Tip_institutie_src
        {
            get
            {
                return this._tip_institutie_src;
            }
            set
            {
                if ((this._tip_institutie_src != value))
                {
                    this._tip_institutie_src = value;
                }
            }
        }

        /// <summary>
        /// Lungime is stored as given. It is not computed from Nume, Urma or Calea_completa and is
        /// not checked against their lengths.
        /// </summary>
        public int? Lungime
        {
            get
            {
                return this._lungime;
            }
            set
            {
                if ((this._lungime != value))
                {
                    this._lungime = value;
                }
            }
        }

        /// <summary>
        /// Calea_completa is independent of Id_parinte. Changing the parent id does not rebuild
        /// this string, and setting this string does not change Id_parinte.
        /// </summary>
        public string Calea_completa
        {
            get
            {
                return this._calea_completa;
            }
            set
            {
                if ((this._calea_completa != value))
                {
                    this._calea_completa = value;
                }
            }
        }

        public string Filtru_rezervat
        {
            get
            {
                return this._filtru_rezervat;
            }
            set
            {
                if ((this._filtru_rezervat != value))
                {
                    this._filtru_rezervat = value;
                }
            }
        }

        /// <summary>
        /// Same guard for the byte: any value from 0 to 255 is accepted, and an equal value is
        /// simply not rewritten.
        /// </summary>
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
    }
}
