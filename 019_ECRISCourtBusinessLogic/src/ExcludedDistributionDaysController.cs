/*
 * Wraps a data-access client for excluded distribution day records. Each public method creates a
 * fresh SqlClientExcludedDistributionDays and forwards its arguments, so calls share no state.
 * GetByID reuses the filtered Get query with only an id and maps the first returned row into an
 * entity through the private row mapper. Insert, Update and Delete pass entity fields through and
 * return the client's integer result. Every catch block rethrows with a bare throw, so callers see
 * the data layer's exception with its original stack trace.
 */
using System;
using System.Data;
using ECRIS.Court.Entities;
using ECRIS.Court.DAL;

namespace ECRIS.Court.BusinessLogic
{
    public class ExcludedDistributionDaysController
    {
        #region Public methods

        /// <summary>
        /// Returns the client's DataSet for the three filter values unchanged, with no mapping to
        /// entities.
        /// </summary>
        public DataSet GetDataset(int? id, DateTime? excludedDay, string reason)
        {
            try
            {
                SqlClientExcludedDistributionDays excludedDaysClient = new SqlClientExcludedDistributionDays();

                return excludedDaysClient.Get(id, excludedDay, reason);
            }
            catch (Exception)
            {

                throw;
            }
        }

        public ExcludedDistributionDays GetByID(int id)
        {
            SqlClientExcludedDistributionDays excludedDaysClient = new SqlClientExcludedDistributionDays();
            DataSet dslocal;
            ExcludedDistributionDays obj = null;

            try
            {
                dslocal = excludedDaysClient.Get(id, null, null);

                // Only the first row is mapped. When the query returns no rows, obj stays null, so
                // callers must handle a null result for an unknown id.
                if (dslocal.Tables[0].Rows.Count > 0)
                {
                    obj = CreateExcludedDistributionDaysFromRow(dslocal.Tables[0].Rows[0]);
                }

                return obj;
            }
            catch (Exception)
            {

                throw;
            }
        }

        public int Insert(ExcludedDistributionDays excludedDistributionDay)
        {
            try
            {
                SqlClientExcludedDistributionDays excludedDaysClient = new SqlClientExcludedDistributionDays();

                // Only ExcludedDay and Reason are sent, so any id or CreationDate already set on
                // the entity is ignored here.
                return excludedDaysClient.Insert(excludedDistributionDay.ExcludedDay, excludedDistributionDay.Reason);
            }
            catch (Exception)
            {

                throw;
            }
        }

        public int Update(ExcludedDistributionDays excludedDistributionDay)
        {
            try
            {
                SqlClientExcludedDistributionDays excludedDaysClient = new SqlClientExcludedDistributionDays();

                // The row is located by id. ExcludedDay and Reason are the only values written,
                // and CreationDate is not sent.
                return excludedDaysClient.Update(excludedDistributionDay.id, excludedDistributionDay.ExcludedDay, excludedDistributionDay.Reason);
            }
            catch (Exception)
            {

                throw;
            }
        }

        public int Delete(ExcludedDistributionDays excludedDistributionDay)
        {
            try
            {
                SqlClientExcludedDistributionDays excludedDaysClient = new SqlClientExcludedDistributionDays();

                // Only the entity's id is used; its other fields do not affect the delete.
                return excludedDaysClient.Delete(excludedDistributionDay.id);
            }
            catch (Exception)
            {

                throw;
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Maps columns by name. Convert.ToInt32 and Convert.ToDateTime throw if id, ExcludedDay or
        /// CreationDate holds DBNull, while a DBNull Reason becomes an empty string through
        /// ToString.
        /// </summary>
        private ExcludedDistributionDays CreateExcludedDistributionDaysFromRow(DataRow drow)
        {
            return new ExcludedDistributionDays
            {
                id = Convert.ToInt32(drow["id"]),
                ExcludedDay = Convert.ToDateTime(drow["ExcludedDay"]),
                Reason = drow["Reason"].ToString(),
                CreationDate = Convert.ToDateTime(drow["CreationDate"])
            };
        }

        #endregion
    }
}
