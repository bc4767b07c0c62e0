/*
 * A serializable record of one ExcludedDay with its Reason and CreationDate, keyed by an int id.
 */
using System;

namespace ECRIS.Court.Entities
{
    [Serializable]
    public class ExcludedDistributionDays
    {
        private int _id;
        private DateTime _ExcludedDay;
        private string _Reason;
        private DateTime _CreationDate;

        public ExcludedDistributionDays()
        {
        }

        /// <summary>
        /// Stores the four arguments unchanged. ExcludedDay keeps whatever time of day it carries,
        /// because nothing here trims it to the date.
        /// </summary>
        public ExcludedDistributionDays(int id, DateTime excludedDay, string reason, DateTime creationDate)
        {
            _id = id;
            _ExcludedDay = excludedDay;
            _Reason = reason;
            _CreationDate = creationDate;
        }

        /// <summary>
        /// This property is named id in lower case, unlike the other properties in these files, so
        /// any code that refers to it by name must use that spelling.
        /// </summary>
        public int id
        {
            get { return _id; }
            set { _id = value; }
        }

        public DateTime ExcludedDay
        {
            get { return _ExcludedDay; }
            set { _ExcludedDay = value; }
        }

        public string Reason
        {
            get { return _Reason; }
            set { _Reason = value; }
        }

        public DateTime CreationDate
        {
            get { return _CreationDate; }
            set { _CreationDate = value; }
        }
    }
}
