/*
 * Serializable holder of three strings, Nume, Tip and Cheie, with no base class. Each setter
 * assigns only when the new value differs by content, so an equal string leaves the stored
 * reference unchanged, and null is stored like any other value.
 */
using System;
using System.CodeDom;

namespace ECRIS.Court.Entities
{
    [System.SerializableAttribute()]
    public class Obiecte
    {
        private string _nume;

        private string _tip;

        private string _cheie;

        public string Nume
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

        public string Tip
        {
            get
            {
                return this._tip;
            }
            set
            {
                if ((this._tip != value))
                {
                    this._tip = value;
                }
            }
        }

        /// <summary>
        /// Cheie is not checked for emptiness, format or uniqueness here.
        /// </summary>
        public string Cheie
        {
            get
            {
                return this._cheie;
            }
            set
            {
                if ((this._cheie != value))
                {
                    this._cheie = value;
                }
            }
        }
    }
}
