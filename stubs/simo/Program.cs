// Stand-in for the outside services of the insolvency bulletin and of the trade register, which
// can't be had here: one HTTP server on 127.0.0.1 answering the SOAP 1.1 operations that the
// proxies of 015 send, from what it receives and holds:
//   CererePublicare                   a publication request: admitted when it names a dossier and
//                                     carries a file; it is published in the day's bulletin and its
//                                     proof of publication is then delivered to the court's
//                                     SIMOWebService (DovadaPublicareOperation), tried again while
//                                     the court does not admit it yet;
//   CerereBuletinulInsolventei        the link to a bulletin it published (GET /BPI/Buletin shows it);
//   ConfirmareaVizualizariiDovezilor  the confirmation that a proof it issued was viewed;
//   verificaDebitor                   the company search in its register (companii.txt).
// Usage: Simo [port, default 8092] [address of the court's SIMOWebService.asmx]
using System.Net;
using System.Text;
using System.Xml.Linq;

int port = args.Length > 0 ? int.Parse(args[0]) : 8092;
string court = args.Length > 1 ? args[1] : "http://127.0.0.1:8090/SIMOWebService.asmx";
var register = File.ReadAllLines(Path.Combine(AppContext.BaseDirectory, "companii.txt"))
    .Where(l => l.Length > 0 && l[0] != '#').Select(l => l.Split('\t')).ToList();
var published = new List<Publication>();
XNamespace soap = "http://schemas.xmlsoap.org/soap/envelope/";
XNamespace raspunsNs = "http://SIMO.Schemas.Common.Raspuns";
var http = new HttpClient { Timeout = TimeSpan.FromSeconds(60) };

var listener = new HttpListener();
listener.Prefixes.Add($"http://127.0.0.1:{port}/");
listener.Start();
Console.WriteLine($"insolvency bulletin and trade register stand-in on 127.0.0.1:{port}, proofs to {court}");
while (true)
{
    var ctx = listener.GetContext();
    ThreadPool.QueueUserWorkItem(_ =>
    {
        try { Handle(ctx); }
        catch (Exception ex) { Console.WriteLine(ex); Reply(ctx, 500, "text/plain", ex.Message); }
    });
}

void Handle(HttpListenerContext ctx)
{
    if (ctx.Request.HttpMethod == "GET" && ctx.Request.Url.AbsolutePath == "/BPI/Buletin")
    {
        var q = ctx.Request.QueryString;
        List<Publication> items;
        lock (published) items = published.Where(p => p.NumarBuletin.ToString() == q["numar"] && p.DataBuletin.ToString("yyyy-MM-dd") == q["data"]).ToList();
        if (items.Count == 0) { Reply(ctx, 404, "text/plain", "Buletinul nu exista."); return; }
        var html = new StringBuilder($"<html><body><h1>Buletinul procedurilor de insolventa nr. {q["numar"]} din {q["data"]}</h1><ul>");
        foreach (var p in items)
            html.Append($"<li>{WebUtility.HtmlEncode(p.TipulCererii)} - dosar {WebUtility.HtmlEncode(p.NumarDosar)}, {WebUtility.HtmlEncode(p.Instanta)}, debitor {WebUtility.HtmlEncode(p.Debitor)}</li>");
        Reply(ctx, 200, "text/html; charset=utf-8", html.Append("</ul></body></html>").ToString());
        return;
    }
    var body = XDocument.Load(ctx.Request.InputStream).Root.Element(soap + "Body").Elements().First();
    string V(XElement e, string name) => (string)e.Element(name) ?? "";
    XElement answer;
    switch (body.Name.LocalName)
    {
        case "CererePublicare":
            var files = body.Element("ListaFisiere")?.Elements("Fisier").Where(f => V(f, "ContinutFisier") != "").ToList() ?? new List<XElement>();
            if (V(body, "NumarDosar") == "" || !Guid.TryParse(V(body, "IDTranzactie"), out var idTranzactie))
                answer = Refused("1", "Cererea nu indica dosarul sau identificatorul tranzactiei.");
            else if (files.Count == 0)
                answer = Refused("2", "Cererea nu contine niciun fisier de publicat.");
            else
            {
                Publication p;
                lock (published)
                {
                    var today = DateTime.Today;
                    int bulletin = published.Where(x => x.DataBuletin == today).Select(x => x.NumarBuletin).FirstOrDefault();
                    if (bulletin == 0) bulletin = published.Select(x => x.NumarBuletin).DefaultIfEmpty(0).Max() + 1;
                    p = new Publication
                    {
                        NumarInregistrare = published.Count + 1, DataInregistrare = DateTime.Now, IdTranzactie = idTranzactie,
                        NumarDosar = V(body, "NumarDosar"), Instanta = V(body, "Instanta"), Sectie = V(body, "Sectie"),
                        Debitor = V(body, "Debitor"), Cui = V(body, "CUI_CNP"), J = V(body, "J"), TipulCererii = V(body, "TipulCererii"),
                        Fisier = V(files[0], "DenumireFisier"), NumarBuletin = bulletin, DataBuletin = today,
                        NumarDovada = published.Count + 1, DataDovada = today,
                    };
                    published.Add(p);
                }
                Console.WriteLine($"publication {p.NumarInregistrare}: {p.TipulCererii} dossier {p.NumarDosar}, bulletin {p.NumarBuletin}");
                Task.Run(() => DeliverProof(p));
                answer = Admitted();
            }
            break;
        case "CerereBuletinulInsolventei":
            string numar = V(body, "NumarBuletin"), data = Day(V(body, "DataBuletin"));
            bool exists;
            lock (published) exists = published.Any(p => p.NumarBuletin.ToString() == numar && p.DataBuletin.ToString("yyyy-MM-dd") == data);
            XNamespace bns = "http://SIMO.Schemas.BuletinulInsolventei.RaspunsBuletinulInsolventei";
            answer = new XElement(bns + "RaspunsBuletinulInsolventei",
                new XElement("NumarBuletin", numar), new XElement("DataBuletin", data),
                exists ? new XElement("LinkBuletin", $"http://{ctx.Request.Url.Authority}/BPI/Buletin?numar={numar}&data={data}")
                       : new XElement("MesajEroare", $"Buletinul nr. {numar} din {data} nu a fost publicat."));
            break;
        case "ConfirmareaVizualizariiDovezilor":
            Publication proof;
            lock (published) proof = published.FirstOrDefault(p => p.NumarDovada.ToString() == V(body, "NumarDovada") && p.DataDovada.ToString("yyyy-MM-dd") == Day(V(body, "DataDovada")));
            if (proof == null)
                answer = Refused("3", $"Dovada nr. {V(body, "NumarDovada")} din {Day(V(body, "DataDovada"))} nu a fost emisa.");
            else
            {
                proof.VizualizataDe = (V(body, "NumePersoana") + " " + V(body, "PrenumePersoana")).Trim();
                Console.WriteLine($"proof {proof.NumarDovada} viewed by {proof.VizualizataDe}");
                answer = Admitted();
            }
            break;
        case "verificaDebitor":
            var req = body.Element("ReqDebitor");
            string nume = V(req, "denumire").Trim(), cui = V(req, "cui").Trim(), j = V(req, "numarInmatriculare").Trim();
            static string Cui(string s) => s.StartsWith("RO", StringComparison.OrdinalIgnoreCase) ? s[2..] : s;
            var found = register.Where(c => (nume == "" || c[0].Contains(nume, StringComparison.OrdinalIgnoreCase))
                && (cui == "" || Cui(c[1]) == Cui(cui)) && (j == "" || string.Equals(c[2], j, StringComparison.OrdinalIgnoreCase))
                && (nume + cui + j) != "");
            XNamespace dns = "http://verificaredebitor.ws.portal.ixridex.romsys.ro/";
            answer = new XElement(dns + "verificaDebitorResponse", new XElement("ResDebitor",
                found.Select(c => new XElement("detaliiDebitor", new XElement("cui", c[1]), new XElement("numarInmatriculare", c[2]), new XElement("denumire", c[0])))));
            break;
        default:
            Reply(ctx, 500, "text/xml; charset=utf-8", new XDocument(new XElement(soap + "Envelope", new XElement(soap + "Body",
                new XElement(soap + "Fault", new XElement("faultcode", "soap:Client"), new XElement("faultstring", "Operatie necunoscuta: " + body.Name))))).ToString());
            return;
    }
    Reply(ctx, 200, "text/xml; charset=utf-8", new XDocument(new XElement(soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", soap), new XElement(soap + "Body", answer))).ToString(SaveOptions.DisableFormatting));
}

XElement Admitted() => new XElement(raspunsNs + "Raspuns", new XElement("Admis", new XElement("DataPrimire", DateTime.Now.ToString("yyyy-MM-ddTHH:mm:ss"))));
XElement Refused(string cod, string mesaj) => new XElement(raspunsNs + "Raspuns", new XElement("Respins", new XElement("CodEroare", cod), new XElement("DetaliiEroare", mesaj)));
static string Day(string xmlDate) => xmlDate.Length >= 10 ? xmlDate[..10] : xmlDate;

// The proof goes to the court as its SIMOWebService expects it; the court admits it once it has
// recorded the request, so it is sent again (at most 40 times, half a second apart) until admitted.
async Task DeliverProof(Publication p)
{
    XNamespace svc = "http://service.example/";
    string D(DateTime d) => d.ToString("yyyy-MM-dd HH:mm:ss");
    var text = $"Dovada publicarii nr. {p.NumarDovada} din {p.DataDovada:dd.MM.yyyy}: {p.TipulCererii} in dosarul {p.NumarDosar} ({p.Instanta}), " +
               $"debitor {p.Debitor}, publicata in Buletinul procedurilor de insolventa nr. {p.NumarBuletin} din {p.DataBuletin:dd.MM.yyyy}.";
    var envelope = new XDocument(new XElement(soap + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", soap), new XElement(soap + "Body",
        new XElement(svc + "DovadaPublicareOperation", new XElement(svc + "request",
            new XElement("NumarInregistrare", p.NumarInregistrare), new XElement("DataInregistrare", D(p.DataInregistrare)),
            new XElement("CodInstanta", p.Instanta), new XElement("CodSectie", p.Sectie), new XElement("NumarDosarInstanta", p.NumarDosar),
            new XElement("Debitor", new XElement("Nume", p.Debitor), new XElement("CodUnic", p.Cui), new XElement("AnNumarRegistru", p.J)),
            new XElement("ActProcedural", new XElement("TipAct", p.TipulCererii), new XElement("NumarAct", p.Fisier)),
            new XElement("Buletin", new XElement("NumarBuletin", p.NumarBuletin), new XElement("DataBuletin", D(p.DataBuletin))),
            new XElement("DataTransmiterii", D(DateTime.Now)), new XElement("IDMesajInitial", p.IdTranzactie),
            new XElement("NumarDovada", p.NumarDovada), new XElement("DataDovada", D(p.DataDovada)),
            new XElement("Dovada", Convert.ToBase64String(Pdf(text))))))));
    for (int i = 0; i < 40; i++)
    {
        await Task.Delay(500);
        try
        {
            var msg = new HttpRequestMessage(HttpMethod.Post, court) { Content = new StringContent(envelope.ToString(), Encoding.UTF8, "text/xml") };
            msg.Headers.Add("SOAPAction", "\"http://service.example/DovadaPublicareOperation\"");
            var answer = await (await http.SendAsync(msg)).Content.ReadAsStringAsync();
            if (answer.Contains("<Admis")) { Console.WriteLine($"proof {p.NumarDovada} delivered"); return; }
            Console.WriteLine($"proof {p.NumarDovada} not admitted yet: {answer}");
        }
        catch (Exception ex) { Console.WriteLine($"proof {p.NumarDovada}: {ex.Message}"); }
    }
}

// A one-page PDF holding the text (Helvetica, letters without diacritics).
static byte[] Pdf(string text)
{
    var plain = new string(text.Normalize(NormalizationForm.FormD).Where(ch => ch < 128).ToArray()).Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");
    var lines = new List<string>();
    foreach (var word in plain.Split(' '))
        if (lines.Count > 0 && lines[^1].Length + word.Length < 90) lines[^1] += " " + word; else lines.Add(word);
    var content = "BT /F1 11 Tf 50 780 Td 14 TL " + string.Join(" ", lines.Select(l => $"({l}) '")) + " ET";
    var objects = new[] { "<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
        "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
        "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>", $"<< /Length {content.Length} >>\nstream\n{content}\nendstream" };
    var pdf = new StringBuilder("%PDF-1.4\n");
    var offsets = new List<int>();
    for (int i = 0; i < objects.Length; i++) { offsets.Add(pdf.Length); pdf.Append($"{i + 1} 0 obj\n{objects[i]}\nendobj\n"); }
    int xref = pdf.Length;
    pdf.Append($"xref\n0 {objects.Length + 1}\n0000000000 65535 f \n");
    foreach (var o in offsets) pdf.Append($"{o:D10} 00000 n \n");
    pdf.Append($"trailer\n<< /Size {objects.Length + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
    return Encoding.ASCII.GetBytes(pdf.ToString());
}

static void Reply(HttpListenerContext ctx, int status, string type, string text)
{
    var bytes = Encoding.UTF8.GetBytes(text);
    ctx.Response.StatusCode = status;
    ctx.Response.ContentType = type;
    ctx.Response.ContentLength64 = bytes.Length;
    ctx.Response.OutputStream.Write(bytes);
    ctx.Response.Close();
}

class Publication
{
    public int NumarInregistrare, NumarBuletin, NumarDovada;
    public DateTime DataInregistrare, DataBuletin, DataDovada;
    public Guid IdTranzactie;
    public string NumarDosar, Instanta, Sectie, Debitor, Cui, J, TipulCererii, Fisier, VizualizataDe;
}
