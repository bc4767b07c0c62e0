/*
 * Serializable nomenclature entity that adds a byte Distribution_weight to the
 * BaseNationalNomenclature members it overrides. The overridden setters write only when the new
 * value differs from the stored one, which ends in the same state as a plain assignment, and
 * nothing validates or links the values.
 */
using System;

namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipStadiuProcesual : BaseNationalNomenclature
    {
        /// <summary>
        /// A byte, so Distribution_weight ranges from 0 to 255, and a fresh instance holds 0. C#
        /// promotes byte + byte to int, so summing weights such as 200 + 100 gives 300 and
        /// overflows only if the result is cast back to byte.
        /// </summary>
        private byte _distribution_weight;


        public override int Id
        {
            get
            {
                return this._id;
            }
            set
            {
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
                if ((this._nume != value))
                {
                    this._nume = value;
                }
            }
        }

        public byte Distribution_weight
        {
            get
            {
                return this._distribution_weight;
            }
            // Assigned without the equality check used by the other setters; the stored value ends
            // up identical.
            set
            {
                this._distribution_weight = value;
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

        /// <summary>
        /// String != compares content, so assigning an equal string keeps the old reference, and
        /// assigning null over null is skipped.
        /// </summary>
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
