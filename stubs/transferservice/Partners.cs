// The partner institutions of the courts, which can't be had: what each does with a court's
// package, and the answer it sends back, as the courts' incoming handlers (001) read it:
//   the probation service    an evaluation request gets its report (EvaluationRequestResponse),
//                            a renewal of a request it holds is counted and dated (synchronous)
//                            and answered with where the report stands (IntermediateSolution),
//                            an execution's supervision request is registered and confirmed;
//   the penitentiary         tells whether a prisoner of its register (detinuti.txt) is held and
//                            where (synchronous), registers and confirms a prisoner's warrant
//                            and, for a prisoner it holds, puts it into execution that day
//                            (WarrantIsEnforced);
//   the prosecutor's office  a court's request for the file of one of its dossiers
//                            (dosare_parchet.txt) gets the dossier, its parties and its indictment
//                            (Dossier), or the reason it can't (Error).
// Whatever else a court sends a partner is received and noted. Answers to packages go out after
// the delivery has told the court its package arrived (SendAnswers); a report after the time it
// takes to write.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using DataTransferUtilities;

namespace TransferService
{
    static class Partners
    {
        static readonly Dictionary<Guid, int> renewals = new Dictionary<Guid, int>();
        static readonly List<Tuple<string, string, string, DataSet, DateTime>> answers = new List<Tuple<string, string, string, DataSet, DateTime>>();
        // A probation service takes this long to write an evaluation report.
        static readonly TimeSpan ReportTime = TimeSpan.FromSeconds(20);
        // and this long to answer a renewal (the court notes its renewal meanwhile).
        static readonly TimeSpan AnswerTime = TimeSpan.FromSeconds(5);
        static int reports, transfers, supervisions, warrants;

        public static bool Answers(string institution)
        {
            return institution == "Probation" || institution == "EVDET" || institution == "Prosecutor";
        }

        // A package for a partner: its answer to a synchronous call, or Nothing (answers to a
        // package go back as packages of their own).
        public static DataSet Receive(clMetaData meta, clBodyData body)
        {
            DataSet ds = body.UnpackedDataSet;
            Program.Log(meta.DataIdentity + " received by the partner at " + meta.TargetIP);
            switch (meta.DataIdentity)
            {
                case "Court->Probation:EvaluationRequest:":
                    lock (renewals) renewals[meta.LogUniqueStamp] = 0;
                    Answer(meta, "Probation->Court:EvaluationRequestResponse:", EvaluationReport(meta.LogUniqueStamp, ds), ReportTime);
                    return null;
                case "Court->Probation:SupervisionRequest:":
                    Answer(meta, "Probation->Court:SupervisionRequestConfirmation:", SupervisionConfirmation(ds));
                    return null;
                case "Court->Probation:RenewEvaluationRequest:":
                    DataSet renewal = Renewal((Guid)ds.Tables[0].Rows[0]["RequestGUID"]);
                    Answer(meta, "Probation->Court:IntermediateSolution:", IntermediateSolution(renewal.Tables[0].Rows[0]), AnswerTime);
                    return renewal;
                case "Court->EVDET:WarrantNotification:":
                    DataSet confirmation = WarrantConfirmation(ds.Tables[0].Rows[0]);
                    Answer(meta, "EVDET->Court:WarrantConfirmation:", confirmation);
                    if (Held(ds.Tables[0].Rows[0]))
                        Answer(meta, "EVDET->Court:WarrantIsEnforced:", WarrantEnforced(confirmation.Tables[0].Rows[0]));
                    return null;
                case "Court->EVDET:PrisonerInfo:":
                    return Prisoner(Convert.ToInt32(ds.Tables[0].Rows[0]["PrisonerID"]));
                case "Court->Prosecutor:GetFisaDosar":
                    DataSet dossier = ProsecutorDossier(ds.Tables["Settings"].Rows[0]);
                    Answer(meta, dossier.Tables.Contains("Error") ? "Prosecutor->Court:Error" : "Prosecutor->Court:Dossier", dossier);
                    return null;
                default:
                    return null;
            }
        }

        static void Answer(clMetaData to, string identity, DataSet data, TimeSpan after = default(TimeSpan))
        {
            lock (answers) answers.Add(Tuple.Create(identity, to.TargetIP, to.SourceIP, data, DateTime.Now + after));
        }

        // The answers whose time has come.
        public static void SendAnswers()
        {
            Tuple<string, string, string, DataSet, DateTime>[] pending;
            lock (answers)
            {
                pending = answers.Where(a => a.Item5 <= DateTime.Now).ToArray();
                answers.RemoveAll(a => a.Item5 <= DateTime.Now);
            }
            foreach (var a in pending)
            {
                try
                {
                    Network.Send(a.Item1, a.Item2, a.Item3, a.Item4);
                    Program.Log(a.Item1 + " sent to " + a.Item3);
                }
                catch (Exception ex)
                {
                    Program.Log(a.Item1 + " to " + a.Item3 + " not sent: " + ex.Message);
                    new DataTransporter(Program.ConnectionString).EventLogWriteEntry(a.Item1 + " to " + a.Item3 + " not sent: " + ex.Message);
                }
            }
        }

        static string Text(DataRow row, string column)
        {
            return row.Table.Columns.Contains(column) && row[column] != DBNull.Value ? Convert.ToString(row[column]) : "";
        }

        // The probation service's report on the person of an evaluation request.
        static DataSet EvaluationReport(Guid request, DataSet ds)
        {
            DataRow accused = ds.Tables["dtInfoAboutAccused"].Rows[0], court = ds.Tables["dtInfoAboutInitiator"].Rows[0], office = ds.Tables["dtInfoAboutProbationOffice"].Rows[0];
            int number;
            lock (renewals) number = ++reports;
            string report = string.Format("Referat de evaluare nr. {0}\r\n{1}\r\nCătre: {2}, dosarul {3}\r\nPersoana evaluată: {4} {5}, născută la {6:dd.MM.yyyy} în {7}\r\nCNP: {8}\r\nAdresa: {9}\r\nObiectul cererii: {10}\r\n",
                number, Text(office, "probation_office_nume"), Text(court, "court_office_nume"), Text(accused, "numar_national"),
                Text(accused, "person_name"), Text(accused, "person_surname"), accused["date_of_birth"], Text(accused, "place_of_birth"),
                Text(accused, "CNP"), Text(accused, "last_known_address"), Text(accused, "ObiectulCererii"));
            var answer = new DataSet("dsEvaluationRequestResponse");
            DataTable t = answer.Tables.Add("dtEvaluationRequestResponse");
            t.Columns.Add("RequestGUID", typeof(Guid));
            t.Columns.Add("DateOfResponse", typeof(DateTime));
            t.Columns.Add("SolutionID", typeof(long));
            t.Columns.Add("EvaluationReportImage", typeof(byte[]));
            t.Columns.Add("Notes", typeof(string));
            t.Columns.Add("ModalitateSolutionare", typeof(string));
            t.Columns.Add("SecondaryProbOfficeIDs", typeof(string));
            t.Columns.Add("DocumentID", typeof(long));
            long document;
            t.Rows.Add(request, DateTime.Now, number, Encoding.UTF8.GetBytes(report),
                "Referat întocmit la cererea din " + string.Format("{0:dd.MM.yyyy}", court["date_of_request"]),
                "Referat de evaluare întocmit", DBNull.Value, long.TryParse(Text(accused, "document_name"), out document) ? document : 0);
            return answer;
        }

        // The probation service registers the execution's supervision and confirms it.
        static DataSet SupervisionConfirmation(DataSet ds)
        {
            int number;
            lock (renewals) number = ++supervisions;
            var answer = new DataSet("dsSupervisionRequestConfirmation");
            DataTable t = answer.Tables.Add("dtConfirmation");
            t.Columns.Add("execution_id", typeof(long));
            t.Columns.Add("status", typeof(bool));
            t.Columns.Add("probation_office_id", typeof(int));
            t.Columns.Add("pobation_record_id", typeof(long));
            t.Columns.Add("notif_date", typeof(DateTime));
            t.Columns.Add("message", typeof(string));
            t.Rows.Add(ds.Tables["dtInfoAboutAccused"].Rows[0]["id_execution"], true, ds.Tables["dtInfoAboutProbation"].Rows[0]["probation_office_id"],
                number, DateTime.Now, "Supravegherea a fost înregistrată sub nr. " + number + ".");
            return answer;
        }

        static DataSet Renewal(Guid request)
        {
            int count;
            lock (renewals)
            {
                if (!renewals.TryGetValue(request, out count))
                    throw new ApplicationException("Cererea de evaluare " + request + " nu este înregistrată la serviciul de probaţiune.");
                renewals[request] = ++count;
            }
            var ds = new DataSet("dsRenewalResult");
            DataTable t = ds.Tables.Add("dtRenewalResult");
            t.Columns.Add("RequestGUID", typeof(Guid));
            t.Columns.Add("RenewalDate", typeof(DateTime));
            t.Columns.Add("RenewalCount", typeof(int));
            t.Rows.Add(request, DateTime.Now, count);
            return ds;
        }

        static IEnumerable<string[]> Register(string file)
        {
            return File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, file), Encoding.UTF8)
                .Where(l => l.Length > 0 && l[0] != '#').Select(l => l.Split('\t'));
        }

        // The penitentiary registers the warrant of a prisoner it holds and confirms it (4, confirmed
        // and processed) with its record's number.
        static DataSet WarrantConfirmation(DataRow warrant)
        {
            int number;
            lock (renewals) number = ++warrants;
            var ds = new DataSet("dsWarrantConfirmation");
            DataTable t = ds.Tables.Add("dtWarrantConfirmation");
            t.Columns.Add("ExecutionId", typeof(long));
            t.Columns.Add("N_Institution_PrisonId", typeof(int));
            t.Columns.Add("NotificationStatus", typeof(int));
            t.Columns.Add("PrisonerWarrantId", typeof(int));
            t.Rows.Add(warrant["ExecutionID"], warrant["PenitentiaryId"], 4, number);
            return ds;
        }

        // Whether the warrant's prisoner is held at the penitentiary it is sent to.
        static bool Held(DataRow warrant)
        {
            DataTable prisoner = Prisoner(Convert.ToInt32(warrant["PrisonerId"])).Tables[0];
            return prisoner.Rows.Count > 0 && (int)prisoner.Rows[0]["PrisonerStateId"] == 1 &&
                (int)prisoner.Rows[0]["PenitentiaryId"] == Convert.ToInt32(warrant["PenitentiaryId"]);
        }

        // The warrant of its record put into execution today.
        static DataSet WarrantEnforced(DataRow confirmation)
        {
            var ds = new DataSet("dsWarrantIsEnforced");
            DataTable t = ds.Tables.Add("dtWarrantIsEnforced");
            t.Columns.Add("ExecutionId", typeof(long));
            t.Columns.Add("PenitentiaryId", typeof(int));
            t.Columns.Add("StartDate", typeof(DateTime));
            t.Columns.Add("PrisonerWarrantId", typeof(int));
            t.Rows.Add(confirmation["ExecutionId"], confirmation["N_Institution_PrisonId"], DateTime.Today, confirmation["PrisonerWarrantId"]);
            return ds;
        }

        // Where the report of a renewed request stands.
        static DataSet IntermediateSolution(DataRow renewal)
        {
            var ds = new DataSet("dsIntermediateSolution");
            DataTable t = ds.Tables.Add("dtIntermediateSolution");
            t.Columns.Add("RequestGUID", typeof(Guid));
            t.Columns.Add("IntermediateSolution", typeof(string));
            t.Rows.Add(renewal["RequestGUID"], string.Format("Referatul de evaluare este în curs de întocmire (cererea reînnoită de {0} ori, ultima dată la {1:dd.MM.yyyy HH:mm}).",
                renewal["RenewalCount"], renewal["RenewalDate"]));
            return ds;
        }

        // The penitentiary's register: PrisonerID, PrisonerStateId (1 held), PenitentiaryId.
        static DataSet Prisoner(int id)
        {
            var ds = new DataSet("dsPrisonerInfo");
            DataTable t = ds.Tables.Add("dtPrisonerInfo");
            t.Columns.Add("PrisonerID", typeof(int));
            t.Columns.Add("PrisonerStateId", typeof(int));
            t.Columns.Add("PenitentiaryId", typeof(int));
            foreach (string[] p in Register("detinuti.txt").Where(p => int.Parse(p[0]) == id))
                t.Rows.Add(id, int.Parse(p[1]), int.Parse(p[2]));
            return ds;
        }

        // The prosecutor's office: the file of the dossier asked for, from its register.
        static DataSet ProsecutorDossier(DataRow request)
        {
            var ds = new DataSet("dsProsecutorToCourt");
            DataTable settings = ds.Tables.Add("Settings");
            foreach (DataColumn c in request.Table.Columns) settings.Columns.Add(c.ColumnName, c.DataType);
            settings.Rows.Add(request.ItemArray);
            string number = Convert.ToString(request["numar_national"]).Trim();
            string[][] lines = Register("dosare_parchet.txt").ToArray();
            string[] dossier = lines.FirstOrDefault(l => l[0] == "dosar" && l[1] == number);
            if (dossier == null)
            {
                DataTable error = ds.Tables.Add("Error");
                error.Columns.Add("ErrorMsg", typeof(string));
                error.Rows.Add("Dosarul " + number + " nu este înregistrat la parchet.");
                return ds;
            }
            DataTable file = ds.Tables.Add("ProsecutorToCourt");
            file.Columns.Add("idTransfer", typeof(int));
            file.Columns.Add("fisaContent", typeof(string));
            file.Columns.Add("blob_doc", typeof(byte[]));
            file.Columns.Add("extension", typeof(string));
            DataTable parti = ds.Tables.Add("dtParti");
            parti.Columns.Add("id_parte", typeof(long));
            foreach (string c in new[] { "id_tipcalitateparte", "id_tiporganizatieparte", "id_tipidentificatorparte", "id_judet_nastere", "id_judet", "id_tara" })
                parti.Columns.Add(c, typeof(int));
            foreach (string c in new[] { "pfiz_nume", "pfiz_initiala", "pfiz_prenume", "nume_compus", "nr_identificare", "locul_nasterii", "nume_tata", "nume_mama",
                                         "adresa_compusa", "localitate", "sector", "strada", "numar", "bloc", "scara", "etaj", "apartament", "codul_postal" })
                parti.Columns.Add(c, typeof(string));
            parti.Columns.Add("data_nasterii", typeof(DateTime));
            parti.Columns.Add("sex", typeof(bool));
            parti.Columns.Add("este_domiciliu", typeof(bool));
            parti.Columns.Add("este_corespondent", typeof(bool));
            DataTable cetatenii = ds.Tables.Add("dtCetatenii");
            cetatenii.Columns.Add("id_parte", typeof(long));
            cetatenii.Columns.Add("id_tip_cetatenie", typeof(int));
            var fisa = new StringBuilder("<dosar numar=\"" + System.Security.SecurityElement.Escape(number) + "\">");
            int index = Array.IndexOf(lines, dossier);
            for (int i = index + 1; i < lines.Length && lines[i][0] == "parte"; i++)
            {
                // parte, id, role, first name, last name, CNP, sex (M/F), born, place of birth, locality, street, number, citizenship
                string[] p = lines[i];
                DataRow r = parti.NewRow();
                r["id_parte"] = long.Parse(p[1]);
                r["id_tipcalitateparte"] = int.Parse(p[2]);
                r["id_tiporganizatieparte"] = 1;
                r["pfiz_nume"] = p[3];
                r["pfiz_prenume"] = p[4];
                r["nume_compus"] = p[3] + " " + p[4];
                r["id_tipidentificatorparte"] = 1;
                r["nr_identificare"] = p[5];
                r["sex"] = p[6] == "M";
                r["data_nasterii"] = DateTime.ParseExact(p[7], "yyyy-MM-dd", null);
                r["locul_nasterii"] = p[8];
                r["localitate"] = p[9];
                r["strada"] = p[10];
                r["numar"] = p[11];
                r["adresa_compusa"] = p[9] + ", str. " + p[10] + " nr. " + p[11];
                r["este_domiciliu"] = true;
                r["este_corespondent"] = true;
                parti.Rows.Add(r);
                cetatenii.Rows.Add(long.Parse(p[1]), int.Parse(p[12]));
                fisa.Append("<parte calitate=\"" + p[2] + "\">" + System.Security.SecurityElement.Escape(p[3] + " " + p[4]) + "</parte>");
            }
            int id;
            lock (answers) id = ++transfers;
            file.Rows.Add(id, fisa.Append("</dosar>").ToString(), Encoding.UTF8.GetBytes(dossier[2]), ".txt");
            return ds;
        }
    }
}
