/*
 * An abstract base for the N_ classes. It holds the shared fields as protected so that subclasses
 * can back its abstract properties with them.
 */
using System;

namespace ECRIS.Court.Entities.NationalNomenclature
{
    [Serializable]
    public abstract class BaseNationalNomenclature
    {
        protected int _id;
        protected string _nume;
        /// <summary>
        /// Activ is a byte, not a bool, so it can hold values other than 0 and 1.
        /// </summary>
        protected byte _activ;
        protected int? _filtru1;
        protected int? _filtru2;
        protected int? _filtru3;
        protected string _filtru4;

        public abstract int Id { get; set; }
        public abstract string Nume { get; set; }
        public abstract byte Activ { get; set; }
        public abstract int? Filtru1 { get; set; }
        public abstract int? Filtru2 { get; set; }
        public abstract int? Filtru3 { get; set; }
        public abstract string Filtru4 { get; set; }
    }
}
