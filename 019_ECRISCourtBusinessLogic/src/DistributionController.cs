/*
 * Forwards dossier distribution calls to the SqlClientDistribution data class and returns its
 * results. Each public method creates a fresh data client and passes its arguments through. Only
 * GetPostponeDetails does work of its own: it reads one row and turns it into display strings and
 * an urgency flag. No state is kept between calls, so the methods need no particular call order.
 */
using System;
using ECRIS.Court.DAL;
using ECRIS.Court.Entities;
using System.Data.SqlClient;

namespace ECRIS.Court.BusinessLogic
{
    public class DistributionController
    {
        /// <summary>
        /// The id_tiptermen value that GetPostponeDetails treats as urgent. Any other value gives
        /// isUrgent false.
        /// </summary>
        private const int URGENT_TIPTERMEN_ID = 1;

        /// <summary>
        /// Only the first row of the reader is read. With no row, every out string is set to empty
        /// and isUrgent to false, so the out parameters are assigned on both paths, as the compiler
        /// requires.
        /// </summary>
        public void GetPostponeDetails(long dosarID, long sedintaID, out string numarNational, out string panelDate, out string panelTime, out string panelName, out bool isUrgent)
        {
            try
            {
                SqlClientDistribution sqlClientDistribution = new SqlClientDistribution();
                // The using block disposes the reader after the values are copied out, and also
                // when a conversion throws part way through.
                using (SqlDataReader dr = sqlClientDistribution.GetPostponeDetails(dosarID, sedintaID))
                {

                if (dr.Read())
                {
                    numarNational = dr["numar_national"].ToString();
                    // This gives two-digit day and month and a four-digit year. The slash is
                    // replaced by the current culture's date separator. A null data column makes
                    // Convert.ToDateTime throw.
                    panelDate = Convert.ToDateTime(dr["data"]).ToString("dd/MM/yyyy");
                    panelTime = dr["ora"].ToString();
                    panelName = dr["Nume"].ToString();

                    // A null id_tiptermen makes Convert.ToInt32 throw instead of counting as not
                    // urgent.
                    isUrgent = Convert.ToInt32(dr["id_tiptermen"]) == URGENT_TIPTERMEN_ID ? true : false;
                }
                else
                {
                    numarNational = string.Empty;
                    panelDate = string.Empty;
                    panelTime = string.Empty;
                    panelName = string.Empty;
                    isUrgent = false;
                } 
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// The return value and all five out values come unchanged from the data layer call below.
        /// This method adds no checks of its own.
        /// </summary>
        public int AutomaticDistribution(int departamentID, int personalID, bool initialize, out int counter, out Nullable<long> problematicDossierID, out Nullable<long> suggestedSedintaID, out Nullable<int> currentSedintaComplx, out Nullable<int> maxCompletComplx, out Nullable<float> problematicDossierComplx)
        {
            try
            {
                SqlClientDistribution sqlClientDistribution = new SqlClientDistribution();

                return sqlClientDistribution.AutomaticDistribution(departamentID, personalID, initialize, out counter, out problematicDossierID, out suggestedSedintaID,out currentSedintaComplx,out maxCompletComplx, out problematicDossierComplx);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Passes the dossier, session, department and staff ids straight through and returns the
        /// data layer's integer result.
        /// </summary>
        public int DistributeDossier(long dosarID, long sedintaID, int departamentID, int personalID)
        {
            try
            {
                SqlClientDistribution sqlClientDistribution = new SqlClientDistribution();

                return sqlClientDistribution.DistributeDossier(dosarID, sedintaID, departamentID, personalID);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Forwards the dossier id and day count unchanged; numberOfDays is not range-checked here.
        /// </summary>
        public int PostponeDistribution(long dosarID, int numberOfDays)
        {
            try
            {
                SqlClientDistribution sqlClientDistribution = new SqlClientDistribution();

                return sqlClientDistribution.PostponeDistribution(dosarID, numberOfDays);
            }
            catch (Exception)
            {
                throw;
            }
        }


    }
}
