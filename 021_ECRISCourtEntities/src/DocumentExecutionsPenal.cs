/*
 * Links one Id_execution to one Id_document under its own Id, as a serializable record with an
 * empty constructor and one that sets all three values.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class DocumentExecutionsPenal
    {
        #region Constructor
        /// <summary>
        /// Declaring the three-argument constructor removes the implicit default one, so this empty
        /// constructor is what keeps new DocumentExecutionsPenal() available; it leaves every id at
        /// 0.
        /// </summary>
        public DocumentExecutionsPenal() { }

        public DocumentExecutionsPenal(long id, long id_execution, long id_document)
        {
            this._id = id;
            this._id_execution = id_execution;
            this._id_document = id_document;
        }
        #endregion

        #region Properties

        private long _id;

        public long Id
        {
            get { return _id; }
            set { _id = value; }
        }
        private long _id_execution;

        public long Id_execution
        {
            get { return _id_execution; }
            set { _id_execution = value; }
        }
        private long _id_document;

        public long Id_document
        {
            get { return _id_document; }
            set { _id_document = value; }
        }
        #endregion
    }
}
