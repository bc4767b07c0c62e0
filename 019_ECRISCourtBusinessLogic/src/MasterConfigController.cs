/*
 * Caches configuration parameter rows in a static DataSet and answers lookups by name from memory
 * instead of querying each time. The static constructor installs an empty DataSet, and Initialize
 * replaces it with the client's GetParameters result. Initialize must run first: the empty DataSet
 * has no table, so GetParameters throws on Tables[0] until then. Because the cache is static, all
 * instances see the same data, and it changes only when Initialize is called again.
 */
using System;
using System.Data;
using ECRIS.Court.Entities;
using ECRIS.Court.DAL;


namespace ECRIS.Court.BusinessLogic
{
    public class MasterConfigController
    {
        private static DataSet dset;

        static MasterConfigController()
        {
            dset = new DataSet();
        }

        public static void Initialize()
        {
            SqlClientMasterConfig mclient = new SqlClientMasterConfig();
            // The whole cache is replaced by one assignment, so readers see either the old DataSet
            // or the new one.
            dset = mclient.GetParameters();
        }
        public MasterConfig GetParameters(string nume_parametru)
        {
            try
            {
                SqlClientMasterConfig mcclient = new SqlClientMasterConfig();
                MasterConfig mconfobj = new MasterConfig();
                mconfobj.Valoare_int = null;
                mconfobj.Valoare_data = null;
                // The loop does not stop at a match, so with duplicate names the last matching row
                // wins. The comparison is case-sensitive. With no match, the returned object has
                // null Valoare_int and Valoare_data and its other properties at their defaults.
                for (int i = 0; i < dset.Tables[0].Rows.Count; i++)
                {
                    if (dset.Tables[0].Rows[i]["nume_parametru"].ToString().Equals(nume_parametru))
                    {
                        mconfobj = CreateMasterConfigFromRow(dset.Tables[0].Rows[i]);
                    }
                }
                return mconfobj;
            }
            catch (Exception)
            {
                throw;
            }
        }
        private MasterConfig CreateMasterConfigFromRow(DataRow drow)
        {
            MasterConfig mconfobj = new MasterConfig();
            mconfobj.Nume_parametru = drow["nume_parametru"].ToString();
            mconfobj.Valoare_str = drow["valoare_str"].ToString();
            // DBNull in the int and date columns becomes null, while the string columns read
            // through ToString turn DBNull into empty strings.
            mconfobj.Valoare_int = (drow.IsNull("valoare_int") ? (int?)null : Convert.ToInt32(drow["valoare_int"]));
            mconfobj.Valoare_data = (drow.IsNull("valoare_data") ? (DateTime?)null : Convert.ToDateTime(drow["valoare_data"]));
            mconfobj.Descriere = drow["descriere"].ToString();
            mconfobj.Tip_valoare = drow["tip_valoare"].ToString();
            return mconfobj;
        }
    }
}
