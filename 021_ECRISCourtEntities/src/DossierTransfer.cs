/*
 * A serializable record of one transfer of a dossier from Id_institutie to
 * Id_institutie_destination. It carries classifying ids, Id_personal, a status byte, a message,
 * start and end times and three option flags. Every property is a plain field accessor with no
 * checks. The class declares no constructor, so callers fill each instance through its setters.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class DossierTransfer
    {
        private long _id_dosar_transfer;
        private string _numar_national;

        /// <summary>
        /// The seven int ids default to zero, not null, so an id that was never set reads the same
        /// as a stored zero.
        /// </summary>
        private int _id_institutie;
        private int _id_institutie_destination;
        private int _id_departament;
        private int _id_tipcategoriecaz;
        private int _id_stadiuprocesual;
        private int _id_tipobiect;
        private int _id_personal;

        private bool _automat;
        /// <summary>
        /// Stare is a byte, so it holds values from 0 to 255. A new instance reads 0 until a value
        /// is set.
        /// </summary>
        private byte _stare;
        private string _mesaj;

        /// <summary>
        /// The start time is a non-nullable DateTime, so on an instance that was never filled it
        /// reads DateTime.MinValue. The end time below stays null until it is set.
        /// </summary>
        private DateTime _data_initiere_transfer;
        private DateTime? _data_finalizare_transfer;

        private bool _generateUniqueId;
        private bool _distributePerDepartment;
        /// <summary>
        /// Dossier.Rejudecare_ncpp is a bool?, but this flag is a plain bool. When the value is
        /// copied from a dossier, a null there has to become true or false here.
        /// </summary>
        private bool _rejudecare_ncpp;

        public long Id_dosar_transfer
        {
            get { return _id_dosar_transfer; }
            set { _id_dosar_transfer = value; }
        }

        public string Numar_national
        {
            get { return _numar_national; }
            set { _numar_national = value; }
        }

        public int Id_institutie
        {
            get { return _id_institutie; }
            set { _id_institutie = value; }
        }

        public int Id_institutie_destination
        {
            get { return _id_institutie_destination; }
            set { _id_institutie_destination = value; }
        }

        public int Id_departament
        {
            get { return _id_departament; }
            set { _id_departament = value; }
        }

        public int Id_tipcategoriecaz
        {
            get { return _id_tipcategoriecaz; }
            set { _id_tipcategoriecaz = value; }
        }

        public int Id_stadiuprocesual
        {
            get { return _id_stadiuprocesual; }
            set { _id_stadiuprocesual = value; }
        }

        public int Id_tipobiect
        {
            get { return _id_tipobiect; }
            set { _id_tipobiect = value; }
        }

        public int Id_personal
        {
            get { return _id_personal; }
            set { _id_personal = value; }
        }

        public bool Automat
        {
            get { return _automat; }
            set { _automat = value; }
        }

        public byte Stare
        {
            get { return _stare; }
            set { _stare = value; }
        }

        public string Mesaj
        {
            get { return _mesaj; }
            set { _mesaj = value; }
        }

        public DateTime Data_initiere_transfer
        {
            get { return _data_initiere_transfer; }
            set { _data_initiere_transfer = value; }
        }

        public DateTime? Data_finalizare_transfer
        {
            get { return _data_finalizare_transfer; }
            set { _data_finalizare_transfer = value; }
        }

        /// <summary>
        /// Daca este pdf, se doreste generarea unui identificator unic, folosind o functie la destinatie.
        /// </summary>
        public bool GenerateUniqueId
        {
            get { return _generateUniqueId; }
            set { _generateUniqueId = value; }
        }
        /// <summary>
        /// For pdf files, these should be distributed per department if equal
        /// </summary>
        public bool DistributePerDepartment
        {
            get { return _distributePerDepartment; }
            set { _distributePerDepartment = value; }
        }

        public bool RejudecareNcpp
        {
            get => _rejudecare_ncpp;
            set => _rejudecare_ncpp = value;
        }
    }
}
