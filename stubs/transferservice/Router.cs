// The request router: hosts 017's Remoter (tcp://localhost:portNumber/Remoter), which 001's
// WseConnect calls with the id of a court's request for a dossier of another court
// (dosar_transfer.aspx). The request (v_Dosar_Transfer) is asked of the source court's data-transfer
// service (GetDossierFromCourt, which selects the dossier's data by the service's
// Config/configurare.xml with the requester's choices) and what comes back is written into the
// requesting court by the same configuration (019's CourtXmlHelper.SmartInsert), under the
// dossier's national number, that number with "*" when the court already holds it, or a new
// number of its unique register when the request asks for one; it gets the objects the request
// chose, and notes the court it came from (Dosar_Circuit_Extern). The request is then marked
// received (1) or failed (2) with the reason (DosarTransferUpdate).
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Threading;
using DataTransferUtilities;
using ECRIS.Comm.Remoting;
using ECRIS.Court.BusinessLogic;

namespace TransferService
{
    static class Router
    {
        public static void Start(int port)
        {
            IDictionary props = new Hashtable();
            props["port"] = port;
            props["bindTo"] = "127.0.0.1";
            ChannelServices.RegisterChannel(new TcpChannel(props, null, null), false);
            Remoter.Instance.OnRequest += (sender, e) => ThreadPool.QueueUserWorkItem(_ => Transfer(e.ID));
            RemotingServices.Marshal(Remoter.Instance, "Remoter");
        }

        static object Scalar(SqlConnection c, SqlTransaction t, string sql, params SqlParameter[] p)
        {
            using (var cmd = new SqlCommand(sql, c, t))
            {
                cmd.Parameters.AddRange(p);
                return cmd.ExecuteScalar();
            }
        }

        static void Transfer(long id)
        {
            Program.Log("router: request " + id);
            DataRow request;
            using (var a = new SqlDataAdapter("SELECT * FROM v_Dosar_Transfer WHERE id_dosar_transfer = @id", Program.ConnectionString))
            {
                a.SelectCommand.Parameters.AddWithValue("@id", id);
                var t = new DataTable();
                a.Fill(t);
                if (t.Rows.Count == 0) { Program.Log("router: no request " + id); return; }
                request = t.Rows[0];
            }
            try
            {
                var settings = new DataSet("dsSettings");
                DataTable s = settings.Tables.Add("Settings");
                s.Columns.Add("numar_national", typeof(string));
                foreach (string c in new[] { "id_departament", "requesterId", "id_dosar_transfer", "sourceId", "id_tipcategoriecaz", "id_tipobiect", "id_personal", "id_stadiuprocesual" })
                    s.Columns.Add(c, c == "id_dosar_transfer" ? typeof(long) : typeof(int));
                s.Columns.Add("automat", typeof(bool));
                s.Columns.Add("GenerateUniqueID", typeof(bool));
                s.Rows.Add(request["numar_national"], request["id_departament"], request["id_institutie_destination"], id, request["id_institutie"],
                    request["id_tipcategoriecaz"], request["id_tipobiect"], request["id_personal"], request["id_stadiuprocesual"],
                    request["automat"], request["generateUniqueId"]);
                string source, requester;
                using (var c = new SqlConnection(Program.ConnectionString))
                {
                    c.Open();
                    source = Convert.ToString(Scalar(c, null, "SELECT ECRIS_appserver FROM v_Institutie WHERE id = @id", new SqlParameter("@id", request["id_institutie"])));
                    requester = Convert.ToString(Scalar(c, null, "SELECT ECRIS_appserver FROM v_Institutie WHERE id = @id", new SqlParameter("@id", request["id_institutie_destination"])));
                }
                DataSet dossier = Network.Send("Court->Court:GetDossierFromCourt", requester, source, settings);
                if (DataEncryptionUtilities.IsMessage(dossier))
                {
                    Update(id, 2, "Dosarul " + request["numar_national"] + " nu a fost trimis instanţei de instanţa sursă.", request["id_departament"]);
                    return;
                }
                Update(id, 1, "Succes => " + Receive(dossier, request), request["id_departament"]);
            }
            catch (Exception ex)
            {
                Program.Log("router: request " + id + ": " + ex);
                Update(id, 2, ex.Message, request["id_departament"]);
            }
        }

        // Writes the dossier into the requesting court and returns the number it got there.
        static string Receive(DataSet dossier, DataRow request)
        {
            using (var c = new SqlConnection(Program.ConnectionString))
            {
                c.Open();
                SqlTransaction t = c.BeginTransaction();
                string number = Convert.ToString(request["numar_national"]).Trim();
                if ((bool)request["generateUniqueId"])
                {
                    int year = DateTime.Now.Year;
                    int next = Convert.ToInt32(Scalar(c, t, "SELECT ISNULL(MAX(numar_national), 0) + 1 FROM Dosar_Registru_Unic WHERE an = @an", new SqlParameter("@an", year)));
                    Scalar(c, t, "INSERT INTO Dosar_Registru_Unic (numar_national, an) VALUES (@n, @an)", new SqlParameter("@n", next), new SqlParameter("@an", year));
                    number = next + "/" + Scalar(c, t, "SELECT id FROM v_Institutie_Curenta") + "/" + year;
                }
                else if (Scalar(c, t, "SELECT COUNT(*) FROM v_Dosar WHERE numar_national = @n", new SqlParameter("@n", number)).Equals(0) == false
                         || Archived(number))
                    number += "*";
                dossier.AcceptChanges();
                foreach (DataTable table in dossier.Tables)
                    foreach (DataRow row in table.Rows)
                        row.SetAdded();
                dossier.Tables["Dosar"].Rows[0]["numar_national"] = number;
                var xml = new CourtXmlHelper
                {
                    Transaction = t,
                    Stream = new MemoryStream(File.ReadAllBytes(Program.ConfigFile)),
                    FilledDataSet = dossier,
                };
                xml.SmartInsert();
                // The objects the request chose, and where the dossier came from.
                var id = new SqlParameter("@id", request["id_dosar_transfer"]);
                object dosar = Scalar(c, t, "SELECT id_dosar FROM Dosar WHERE numar_national = @n", new SqlParameter("@n", number));
                Scalar(c, t, "INSERT INTO Dosar_Obiect (id_dosar, id_tipobiectdosar, obiectdosar, principal, obiectdosarart13cp, family_violence) " +
                    "SELECT @d, id_tipobiectdosar, obiectdosar, principal, obiectdosarart13cp, family_violence FROM Dosar_Transfer_Obiect WHERE id_dosar_transfer = @id",
                    new SqlParameter("@d", dosar), id);
                Scalar(c, t, "INSERT INTO Dosar_Circuit_Extern (id_dosar, id_institutie_sursa, data_intrare) VALUES (@d, @s, GETDATE())",
                    new SqlParameter("@d", dosar), new SqlParameter("@s", request["id_institutie"]));
                t.Commit();
                return number;
            }
        }

        static bool Archived(string number)
        {
            using (var c = new SqlConnection(Program.ArchiveConnectionString))
            {
                c.Open();
                return Scalar(c, null, "SELECT id_dosar FROM Arhiva_Dosar WHERE numar_national = @n", new SqlParameter("@n", number)) != null;
            }
        }

        static void Update(long id, short state, string message, object department)
        {
            using (var c = new SqlConnection(Program.ConnectionString))
            using (var cmd = new SqlCommand("DosarTransferUpdate", c) { CommandType = CommandType.StoredProcedure })
            {
                cmd.Parameters.AddWithValue("@stare", state);
                cmd.Parameters.AddWithValue("@mesaj", message);
                cmd.Parameters.AddWithValue("@id_departament", department);
                cmd.Parameters.AddWithValue("@id_dosar_transfer", id);
                c.Open();
                cmd.ExecuteNonQuery();
            }
        }
    }
}
