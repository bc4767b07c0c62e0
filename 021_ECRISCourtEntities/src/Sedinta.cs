/*
 * A serializable record of scalar fields, each exposed by a property whose setter stores the value
 * only when it differs from the current one. No event or flag is raised on change, so apart from
 * the DateTime case below the setters behave like plain assignment. The parameterless constructor
 * leaves every field at its default: 0, DateTime.MinValue, false or null.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class Sedinta
    {
        #region database table fields

        private Int64 _id_sedinta;
        private DateTime _data;
        private Int32 _id_complet;
        private Int32 _id_departament;
        private String _ora;
        private Int32? _numar_dosare_nou_intrate;
        private Int32? _incarcare_dosare_nou_intrate;
        private Boolean _private;

        #endregion

        public Sedinta()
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
        public DateTime Data
        {
            get { return _data; }
            // DateTime equality compares only ticks, not Kind. Assigning the same instant with a
            // different Kind, for example Utc over Local at equal ticks, is skipped and the old
            // Kind is kept.
            set
            {
                if (_data != value)
                {
                    _data = value;
                }
            }
        }
        public Int32 Id_complet
        {
            get { return _id_complet; }
            set
            {
                if (_id_complet != value)
                {
                    _id_complet = value;
                }
            }
        }
        public Int32 Id_departament
        {
            get { return _id_departament; }
            set
            {
                if (_id_departament != value)
                {
                    _id_departament = value;
                }
            }
        }
        public String Ora
        {
            get { return _ora; }
            // String != compares content, so an equal string held in a separate instance does not
            // replace the stored one. Null and the empty string count as different.
            set
            {
                if (_ora != value)
                {
                    _ora = value;
                }
            }
        }
        public Int32? Numar_dosare_nou_intrate
        {
            get { return _numar_dosare_nou_intrate; }
            // For Int32? the lifted != treats null as a value: changing null to 5 stores the new
            // value, while null to null does not.
            set
            {
                if (_numar_dosare_nou_intrate != value)
                {
                    _numar_dosare_nou_intrate = value;
                }
            }
        }
        public Int32? Incarcare_dosare_nou_intrate
        {
            get { return _incarcare_dosare_nou_intrate; }
            set
            {
                if (_incarcare_dosare_nou_intrate != value)
                {
                    _incarcare_dosare_nou_intrate = value;
                }
            }
        }
        public Boolean Private
        {
            get { return _private; }
            set
            {
                if (_private != value)
                {
                    _private = value;
                }
            }
        }
        #endregion
    }
}
