/*
 * A serializable row of four fields with change-guarded setters like those in Sedinta, pairing an
 * Int64 Id_sedinta with an Int32 Id_personal. No code here checks that either id exists or that
 * the pair is unique.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class SedintaComponenta
    {
        #region database table fields

        private Int64 _id_sedinta;
        private Int32 _id_personal;
        /// <summary>
        /// Nullable Boolean, so null is distinct from false and passes through the setter's
        /// comparison as its own state.
        /// </summary>
        private Boolean? _presedinte;
        /// <summary>
        /// Int16? limits an explicit value to at most 32767, and null leaves the position unset
        /// rather than 0.
        /// </summary>
        private Int16? _ordine;

        #endregion

        public SedintaComponenta()
            : base()
        {

        }

        #region public properties

        public Int64 Id_sedinta
        {
            get { return _id_sedinta; }
            set
            {
                if (_id_sedinta != value)
                {
                    _id_sedinta = value;
                }
            }
        }
        public Int32 Id_personal
        {
            get { return _id_personal; }
            set
            {
                if (_id_personal != value)
                {
                    _id_personal = value;
                }
            }
        }
        public Boolean? Presedinte
        {
            get { return _presedinte; }
            set
            {
                if (_presedinte != value)
                {
                    _presedinte = value;
                }
            }
        }
        public Int16? Ordine
        {
            get { return _ordine; }
            set
            {
                if (_ordine != value)
                {
                    _ordine = value;
                }
            }
        }
        #endregion
    }
}
