/*
 * Holds a document type as a long Id and a Nume string, with no behaviour beyond field access.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class DocumentType
    {
        #region Constructor
        public DocumentType() { }
        #endregion

        #region Properties
        /// <summary>
        /// Id is a long here but Document.Id_tipdocument is an int, so copying values above
        /// int.MaxValue across overflows.
        /// </summary>
        private long _id;

        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }

        private string _nume;

        public string Nume
        {
            get { return _nume; }
            set { _nume = value; }
        }
        #endregion

        

    }
}
