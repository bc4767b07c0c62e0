/*
 * Turns SqlClientDepartment query results into Department entities or hands back the raw DataSet.
 * GetById, GetAll and GetByUserId return the DataSet as it comes. GetDepartmentObjectById and
 * GetDepartmentList convert rows of the first table through CreateDepartmentFromRow, the one place
 * that maps column names to entity properties. Each call creates its own SqlClientDepartment, so
 * no state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Data;

using ECRIS.Court.DAL;
using ECRIS.Court.Entities;
using log4net;

namespace ECRIS.Court.BusinessLogic
{
    public class DepartmentController
    {

        /// <summary>
        /// Every column read here must exist in the row. Convert.ToInt32, ToBoolean and ToSingle
        /// throw on DBNull, while Convert.ToString turns DBNull into an empty string. So a null
        /// nume gives "", but a null citatie_cu_amenda throws.
        /// </summary>
        private Department CreateDepartmentFromRow(DataRow drow)
        {
            Department objDepartment = new Department();
            objDepartment.Id_departament = Convert.ToInt32(drow["id_departament"]);
            objDepartment.Nume = Convert.ToString(drow["nume"]);
            objDepartment.Stampila_citatie = Convert.ToString(drow["stampila_citatie"]);
            objDepartment.Citatie_cu_intampinare = Convert.ToBoolean(drow["citatie_cu_intampinare"]);
            objDepartment.Citatie_cu_amenda = Convert.ToBoolean(drow["citatie_cu_amenda"]);
            objDepartment.Citatie_cu_termen = Convert.ToBoolean(drow["citatie_cu_termen"]);
            objDepartment.Citatie_cu_info_nastere = Convert.ToBoolean(drow["citatie_cu_info_nastere"]);
            objDepartment.Citatie_cu_adresanecunoscuta = Convert.ToBoolean(drow["citatie_cu_adresanecunoscuta"]);
            objDepartment.Citatie_cu_copieactiune = Convert.ToBoolean(drow["citatie_cu_copieactiune"]);
            objDepartment.Citatie_cu_copiemotive = Convert.ToBoolean(drow["citatie_cu_copiemotive"]);
            objDepartment.Cu_nr_complet = Convert.ToBoolean(drow["cu_nr_complet"]);
            objDepartment.Cu_stampila_unitatii = Convert.ToBoolean(drow["cu_stampila_unitatii"]);
            objDepartment.Text_stampila_unitatii = Convert.ToString(drow["text_stampila_unitatii"]);
            objDepartment.Text_taxe = Convert.ToString(drow["text_taxe"]);
            objDepartment.Text_neprezentare = Convert.ToString(drow["text_neprezentare"]);
            objDepartment.Cu_text_neprezentare = Convert.ToBoolean(drow["cu_text_neprezentare"]);
            objDepartment.Nr_parti_adverse = Convert.ToInt32(drow["nr_parti_adverse"]);
            objDepartment.Tipcategoriecaz = Convert.ToString(drow["tipcategoriecaz"]);
            objDepartment.Este_registratura = Convert.ToBoolean(drow["este_registratura"]);
            objDepartment.Procent_incarcare = Convert.ToSingle(drow["procent_incarcare"]);
            objDepartment.Adresa = Convert.ToString(drow["adresa"]);
            objDepartment.Localitate = Convert.ToString(drow["localitate"]);
            objDepartment.Cod_postal = Convert.ToString(drow["cod_postal"]);
            // The only column read as nullable: DBNull becomes null instead of failing the byte
            // conversion.
            objDepartment.Minori_arestati = drow.IsNull("minori_arestati") ? null : (byte?)Convert.ToByte(drow["minori_arestati"]);
            // ToString on DBNull gives an empty string, so these contact fields are never null.
            objDepartment.Phone = drow["Phone"].ToString();
            objDepartment.Fax = drow["Fax"].ToString();
            objDepartment.Email = drow["Email"].ToString();
            objDepartment.CodeOfDataOperator = drow["CodeOfDataOperator"].ToString();

            return objDepartment;
        }

        public DataSet GetAll()
        {
            try
            {
                SqlClientDepartment objSqlClientDepartment = new SqlClientDepartment();
                // Passes null as the id, the same call GetDepartmentList makes before converting
                // rows.
                return objSqlClientDepartment.Get(null);

            }
            catch (Exception)
            {
                throw;
            }

        }

        public DataSet GetById(int id_departament)
        {
            try
            {
                SqlClientDepartment objSqlClientDepartment = new SqlClientDepartment();
                return objSqlClientDepartment.Get(id_departament);
            }
            catch (Exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Returns null when the first table has no rows; if several rows come back, only the first
        /// becomes the entity.
        /// </summary>
        public Department GetDepartmentObjectById(int id_departament)
        {
            SqlClientDepartment objSqlClientDepartment = new SqlClientDepartment();
            
            DataSet ds = objSqlClientDepartment.Get(id_departament);
            Department objDepartment = null;

            if (ds.Tables[0].Rows.Count > 0)
            {
                objDepartment = CreateDepartmentFromRow(ds.Tables[0].Rows[0]);
            }

            return objDepartment;
        }

        /// <summary>
        /// Returns an empty list, never null, when the first table has no rows.
        /// </summary>
        public List<Department> GetDepartmentList()
        {
            try
            {
                SqlClientDepartment objSqlClientDepartment = new SqlClientDepartment();
                DataSet ds = objSqlClientDepartment.Get(null);

                List<Department> objDepartmentList = new List<Department>();

                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drow in ds.Tables[0].Rows)
                    {
                        objDepartmentList.Add(CreateDepartmentFromRow(drow));
                    }
                }

                return objDepartmentList;
            }
            catch (Exception)
            {
                throw;
            }

        }

        public DataSet GetByUserId(int id_user)
        {
            try
            {
                SqlClientDepartment objSqlClientDepartment = new SqlClientDepartment();
                // Reads through GetPersonalDepartment with the user id, unlike the id-based
                // lookups, which use Get.
                return objSqlClientDepartment.GetPersonalDepartment(id_user);
            }
            catch (Exception)
            {
                throw;
            }

        }

    }
}
