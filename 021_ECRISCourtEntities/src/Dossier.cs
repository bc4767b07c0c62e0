using System;

namespace ECRIS.Court.Entities
{
    /// <summary>
    /// Serializable data record for one case file; it holds values only and enforces no rule
    /// between its fields, so callers must keep related fields consistent.
    /// </summary>
    [Serializable]
    public class Dossier
    {
        /// <summary>
        /// A long key, unlike the int keys used for departments and type lists, so copying it into
        /// an int can overflow.
        /// </summary>
        private long _id_dosar;
        /// <summary>
        /// Nullable, so a case can exist before it has a number; Numar_chr carries the form that
        /// may include suffixes.
        /// </summary>
        private int? _numar;
        private string _numar_chr;
        private DateTime? _data;
        private DateTime? _data_initiala;
        /// <summary>
        /// Non-nullable ints default to 0 when unset, so a value of 0 here cannot be told apart
        /// from "not assigned".
        /// </summary>
        private int _id_departament;
        private int _id_tipstadiuprocesual;
        private int? _id_tipdecizie_finala;
        private DateTime? _data_solutionare;
        private string _numar_national;
        private int _id_tipcategoriecaz;
        /// <summary>
        /// Plain bools default to false, so a freshly built Dossier is not confidential, not
        /// automatic and not visible until set.
        /// </summary>
        private bool _confidential;
        private string _obiect;
        private int? _id_tipobiectdosar;
        private string _obiectdosar;
        private DateTime? _data_inregistrarii;
        private int? _id_tiptermen;
        private int? _complexitate;
        private bool _automat;
        private string _lista_complete_incompatibile;
        private DateTime? _data_repartizare;
        private string _motiv_repartizare;
        private string _minori_arestati;
        private int? _judecator_responsabil;
        private bool _acte_prealabile_finalizate;
        private bool _procedura_filtru_finalizate;
        private bool _camera_preliminara_finalizate;
        /// <summary>
        /// Nullable bool: null means the flag was never answered, which differs from an explicit
        /// false.
        /// </summary>
        private bool? _obiectdosarart13cp;
        /// <summary>
        /// Int16 counts hold at most 32767; larger values cannot be stored here.
        /// </summary>
        private Int16? _NumberOfComponents;
        private Int16? _NumberOfParties;
        private int? _id_tipstadiuprocesual2;
        /// <summary>
        /// Defaults to false, so a new instance is hidden until this is set to true.
        /// </summary>
        private bool _DossierIsVisible;
        private bool _CrimeObjects;
        private string _CrimeObjectsText;
        private DateTime? _ArchivingDate;
        private int? _creator;
        private bool _StatisticalComplete;
        private bool? _family_violence;
        private string _texte_lege;
        private string _continut_sesizare;
        private string _cuvinte_cheie;
        /// <summary>
        /// Stored as a single string rather than a list, unlike Id_departament, which holds one
        /// int.
        /// </summary>
        private string _id_departamente;
        private bool? _rejudecare_ncpp;
        private string _alte_persoane_alertabile;

        public long Id_dosar
        {
            get { return _id_dosar; }
            set { _id_dosar = value; }
        }
        /// <summary>
        /// Numarul dosarului in instanta datorata procesarii automate
        /// </summary>
        public int? Numar
        {
            get { return _numar; }
            set { _numar = value; }
        }
        /// <summary>
        /// Numarul dosarului in instanta care poate sa includa si sufixe
        /// </summary>
        public string Numar_chr
        {
            get { return _numar_chr; }
            set { _numar_chr = value; }
        }
        /// <summary>
        /// Data inregistrarii in instanta
        /// </summary>
        public DateTime? Data
        {
            get { return _data; }
            set { _data = value; }
        }
        /// <summary>
        /// Data inregistrarii initiale in instanta
        /// </summary>
        public DateTime? DataInitiala
        {
            get { return _data_initiala; }
            set { _data_initiala = value; }
        }
        /// <summary>
        /// Judecatorul responsabil
        /// </summary>
        public int? JudecatorResponsabil
        {
            get { return _judecator_responsabil; }
            set { _judecator_responsabil = value; }
        }
        /// <summary>
        /// Flag pentru bifarea operatiunii de transmitere a actelor probatorii pana la acea data
        /// </summary>
        public bool ActePrealabileFinalizate
        {
            get { return _acte_prealabile_finalizate; }
            set { _acte_prealabile_finalizate = value; }
        }
        /// <summary>
        /// Flag pentru bifarea operatiunii de trimitere a dosarului pentru procedura filtru
        /// </summary>
        public bool ProceduraFiltruFinalizate
        {
            get { return _procedura_filtru_finalizate; }
            set { _procedura_filtru_finalizate = value; }
        }
        /// <summary>
        /// Flag pentru bifarea operatiunii de trimitere a dosarului pentru procedura camerei preliminare
        /// </summary>
        public bool CameraPreliminaraFinalizate
        {
            get { return _camera_preliminara_finalizate; }
            set { _camera_preliminara_finalizate = value; }
        }
        /// <summary>
        /// Departamentul in care s-a inregistrat dosarul in instanta
        /// </summary>
        public int Id_departament
        {
            get { return _id_departament; }
            set { _id_departament = value; }
        }
        /// <summary>
        /// Stadiul procesual in care se gaseste dosarul la data inregistrarii in instanta
        /// </summary>
        public int Id_tipstadiuprocesual
        {
            get { return _id_tipstadiuprocesual; }
            set { _id_tipstadiuprocesual = value; }
        }
        /// <summary>
        /// Decizia finala daca dosarul in instanta a fost solutionat
        /// </summary>
        public int? Id_tipdecizie_finala
        {
            get { return _id_tipdecizie_finala; }
            set { _id_tipdecizie_finala = value; }
        }
        /// <summary>
        /// Data la care dosarul a fost solutionat
        /// </summary>
        public DateTime? Data_solutionare
        {
            get { return _data_solutionare; }
            set { _data_solutionare = value; }
        }
        /// <summary>
        /// Numarul national unic al dosarului
        /// </summary>
        public string Numar_national
        {
            get { return _numar_national; }
            set { _numar_national = value; }
        }
        /// <summary>
        /// Magistratura din care face parte dosarul
        /// </summary>
        public int Id_tipcategoriecaz
        {
            get { return _id_tipcategoriecaz; }
            set { _id_tipcategoriecaz = value; }
        }
        /// <summary>
        /// Confidentialitatea dosarului
        /// </summary>
        public bool Confidential
        {
            get { return _confidential; }
            set { _confidential = value; }
        }
        public string Obiect
        {
            get { return _obiect; }
            set { _obiect = value; }
        }
        public int? Id_tipobiectdosar
        {
            get { return _id_tipobiectdosar; }
            set { _id_tipobiectdosar = value; }
        }
        public string Obiectdosar
        {
            get { return _obiectdosar; }
            set { _obiectdosar = value; }
        }
        /// <summary>
        /// Data inregistrarii in sistemul national
        /// </summary>
        public DateTime? Data_inregistrarii
        {
            get { return _data_inregistrarii; }
            set { _data_inregistrarii = value; }
        }
        public int? Id_tiptermen
        {
            get { return _id_tiptermen; }
            set { _id_tiptermen = value; }
        }
        public int? Complexitate
        {
            get { return _complexitate; }
            set { _complexitate = value; }
        }
        public bool Automat
        {
            get { return _automat; }
            set { _automat = value; }
        }
        public string Lista_complete_incompatibile
        {
            get { return _lista_complete_incompatibile; }
            set { _lista_complete_incompatibile = value; }
        }
        /// <summary>
        /// Data repartizarii in completul de judecata
        /// </summary>
        public DateTime? Data_repartizare
        {
            get { return _data_repartizare; }
            set { _data_repartizare = value; }
        }
        /// <summary>
        /// Mesajul primit in aplicatie la repartizare
        /// </summary>
        public string Motiv_repartizare
        {
            get { return _motiv_repartizare; }
            set { _motiv_repartizare = value; }
        }
        /// <summary>
        /// Flag care se foloseste la declinari pentru a informa institutia ca in dosar sunt minori arestati
        /// </summary>
        public string Minori_arestati
        {
            get { return _minori_arestati; }
            set { _minori_arestati = value; }
        }
        /// <summary>
        /// Flag care indica daca obiectele de la dosar sunt enumerate in art.13.C.p.
        /// </summary>
        public bool? Obiectdosarart13cp
        {
            get { return _obiectdosarart13cp; }
            set { _obiectdosarart13cp = value; }
        }
        public Int16? NumberOfParties
        {
            get { return _NumberOfParties; }
            set { _NumberOfParties = value; }
        }
        public Int16? NumberOfComponents
        {
            get { return _NumberOfComponents; }
            set { _NumberOfComponents = value; }
        }
        public int? Id_tipstadiuprocesual2
        {
            get { return _id_tipstadiuprocesual2; }
            set { _id_tipstadiuprocesual2 = value; }
        }
        /// <summary>
        /// Se va utiliza la arhivarea dosarului pentru a ascunde aplicativ dosarul
        /// </summary>
        public bool DossierIsVisible
        {
            get { return _DossierIsVisible; }
            set { _DossierIsVisible = value; }
        }
        /// <summary>
        /// Continut standard pentru dosarele de instrumentare
        /// </summary>
        public bool CrimeObjects
        {
            get { return _CrimeObjects; }
            set { _CrimeObjects = value; }
        }
        public string CrimeObjectsText
        {
            get { return _CrimeObjectsText; }
            set { _CrimeObjectsText = value; }
        }
        public string Texte_lege
        {
            get { return _texte_lege; }
            set { _texte_lege = value; }
        }
        public string Continut_sesizare
        {
            get { return _continut_sesizare; }
            set { _continut_sesizare = value; }
        }
        public string Cuvinte_cheie
        {
            get { return _cuvinte_cheie; }
            set { _cuvinte_cheie = value; }
        }
        public string Id_departamente
        {
            get { return _id_departamente; }
            set { _id_departamente = value; }
        }
        public DateTime? ArchivingDate
        {
            get { return _ArchivingDate; }
            set { _ArchivingDate = value; }
        }
        public int? Creator
        {
            get { return _creator; }
            set { _creator = value; }
        }
        /// <summary>
        /// Dosar cu date statistice complete (dpdv al instantei)
        /// </summary>
        public bool StatisticalComplete
        {
            get { return _StatisticalComplete; }
            set { _StatisticalComplete = value; }
        }
        /// <summary>
        /// Expression-bodied accessors behave exactly like the block-bodied ones above; both styles
        /// only read and write the backing field.
        /// </summary>
        public bool? Family_violence { get => _family_violence; set => _family_violence = value; }
        public bool? Rejudecare_ncpp { get => _rejudecare_ncpp; set => _rejudecare_ncpp = value; }
        public string AltePersoaneAlertabile { get => _alte_persoane_alertabile; set => _alte_persoane_alertabile = value; }
    }
}
