/*
 * Keeps one DocumentReopeningHistory row for a document: who closed it and when, who reopened it
 * and when, the reason, and an IsReopening flag. It can be built empty or filled in one call
 * through the eight-argument constructor.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class DocumentReopeningHistory
    {
        #region Constructor
        /// <summary>
        /// Leaves the ids at 0, the nullable fields null and IsReopening false.
        /// </summary>
        public DocumentReopeningHistory() { }

        /// <summary>
        /// Copies each argument straight into its field with no checks, so reopening data may be
        /// missing when Is_Reopening is true, and the reopening date may come before the closing
        /// date.
        /// </summary>
        public DocumentReopeningHistory(long id, long id_Document, int? id_personal_Inchidere, DateTime? data_Inchidere, int? id_personal_ReDeschidere, DateTime? data_Redeschidere, string motiv_Redeschidere,bool Is_Reopening)
        {
            this._Id = id;
            this._Id_Document = id_Document;
            this._Id_personal_Inchidere = id_personal_Inchidere;
            this._Data_Inchidere = data_Inchidere;
            this._Id_personal_ReDeschidere = id_personal_ReDeschidere;
            this._Data_Redeschidere = data_Redeschidere;
            this._Motiv_Redeschidere = motiv_Redeschidere;
            this._IsReopening = Is_Reopening;
        }
        #endregion

        #region Properties

        private long _Id;

        public long Id
        {
            get { return _Id; }
            set { _Id = value; }
        }

        private long _Id_Document;

        public long Id_Document
        {
            get { return _Id_Document; }
            set { _Id_Document = value; }
        }
        /// <summary>
        /// The closing and reopening fields are all nullable, so a row may hold only one side of
        /// the history.
        /// </summary>
        private Nullable<int> _Id_personal_Inchidere;

        public Nullable<int> Id_personal_Inchidere
        {
            get { return _Id_personal_Inchidere; }
            set { _Id_personal_Inchidere = value; }
        }
        private Nullable<DateTime> _Data_Inchidere;

        public Nullable<DateTime> Data_Inchidere
        {
            get { return _Data_Inchidere; }
            set { _Data_Inchidere = value; }
        }
        private Nullable<int> _Id_personal_ReDeschidere;

        public Nullable<int> Id_personal_ReDeschidere
        {
            get { return _Id_personal_ReDeschidere; }
            set { _Id_personal_ReDeschidere = value; }
        }
        private Nullable<DateTime> _Data_Redeschidere;

        public Nullable<DateTime> Data_Redeschidere
        {
            get { return _Data_Redeschidere; }
            set { _Data_Redeschidere = value; }
        }
        private string _Motiv_Redeschidere;

        public string Motiv_Redeschidere
        {
            get { return _Motiv_Redeschidere; }
            set { _Motiv_Redeschidere = value; }
        }

        /// <summary>
        /// IsReopening is a plain bool, so a row built with the empty constructor reads as false.
        /// </summary>
        private bool _IsReopening;

        public bool IsReopening
        {
            get { return _IsReopening; }
            set { _IsReopening = value; }
        }
        



        #endregion
    }
}
