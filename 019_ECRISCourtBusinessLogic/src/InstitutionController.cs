/*
 * Exposes institution lookups by creating a new SqlClientInstitution per call and returning its
 * result directly. The catch blocks rethrow with a bare throw, which keeps the original stack
 * trace.
 */
using System;
using System.Data;
using ECRIS.Court.Entities;
using ECRIS.Court.DAL;

namespace ECRIS.Court.BusinessLogic
{
    public class InstitutionController
    {
        #region Public methods

        public DataSet GetAll()
        {
            try
            {
                SqlClientInstitution sqlClient = new SqlClientInstitution();

                // GetAll and GetById use the same client method and differ only in passing null
                // instead of an id.
                return sqlClient.Get(null);
            }
            catch (Exception)
            {

                throw;
            }
        }

        public DataSet GetById(int id)
        {
            try
            {
                SqlClientInstitution sqlClient = new SqlClientInstitution();

                return sqlClient.Get(id);
            }
            catch (Exception)
            {

                throw;
            }
        }

        public int GetTipEntitateJudiciara(int id)
        {
            try
            {
                SqlClientInstitution sqlClient = new SqlClientInstitution();

                // Returns the integer the client reports for the institution id, with no mapping
                // or checks at this level.
                return sqlClient.GetTipEntitateJudiciara(id);
            }
            catch (Exception)
            {

                throw;
            }
        }

        #endregion
    }
}
