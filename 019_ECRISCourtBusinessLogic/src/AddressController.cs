using System;
using System.Collections.Generic;
using System.Linq;
using ECRIS.Court.Entities;
using ECRIS.Court.DAL;
using System.Data;

namespace ECRIS.Court.BusinessLogic
{
    /// <summary>
    /// Maps address rows from SqlClientAddress into Address entities. Every call creates its own
    /// SqlClientAddress, so the methods keep no state between calls.
    /// </summary>
    public class AddressController
    {
        /// <summary>
        /// Populeaza entitatea Address cu proprietati din randul specificat
        /// </summary>
        /// <param name="drow">Randul cu date</param>
        /// <returns>Entitatea Address</returns>
        private Address CreateAddressFromRow(DataRow drow)
        {
            // Nullable columns turn into null properties. id_adresa is read without a null check,
            // so a row with a DBNull id makes Convert.ToInt64 throw.
            Address address = new Address();

            address.Id_adresa = Convert.ToInt64(drow["id_adresa"]);
            address.Id_judet = drow.IsNull("id_judet") ? null : (int?)Convert.ToInt32(drow["id_judet"]);
            address.Id_parte = drow.IsNull("id_parte") ? null : (long ?)Convert.ToInt64(drow["id_parte"]);
            address.Id_participant = drow.IsNull("id_participant") ? null : (long?)Convert.ToInt64(drow["id_participant"]);
            address.Se_emit_citatii = drow.IsNull("se_emit_citatii") ? null : (bool?)Convert.ToBoolean(drow["se_emit_citatii"]);
            address.Este_domiciliu = drow.IsNull("este_domiciliu") ? null : (bool?)Convert.ToBoolean(drow["este_domiciliu"]);
            address.Adresa = drow.IsNull("adresa") ? null : Convert.ToString(drow["adresa"]);

            return address;
        }

        /// <summary>
        /// Populeaza entitatea AddressDetalii cu proprietati din randul specificat
        /// </summary>
        /// <param name="drow">Randul cu date</param>
        /// <returns>Entitatea AddressDetalii</returns>
        private Address.AddressDetalii CreateAddressDetailsFromRow(DataRow drow)
        {
            // Text columns go through ToString, so a DBNull value becomes an empty string, not
            // null. Only id_tara, tip_adresa and id_institutie_penitenciar keep null.
            Address.AddressDetalii addressDetails = new Address.AddressDetalii();

            addressDetails.Id_adresa = Convert.ToInt64(drow["id_adresa"]);
            addressDetails.Strada = drow["strada"].ToString();
            addressDetails.Numar = drow["numar"].ToString();
            addressDetails.Bloc = drow["bloc"].ToString();
            addressDetails.Scara = drow["scara"].ToString();
            addressDetails.Etaj = drow["etaj"].ToString();
            addressDetails.Apartament = drow["apartament"].ToString();
            addressDetails.Sector = drow["sector"].ToString();
            addressDetails.Localitate = drow["localitate"].ToString();
            addressDetails.Id_tara = drow.IsNull("id_tara") ? null : (int?)Convert.ToInt32(drow["id_tara"]);
            addressDetails.Cod_postal = drow["cod_postal"].ToString();
            addressDetails.Tip_adresa = drow.IsNull("tip_adresa") ? null : (int?)Convert.ToInt32(drow["tip_adresa"]);
            addressDetails.Id_institutie_penitenciar = drow.IsNull("id_institutie_penitenciar") ? null : (int?)Convert.ToInt32(drow["id_institutie_penitenciar"]);
            addressDetails.Nume_penitenciar = drow["nume_penitenciar"].ToString();

            return addressDetails;
        }

        /// <summary>
        /// Get the Address object whith the specified id
        /// </summary>
        /// <param name="id_adresa">Address id</param>
        /// <returns>Address object</returns>
        public Address GetById(long id_adresa)
        {
            try
            {
                SqlClientAddress address = new SqlClientAddress();
                // The Get arguments are positional. Here only the address id is set and the other
                // three filters are left null.
                DataSet ds = address.Get(id_adresa, null, null, null);
                Address adresa = null;
                // No matching row means the method returns null, not an empty Address.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    adresa = CreateAddressFromRow(ds.Tables[0].Rows[0]);
                }
                return adresa;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Get the Address object by Participant ID
        /// </summary>
        /// <param name="id_participant">Participant's id</param>
        /// <returns>Address</returns>
        public Address GetByParticipantId(long id_participant)
        {
            try
            {
                SqlClientAddress address = new SqlClientAddress();
                // The participant id goes in the second position. If several addresses match, only
                // the first row returned is used.
                DataSet ds = address.Get(null, id_participant, null, null);
                Address adresa = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    adresa = CreateAddressFromRow(ds.Tables[0].Rows[0]);
                }
                return adresa;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Get the Address object by Participant ID and Este_domiciliu=True
        /// </summary>
        /// <param name="id_participant">Participant's id</param>
        /// <returns>Address</returns>
        public Address GetByParticipantIdAndEsteDomiciliu(long id_participant)
        {
            try
            {
                SqlClientAddress address = new SqlClientAddress();
                // The fourth argument set to true asks only for rows with este_domiciliu set, and
                // the first of them is returned.
                DataSet ds = address.Get(null, id_participant, null, true);
                Address adresa = null;
                if (ds.Tables[0].Rows.Count > 0)
                {
                    adresa = CreateAddressFromRow(ds.Tables[0].Rows[0]);
                }
                return adresa;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Get the Address objects by Party ID
        /// </summary>
        /// <param name="id_parte">Party ID</param>
        /// <returns>A list of Address objects</returns>
        public List<Address> GetByParteId(long id_parte)
        {
            try
            {
                SqlClientAddress address = new SqlClientAddress();
                DataSet ds = address.Get(null, null, id_parte, null);

                List<Address> listaAdresse = new List<Address>();

                // With no rows the method returns an empty list, never null.
                if (ds.Tables[0].Rows.Count > 0)
                {
                    foreach (DataRow drow in ds.Tables[0].Rows)
                    {
                        listaAdresse.Add(CreateAddressFromRow(drow));
                    }
                }
                return listaAdresse;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Get the list of addresses with details
        /// </summary>
        /// <param name="id_parte">Party ID</param>
        /// <returns>A list of Address objects</returns>
        public List<Address> GetAddressObjectsWithDetails(long id_parte)
        {

            try
            {
                SqlClientAddress adress = new SqlClientAddress();
                DataSet ds = adress.Get(null, null, id_parte, null);

                List<Address> listAdress = new List<Address>();
                DataRow[] result = null;

                if (ds.Tables[0].Rows.Count > 0)
                {
                    // An empty filter keeps every row, sorted so that este_domiciliu = true comes
                    // before false. The list therefore starts with the domicile address.
                    result = ds.Tables[0].Select("", "este_domiciliu DESC");

                    foreach (DataRow row in result)
                    {
                        Address adresa = CreateAddressFromRow(row);

                        // now get the address details
                        DataSet ds2 = adress.GetAddressDetails(adresa.Id_adresa);
                        // An address that has no details row is left out of the result, so the
                        // list can be shorter than the number of party addresses.
                        if (ds2.Tables[0].Rows.Count > 0)
                        {
                            adresa.AdresaDetalii = CreateAddressDetailsFromRow(ds2.Tables[0].Rows[0]);

                            listAdress.Add(adresa);
                        }

                    }
                }
                return listAdress;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Get the Address object with details
        /// </summary>
        /// <param name="id_adresa">ID Address</param>
        /// <returns>Address</returns>
        public Address GetAddressObjectWithDetails(long id_adresa)
        {

            try
            {
                SqlClientAddress sca = new SqlClientAddress();
                DataSet ds = sca.Get(id_adresa, null, null, null);

                Address adresa = null;

                if (ds.Tables[0].Rows.Count > 0)
                {
                    adresa = CreateAddressFromRow(ds.Tables[0].Rows[0]);

                    // The dataset is cleared before the variable is pointed at the details query
                    // result.
                    ds.Clear();

                    // now get the address details
                    ds = sca.GetAddressDetails(adresa.Id_adresa);
                    // Unlike GetAddressObjectsWithDetails, an address without a details row is
                    // still returned, with its details left unset.
                    if (ds.Tables[0].Rows.Count > 0)
                        adresa.AdresaDetalii = CreateAddressDetailsFromRow(ds.Tables[0].Rows[0]);

                }

                return adresa;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Get the address details by id_adresa
        /// </summary>
        /// <param name="id_adresa">ID adresa</param>
        /// <returns>AddressDetalii object</returns>
        public Address.AddressDetalii GetAdresaDetalii(long id_adresa)
        {
            try
            {
                SqlClientAddress sca = new SqlClientAddress();
                // Starts from an empty AddressDetalii, so a missing details row gives a blank
                // object instead of null.
                Address.AddressDetalii adresaDetalii = new Address.AddressDetalii();
                DataSet ds = sca.GetAddressDetails(id_adresa);

                if (ds.Tables[0].Rows.Count > 0)
                {
                    adresaDetalii = CreateAddressDetailsFromRow(ds.Tables[0].Rows[0]);
                }

                return adresaDetalii;
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Gets the dataset of the addresses and details of a participant.
        /// </summary>
        /// <param name="id_adresa">The address ID</param>
        /// <param name="id_participant">The participant ID</param>
        /// <returns>Dataset containing the addresses with details</returns>
        public DataSet GetDataSetWithDetailsById(long? id_adresa, long? id_participant)
        {
            try
            {
                SqlClientAddress sca = new SqlClientAddress();
                // id_adresa and id_participant are passed to the data layer as filters.
                return sca.GetAddressWithAddressDetails(id_adresa, id_participant, null, null);
            }
            catch (Exception ex)
            {
                throw;
            }
        }

        /// <summary>
        /// Update details of an address
        /// </summary>
        /// <param name="details">Object of Address Details, containg all the modified details</param>
        /// <returns>1 if record has been updated, otherwise throws an exception</returns>
        public int UpdateAdresaDetalii(Address.AddressDetalii details)
        {
            try
            {
                SqlClientAddress sca = new SqlClientAddress();
                // The arguments go in a fixed positional order matching the data layer signature.
                // Reordering fields here would write values into the wrong columns.
                return sca.UpdateAdresaDetalii(details.Id_adresa, details.Strada, details.Numar, details.Bloc, details.Scara, details.Etaj, details.Apartament, details.Sector, details.Localitate, details.Id_tara, details.Cod_postal, details.Tip_adresa, details.Id_institutie_penitenciar, details.Nume_penitenciar);
            }
            catch (Exception ex)
            {
                // Unlike the other methods, this one uses throw ex, which resets the exception
                // stack trace to this line.
                throw ex;
            }
        }

    }
}
