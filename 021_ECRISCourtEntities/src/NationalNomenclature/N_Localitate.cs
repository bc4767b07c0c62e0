/*
 * A serializable nomenclature entry that adds a nullable Id_judet and an N_Judet reference to the
 * seven shared properties. All of them are plain accessors over fields.
 */
using System;

namespace ECRIS.Court.Entities.NationalNomenclature
{
    [Serializable]
    public class N_Localitate : BaseNationalNomenclature
    {
        /// <summary>
        /// Id_judet and the N_Judet object are set independently. Either can be null while the
        /// other is filled, and nothing keeps them in step.
        /// </summary>
        private int? _id_judet;
        private N_Judet _n_Judet;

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

        public int? Id_judet
        {
            get { return _id_judet; }
            set { _id_judet = value; }
        }

        /// <summary>
        /// This property has the same name as its type, N_Judet, which C# allows.
        /// </summary>
        public N_Judet N_Judet
        {
            get { return _n_Judet; }
            set { _n_Judet = value; }
        }
    }
}
