/*
 * Serializable nomenclature entity whose overridden BaseNationalNomenclature members pass straight
 * through to the inherited fields. It also exposes twelve extra fields through plain get/set
 * properties, with no guards or validation. Six of its eight flags are bool?, so each has three
 * states (null, false, true) and callers must decide how to treat null. Incoming and Outgoing are
 * plain bool and start as false. Id_tipcategoriecaz and Id_institutie are bare nullable numbers,
 * and no related object is loaded or checked against them.
 */
namespace ECRIS.Court.Entities.NationalNomenclature
{
    [System.SerializableAttribute()]
    public class N_TipDocument : BaseNationalNomenclature
    {
        /// <summary>
        /// CaleFisier is stored verbatim; nothing here checks that it is a valid or existing path.
        /// </summary>
        private string _caleFisier;

        private bool? _se_editeaza;

        private bool? _necesita_confirmare;

        /// <summary>
        /// Id_tipcategoriecaz is int? here, while N_TipObiectDosar declares a property of the same
        /// name as a non-nullable int. Copying from this class into that one therefore needs a rule
        /// for null.
        /// </summary>
        private int? _id_tipcategoriecaz;

        private bool? _tip_petitie;

        private bool? _tip_in_dosar;

        private bool? _tip_cerere;

        /// <summary>
        /// Tip_petitie, Tip_in_dosar, Tip_cerere and Tip_genereaza_dosar are independent. Several
        /// can be true at once, or all can be null, since no setter looks at the others.
        /// </summary>
        private bool? _tip_genereaza_dosar;

        private int? _id_institutie;

        private string _filtru_rezervat;

        /// <summary>
        /// Incoming and Outgoing are separate bools, so both true/true and false/false can be
        /// represented; a new instance is false/false.
        /// </summary>
        private bool _incoming;

        private bool _outgoing;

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

        public string CaleFisier
        {
            get
            {
                return this._caleFisier;
            }
            set
            {
                this._caleFisier = value;
            }
        }

        public bool? Se_editeaza
        {
            get
            {
                return this._se_editeaza;
            }
            set
            {
                this._se_editeaza = value;
            }
        }

        public bool? Necesita_confirmare
        {
            get
            {
                return this._necesita_confirmare;
            }
            set
            {
                this._necesita_confirmare = value;
            }
        }

        public int? Id_tipcategoriecaz
        {
            get
            {
                return this._id_tipcategoriecaz;
            }
            set
            {
                this._id_tipcategoriecaz = value;
            }
        }

        /// <summary>
        /// Reading Tip_petitie.Value while it is null throws InvalidOperationException, so readers
        /// need GetValueOrDefault() or a HasValue check.
        /// </summary>
        public bool? Tip_petitie
        {
            get
            {
                return this._tip_petitie;
            }
            set
            {
                this._tip_petitie = value;
            }
        }

        public bool? Tip_in_dosar
        {
            get
            {
                return this._tip_in_dosar;
            }
            set
            {
                this._tip_in_dosar = value;
            }
        }

        public bool? Tip_cerere
        {
            get
            {
                return this._tip_cerere;
            }
            set
            {
                this._tip_cerere = value;
            }
        }

        public bool? Tip_genereaza_dosar
        {
            get
            {
                return this._tip_genereaza_dosar;
            }
            set
            {
                this._tip_genereaza_dosar = value;
            }
        }

        public int? Id_institutie
        {
            get
            {
                return this._id_institutie;
            }
            set
            {
                this._id_institutie = value;
            }
        }

        /// <summary>
        /// Filtru_rezervat sits alongside the inherited Filtru4. The two are unrelated fields, and
        /// neither is copied into the other.
        /// </summary>
        public string Filtru_rezervat
        {
            get
            {
                return this._filtru_rezervat;
            }
            set
            {
                this._filtru_rezervat = value;
            }
        }

        public bool Incoming
        {
            get
            {
                return this._incoming;
            }
            set
            {
                this._incoming = value;
            }
        }

        public bool Outgoing
        {
            get
            {
                return this._outgoing;
            }
            set
            {
                this._outgoing = value;
            }
        }
    }
}
