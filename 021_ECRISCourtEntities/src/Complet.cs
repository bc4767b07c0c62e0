/*
 * Holds one Complet record as serializable data: an id, a name, an Ora string, a department id, an
 * urgency flag, nullable counters, an Activ code, a Minori_arestati value with two bool modifiers,
 * a distribution-exclusion flag and a nullable ISSpecialPanel. There is no logic; values are
 * stored and returned as given.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class Complet
    {
        private int _id_complet;

        public int Id_complet
        {
            get { return _id_complet; }
            set { _id_complet = value; }
        }
        private string _nume;

        public string Nume
        {
            get { return _nume; }
            set { _nume = value; }
        }
        /// <summary>
        /// Ora is kept as a string and never parsed here, so any text is accepted, including null
        /// or empty.
        /// </summary>
        private string _ora;

        public string Ora
        {
            get { return _ora; }
            set { _ora = value; }
        }
        private int _id_departament;

        public int Id_departament
        {
            get { return _id_departament; }
            set { _id_departament = value; }
        }
        private bool _urgenta;

        public bool Urgenta
        {
            get { return _urgenta; }
            set { _urgenta = value; }
        }
        private Nullable<int> _complexitate_cumulata;

        public Nullable<int> Complexitate_cumulata
        {
            get { return _complexitate_cumulata; }
            set { _complexitate_cumulata = value; }
        }
        private Nullable<int> _numar_dosare;

        public Nullable<int> Numar_dosare
        {
            get { return _numar_dosare; }
            set { _numar_dosare = value; }
        }
        /// <summary>
        /// Activ is a short, not a bool, and any short value is stored; nothing limits it to 0 or
        /// 1.
        /// </summary>
        private short _activ;

        public short Activ
        {
            get { return _activ; }
            set { _activ = value; }
        }

        /// <summary>
        /// Minori_arestati is a string here but a Nullable&lt;byte&gt; in Department, so moving a
        /// value between the two needs an explicit conversion that can fail on non-numeric text.
        /// </summary>
        private string _minori_arestati;

        public string Minori_arestati
        {
            get { return _minori_arestati; }
            set { _minori_arestati = value; }
        }

        /// <summary>
        /// These two flags are stored next to Minori_arestati, but no code in this class reads them
        /// or applies them to it.
        /// </summary>
        private bool _minori_arestatiOROperator;

        public bool Minori_arestatiOROperator
        {
            get { return _minori_arestatiOROperator; }
            set { _minori_arestatiOROperator = value; }
        }

        private bool _minori_arestatiExclusivity;

        public bool Minori_arestatiExclusivity
        {
            get { return _minori_arestatiExclusivity; }
            set { _minori_arestatiExclusivity = value; }
        }

        private bool _ExcludeFromJudgedDossierDistribution;

        public bool ExcludeFromJudgedDossierDistribution
        {
            get { return _ExcludeFromJudgedDossierDistribution; }
            set { _ExcludeFromJudgedDossierDistribution = value; }
        }



        /// <summary>
        /// A Nullable&lt;bool&gt;, so null (not set) is kept apart from false.
        /// </summary>
        private Nullable<bool> _ISSpecialPanel;

        public Nullable<bool> ISSpecialPanel
        {
            get { return _ISSpecialPanel; }
            set { _ISSpecialPanel = value; }
        }


    }
}
