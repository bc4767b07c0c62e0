/*
 * A static facade over one SqlClientCompetence instance, created when the class is first used and
 * reused by every call. Each method forwards its arguments unchanged and returns the client's
 * result. SelectSQL exposes the client's static query text.
 */
using System.Web.Security;
using System.Data;
using ECRIS.Court.DAL.InfoKiosk;

namespace ECRIS.Court.BusinessLogic.InfoKiosk
{
    public static class CompetenceController
    {
        /// <summary>
        /// This is shared by all callers for the lifetime of the application domain, so any state
        /// the client keeps is shared too.
        /// </summary>
        private static SqlClientCompetence sqlClient = new SqlClientCompetence();

        public static string SelectSQL 
        {
            get { return SqlClientCompetence.SelectSQL; }  
        }

        #region Public methods

        public static DataSet GetCompetence(int id)
        {
            return sqlClient.GetCompetence(id);
        }

        public static DataSet GetCompetences()
        {
            return sqlClient.GetCompetences();
        }

        public static void SaveCompetence(int? id, string name, string description)
        {
            sqlClient.SaveCompetence(id, name, description);
        }

        public static void DeleteCompetence(int id)
        {
            sqlClient.DeleteCompetence(id);
        }

        #endregion
    }
}
