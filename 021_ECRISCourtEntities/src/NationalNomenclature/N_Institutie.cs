/*
 * A serializable institution entry built on BaseNationalNomenclature. It overrides the seven
 * shared properties with plain accessors over the base's protected fields. It adds parent and
 * partner ids, an address, location and type ids, three ECRIS_ server strings and two object
 * references. No member validates or derives anything, so each property returns exactly what was
 * last set.
 */
using System;

namespace ECRIS.Court.Entities.NationalNomenclature
{
    [Serializable]
    public class N_Institutie : BaseNationalNomenclature
    {
        // umbrella_court this is the Curtea de Apel
        private int? _id_parinte;
        // department this is the Parchetul de pe langa Curtea de Apel
        private int? _id_partener;
        private string _adresa;
        /// <summary>
        /// Id_judet and Id_localitate are stored apart from the N_judet and N_localitate objects
        /// below. Setting one side leaves the other unchanged, so code that fills both must keep
        /// them matching.
        /// </summary>
        private int? _id_judet;
        private int? _id_localitate;
        private int? _id_tipinstitutie;
        private int? _id_tipentitatejudiciara;
        private int? _id_tipierarhiejudiciara;

        /// <summary>
        /// The three server strings are plain text with no parsing here, and they default to null.
        /// </summary>
        private string _ECRIS_appserver;
        private string _ECRIS_dbserver;
        private string _ECRIS_replserver;

        /// <summary>
        /// The instance holds these objects and not only their ids, so serializing an institution
        /// also serializes the referenced N_Judet and N_Localitate. This works because both of
        /// those classes also carry [Serializable].
        /// </summary>
        private N_Judet _n_judet;
        private N_Localitate _n_localitate;

        /// <summary>
        /// Each override reads and writes the matching protected field from the base, so these
        /// seven properties add no behaviour beyond plain storage.
        /// </summary>
        public override int Id
        {
            get { return _id; }
            set { _id = value; }
        }

        public override string Nume
        {
            get { return _nume; }
            set { _nume = value; }
        }

        public override byte Activ
        {
            get { return _activ; }
            set { _activ = value; }
        }

        public override int? Filtru1
        {
            get { return _filtru1; }
            set { _filtru1 = value; }
        }

        public override int? Filtru2
        {
            get { return _filtru2; }
            set { _filtru2 = value; }
        }

        public override int? Filtru3
        {
            get { return _filtru3; }
            set { _filtru3 = value; }
        }

        public override string Filtru4
        {
            get { return _filtru4; }
            set { _filtru4 = value; }
        }

        public int? Id_parinte
        {
            get { return _id_parinte; }
            set { _id_parinte = value; }
        }

        public int? Id_partener
        {
            get { return _id_partener; }
            set { _id_partener = value; }
        }

        public string Adresa
        {
            get { return _adresa; }
            set { _adresa = value; }
        }

        public int? Id_judet
        {
            get { return _id_judet; }
            set { _id_judet = value; }
        }

        public int? Id_localitate
        {
            get { return _id_localitate; }
            set { _id_localitate = value; }
        }

        public int? Id_tipinstitutie
        {
            get { return _id_tipinstitutie; }
            set { _id_tipinstitutie = value; }
        }

        public int? Id_tipentitatejudiciara
        {
            get { return _id_tipentitatejudiciara; }
            set { _id_tipentitatejudiciara = value; }
        }

        public int? Id_tipierarhiejudiciara
        {
            get { return _id_tipierarhiejudiciara; }
            set { _id_tipierarhiejudiciara = value; }
        }

        public string ECRIS_appserver
        {
            get { return _ECRIS_appserver; }
            set { _ECRIS_appserver = value; }
        }

        public string ECRIS_dbserver
        {
            get { return _ECRIS_dbserver; }
            set { _ECRIS_dbserver = value; }
        }

        public string ECRIS_replserver
        {
            get { return _ECRIS_replserver; }
            set { _ECRIS_replserver = value; }
        }

        public N_Judet N_judet
        {
            get { return _n_judet; }
            set { _n_judet = value; }
        }

        /// <summary>
        /// The N_Localitate held here can carry its own N_Judet, which is separate from N_judet on
        /// this instance, and nothing checks that the two agree.
        /// </summary>
        public N_Localitate N_localitate
        {
            get { return _n_localitate; }
            set { _n_localitate = value; }
        }
    }
}
