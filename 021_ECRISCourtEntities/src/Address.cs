/*
 * Holds one address record as serializable data with no checks. The outer Address carries its own
 * key, the link ids Id_parte, Id_participant and Id_judet, two nullable flags and a free-text
 * Adresa. The nested AddressDetalii carries a second, itemised set of address parts. The
 * constructor creates an empty AddressDetalii, so callers can set detail fields straight away.
 * Every getter returns exactly what its setter last stored; nothing is derived or checked.
 */
using System;

namespace ECRIS.Court.Entities
{
    /// <summary>
    /// Binary serialization copies the private fields by their names, so renaming a field changes
    /// the serialized form even if the property name stays the same.
    /// </summary>
    [Serializable]
    public class Address
    {


        private long id_adresa;

        public long Id_adresa
        {
            get { return id_adresa; }
            set { id_adresa = value; }
        }
        /// <summary>
        /// A Nullable&lt;bool&gt; has three states, so null (never set) is kept apart from an
        /// explicit false; callers must handle HasValue before reading Value.
        /// </summary>
        private Nullable<bool> este_domiciliu;

        public Nullable<bool> Este_domiciliu
        {
            get { return este_domiciliu; }
            set { este_domiciliu = value; }
        }
        private string adresa;

        public string Adresa
        {
            get { return adresa; }
            set { adresa = value; }
        }
        /// <summary>
        /// Id_parte and Id_participant are independent nullable links; nothing here stops both
        /// being set, or both being null.
        /// </summary>
        private Nullable<long> id_parte;

        public Nullable<long> Id_parte
        {
            get { return id_parte; }
            set { id_parte = value; }
        }
        private Nullable<int> id_judet;

        public Nullable<int> Id_judet
        {
            get { return id_judet; }
            set { id_judet = value; }
        }

        private Nullable<bool> se_emit_citatii;

        public Nullable<bool> Se_emit_citatii
        {
            get { return se_emit_citatii; }
            set { se_emit_citatii = value; }
        }

        private Nullable<long> id_participant;

        public Nullable<long> Id_participant
        {
            get { return id_participant; }
            set { id_participant = value; }
        }

        private AddressDetalii _adresaDetalii;

        public AddressDetalii AdresaDetalii
        {
            get { return _adresaDetalii; }
            set { _adresaDetalii = value; }
        }

        // constructor
        public Address()
        {
            // Right after construction AdresaDetalii is never null, but the public setter still
            // accepts null, so code reading AdresaDetalii.Strada after a caller replaced the
            // object must check it first.
            AdresaDetalii = new AddressDetalii();
        }


        /// <summary>
        /// The outer class holds a field of this type, so this nested class must also be
        /// [Serializable] for binary serialization of Address to succeed.
        /// </summary>
        [Serializable]
        public class AddressDetalii
        {

            /// <summary>
            /// This _id_adresa is a separate field from the outer Address.id_adresa; nothing copies
            /// one into the other, so both must be set when they are meant to match.
            /// </summary>
            private long _id_adresa;

            public long Id_adresa
            {
                get { return _id_adresa; }
                set { _id_adresa = value; }
            }

            private string _strada;

            public string Strada
            {
                get { return _strada; }
                set { _strada = value; }
            }

            private string _numar;

            public string Numar
            {
                get { return _numar; }
                set { _numar = value; }
            }

            private string _bloc;

            public string Bloc
            {
                get { return _bloc; }
                set { _bloc = value; }
            }

            private string _scara;

            public string Scara
            {
                get { return _scara; }
                set { _scara = value; }
            }

            private string _etaj;

            public string Etaj
            {
                get { return _etaj; }
                set { _etaj = value; }
            }

            private string _apartament;

            public string Apartament
            {
                get { return _apartament; }
                set { _apartament = value; }
            }


            private string _sector;

            public string Sector
            {
                get { return _sector; }
                set { _sector = value; }
            }

            private string _localitate;

            public string Localitate
            {
                get { return _localitate; }
                set { _localitate = value; }
            }

            /// <summary>
            /// Id_tara is a nullable int, while the other parts are strings that may be null or
            /// empty; no part is required.
            /// </summary>
            private Nullable<int> _id_tara;

            public Nullable<int> Id_tara
            {
                get { return _id_tara; }
                set { _id_tara = value; }
            }

            private string _cod_postal;

            public string Cod_postal
            {
                get { return _cod_postal; }
                set { _cod_postal = value; }
            }

            private Nullable<int> _tip_adresa;

            public Nullable<int> Tip_adresa
            {
                get { return _tip_adresa; }
                set { _tip_adresa = value; }
            }

            /// <summary>
            /// Id_institutie_penitenciar and Nume_penitenciar are stored independently; setting the
            /// id does not look up or change the name.
            /// </summary>
            private Nullable<int>  _id_institutie_penitenciar;

            public Nullable<int> Id_institutie_penitenciar
            {
                get { return _id_institutie_penitenciar; }
                set { _id_institutie_penitenciar = value; }
            }

            private string _nume_penitenciar;

            public string Nume_penitenciar
            {
                get { return _nume_penitenciar; }
                set { _nume_penitenciar = value; }
            }
        }
        
    }
}
