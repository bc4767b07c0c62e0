/*
 * A static facade over one SqlClientMasterConfig instance, created when the class is first used
 * and shared by every call. Each method forwards its arguments unchanged, and SelectSQL returns
 * the client's static query text without running it.
 */
using System.Web.Security;
using System.Data;
using ECRIS.Court.DAL.InfoKiosk;

namespace ECRIS.Court.BusinessLogic.InfoKiosk
{
    public static class MasterConfigController
    {
        private static SqlClientMasterConfig sqlClient = new SqlClientMasterConfig();

        public static string SelectSQL
        {
            get { return SqlClientMasterConfig.SelectSQL; }
        }

        #region Public methods

        public static DataSet GetParameter(int id)
        {
            return sqlClient.GetParameter(id);
        }

        public static DataSet GetParameters()
        {
            return sqlClient.GetParameters();
        }

        public static void SaveParameter(int? id, string name, string title, string description)
        {
            // The nullable id is passed through untouched, so the client decides how a null id is
            // handled.
            sqlClient.SaveParameter(id, name, title, description);
        }

        public static void DeleteParameter(int id)
        {
            sqlClient.DeleteParameter(id);
        }

        #endregion
    }
}
