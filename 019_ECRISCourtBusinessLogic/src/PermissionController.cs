using System;
using System.Collections;
using System.Linq;
using System.Data;
using System.Web;
using ECRIS.Court.DAL;

namespace ECRIS.Court.BusinessLogic
{
    /// <summary>
    /// Summary description for PermissionController
    /// </summary>
    public class PermissionController
    {
        #region Local session variables
        //These contain the permission tables, cached in the local session.
        //HACK: Not thread safe!

        static private DataTable LocalInterfaces = new DataTable();
        /// <summary>
        /// These static fields are shared by every request in the application domain, so one user's
        /// LoadPermissions can overwrite them for another user.
        /// </summary>
        static private DataTable LocalPersonalCfg = new DataTable();
        static private DataTable LocalPersonalGroups = new DataTable();
        static private DataTable LocalGroupsInterfaces = new DataTable();
        static private DataTable LocalPersonalCustom = new DataTable();
        #endregion

        public PermissionController()
        {
        }
        //Stores the needed permissions in session
        static public void InitializePermissions(string personalID)
        {
            SqlClientPermission sqlPermission = new SqlClientPermission();
            DataSet dataset;
            dataset = sqlPermission.GetPermissionsTable(personalID);
            HttpContext.Current.Session["LocalPersonalCfg"] = dataset.Tables["local_personal_cfg"];
            HttpContext.Current.Session["LocalPersonalGroups"] = dataset.Tables["local_personal_groups"];
            HttpContext.Current.Session["LocalGroupsInterfaces"] = dataset.Tables["local_groups_interfaces"];
            HttpContext.Current.Session["LocalPersonalCustom"] = dataset.Tables["local_personal_custom"];

        }

        /// <summary>
        /// Fills the static interface table that CheckPermission searches. It must run once before
        /// any check, or every page is reported as unknown.
        /// </summary>
        static public void InitializeInterface()
        {
            SqlClientPermission sqlPermission = new SqlClientPermission();
            DataSet dataset;
            dataset = sqlPermission.GetInterfaceTable();
            LocalInterfaces = dataset.Tables["local_interfaces"];
        }

        //Retrieves needed permissions from session
        static public void LoadPermissions()
        {
            LocalPersonalCfg = (DataTable)HttpContext.Current.Session["LocalPersonalCfg"];
            LocalPersonalGroups = (DataTable)HttpContext.Current.Session["LocalPersonalGroups"];
            LocalGroupsInterfaces = (DataTable)HttpContext.Current.Session["LocalGroupsInterfaces"];
            LocalPersonalCustom = (DataTable)HttpContext.Current.Session["LocalPersonalCustom"];

        }

        //True if name occurs in list as a whole file name, not as part of a longer one.
        static private bool ContainsFileName(string list, string name)
        {
            if (name.Length == 0)
                return false;
            int index = list.IndexOf(name);
            while (index >= 0)
            {
                int end = index + name.Length;
                bool startOk = index == 0 || !(char.IsLetterOrDigit(list[index - 1]) || "._-".IndexOf(list[index - 1]) >= 0);
                bool endOk = end == list.Length || !(char.IsLetterOrDigit(list[end]) || "._-".IndexOf(list[end]) >= 0);
                if (startOk && endOk)
                    return true;
                index = list.IndexOf(name, index + 1);
            }
            return false;
        }

        /*Function checks off permission for current page, action, userID and given departamentID*/
        static public Hashtable CheckPermission(string currentPage, string action, string personalID, string departamentID)
        {
            int interfaceID = -1; 				//local ID - we need to find this from the interface table
            int personalCfgID = -1; 			//local ID - we need to find this from the personal cfg table
            Boolean admin = false;				//does the user have admin privileges?
            Hashtable returnValues = new Hashtable();

        //First, let's see the interface id for the current page.

            foreach (DataRow row in LocalInterfaces.Rows)
            {
                //search for current page in the current interface (fisiere_asoc from the permisiuni_interface)
                if (ContainsFileName(row["fisiere_asoc"].ToString().ToLower(), currentPage.ToLower()) && (!(Boolean)row["admin"]))
                {
                    //skip this interface if it's an administrator interface, administrators permissions are ignored.
                    //found it, so save the ID and leave the loop
                    interfaceID = (int)row["id"];
                    break;
                }
            }
            if (interfaceID == -1)
            {
                //didn't find the interface. Deny access.
                returnValues["RetVal"] = (int)PermissionErrors.UnknownInterface;
                returnValues["UserIsAuthorised"] = 0;
                returnValues["InterfaceID"] = interfaceID;
                return returnValues;
            }


            // These tables are read from the session rather than from the static copies, so
            // LoadPermissions has no effect here. A missing session entry throws when it is
            // enumerated.
            DataTable personalCfg = (DataTable)HttpContext.Current.Session["LocalPersonalCfg"];
            DataTable personalGroups = (DataTable)HttpContext.Current.Session["LocalPersonalGroups"];
            DataTable groupsInterfacesTable = (DataTable)HttpContext.Current.Session["LocalGroupsInterfaces"];
            DataTable personalCustom = (DataTable)HttpContext.Current.Session["LocalPersonalCustom"];


        //Now, let's check and see if the user has the permissions toward that page.
            foreach (DataRow row in personalCfg.Rows)
            {
                // The ids are compared as strings, so the values passed in must be formatted
                // exactly as the database values, without padding.
                if ((row["id_personal"].ToString().Equals(personalID))
                    && (row["id_departament"].ToString().Equals(departamentID)))
                {
                    //found it, so save the ID and the model and leave the loop
                    personalCfgID = (int)row["id"];
                    // A model value of false means group permissions and true means custom
                    // permissions, which is the reverse of what the variable name says.
                    admin = (Boolean)row["model"];
                    break;
                }

            }
            // A missing user configuration is reported as DBError, not UserHasNoAccess.
            if (personalCfgID == -1)
            {
                //didn't find the configuration associated with the user. Deny access.
                returnValues["RetVal"] = (int)PermissionErrors.DBError;
                returnValues["UserIsAuthorised"] = 0;
                returnValues["InterfaceID"] = interfaceID;
                return returnValues;
            }


            if (!admin)//this guy has a model setup. Else, he has custom permissions.
            {
                Boolean atLeastOneResult = false;	//for normal perms, if at least one query matches, we stop.


                //personalGroups is a list of the groups that the user belongs to.
                //First, check every group, and stop if we have at least a result.
                foreach (DataRow personalConfiguration in personalGroups.Rows)
                {
                    if (((int)(personalConfiguration["id_personal_cfg"]) == personalCfgID) && (!atLeastOneResult))
                    {

                        //check all the groups in the groups-interface table to see if the user has access right now.
                        foreach (DataRow groupsInterfaces in groupsInterfacesTable.Rows)
                        {
                            // The action is matched as a substring of the permissions text, so a
                            // one-letter action matches any permissions string that contains that
                            // letter.
                            if ((groupsInterfaces["id_grup"].ToString().Equals(personalConfiguration["id_grup"].ToString()))
                                && ((int)(groupsInterfaces["id_interface"]) == interfaceID)
                                && (groupsInterfaces["permisiuni"].ToString().IndexOf(action) >= 0))
                            {
                                //result found
                                atLeastOneResult = true;
                                break;
                            }
                        }

                    }
                }

                if (atLeastOneResult)
                {
                    //permission granted
                    returnValues["RetVal"] = (int)PermissionErrors.UserHasAccess;
                    returnValues["UserIsAuthorised"] = 1;
                    returnValues["InterfaceID"] = interfaceID;
                    return returnValues;
                }
                else
                {
                    //permission denied
                    returnValues["RetVal"] = (int)PermissionErrors.UserHasNoAccess;
                    returnValues["UserIsAuthorised"] = 0;
                    returnValues["InterfaceID"] = interfaceID;
                    return returnValues;
                }

            }
            else
            {
                //user has custom permissions, so iterate through all the custom permissions for the user, until one match is found.
                foreach (DataRow personalConfiguration in personalCustom.Rows)
                {
                    if (((int)personalConfiguration["id_personal_cfg"] == personalCfgID)
                        && ((int)personalConfiguration["id_interface"] == interfaceID)
                        && (personalConfiguration["permisiuni"].ToString().IndexOf(action) >= 0))
                    {
                        //granted
                        returnValues["RetVal"] = (int)PermissionErrors.UserHasAccess;
                        returnValues["UserIsAuthorised"] = 1;
                        returnValues["InterfaceID"] = interfaceID;
                        return returnValues;
                    }
                }

                //denied
                returnValues["RetVal"] = 200;
                returnValues["UserIsAuthorised"] = 0;
                returnValues["InterfaceID"] = interfaceID;
                return returnValues;
            }
        }
    }
}
