/*
 * Reads user records through SqlClientUserInfo and returns either the raw DataSet or UserInfo
 * entities built by CreateUserInfoFromRow. The list methods call Get(null) and the single lookups
 * call Get(userId). Each method opens its own DAL client and rethrows errors unchanged.
 */
using System;
using System.Collections.Generic;
using System.Data;

using ECRIS.Court.DAL;
using ECRIS.Court.Entities;

namespace ECRIS.Court.BusinessLogic
{
    public class UserInfoController
    {
        public DataSet GetUsers()
        {
            try
            {
                SqlClientUserInfo sqlUserInfo = new SqlClientUserInfo();
                return sqlUserInfo.Get(null);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public DataSet GetById(int userId)
        {
            try
            {
                SqlClientUserInfo sqlUserInfo = new SqlClientUserInfo();
                return sqlUserInfo.Get(userId);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public UserInfo GetUserInfoById(int userId)
        {
            try
            {
                SqlClientUserInfo sqlUserInfo = new SqlClientUserInfo();
                DataSet ds = sqlUserInfo.Get(userId);

                // Only the first row is mapped; when there is no row the method returns null
                // rather than throwing.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    return CreateUserInfoFromRow(ds.Tables[0].Rows[0]);
                }

                return null;
            }
            catch (Exception)
            {
                throw;
            }
        }

        public List<UserInfo> GetUserList()
        {
            try
            {
                SqlClientUserInfo sqlUserInfo = new SqlClientUserInfo();
                List<UserInfo> l = new List<UserInfo>();
                DataSet ds = sqlUserInfo.Get(null);

                // Each row becomes one UserInfo in table order, and no rows give an empty list,
                // not null.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drow in ds.Tables[0].Rows)
                    {
                        UserInfo user = CreateUserInfoFromRow(drow);
                        l.Add(user);
                    }
                }

                return l;
            }
            catch (Exception)
            {
                throw;
            }
        }


        #region Private methods
        /// <summary>
        /// id_personal, id_departament, activ and id_functie go through Convert, which throws on
        /// DBNull, so those columns must be non-null. The text columns, including parola, turn
        /// DBNull into an empty string.
        /// </summary>
        private UserInfo CreateUserInfoFromRow(DataRow drow)
        {
            UserInfo user = new UserInfo();
            user.Id_personal = Convert.ToInt32(drow["id_personal"]);
            user.Nume = drow["nume"].ToString();
            user.Prenume = drow["prenume"].ToString();
            user.Id_departament = Convert.ToInt32(drow["id_departament"]);
            user.Utilizator = drow["utilizator"].ToString();
            user.Parola = drow["parola"].ToString();
            user.Camera = drow["camera"].ToString();
            user.Telefon = drow["telefon"].ToString();
            user.Activ = Convert.ToBoolean(drow["activ"]);
            user.Id_functie = Convert.ToInt32(drow["id_functie"]);

            return user;
        }
        #endregion
    }
}
