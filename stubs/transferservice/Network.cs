// The data-transfer web service of the institutions on this machine (SOAP 1.1, the operations of
// 016's wsDataTransfer proxy and of the courts' NotifyTransferStatus), and the calls the service
// makes to an institution's one at http://<ECRIS_appserver>/ECRISDataTransferWebService/DataTransferWS.asmx.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Net;
using System.Threading;
using System.Web.Services;
using System.Web.Services.Description;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Serialization;
using DataTransferUtilities;

namespace TransferService
{
    static class Network
    {
        const string Soap = "http://schemas.xmlsoap.org/soap/envelope/", Ns = "http://tempuri.org/";
        static string courts;
        static readonly Dictionary<string, XmlSerializer> serializers = new Dictionary<string, XmlSerializer>();

        public static string Key()
        {
            return new DataTransporter(Program.ConnectionString).GetEncryptionKey();
        }

        public static string Url(string address)
        {
            return "http://" + address + "/ECRISDataTransferWebService/DataTransferWS.asmx";
        }

        // The institution a DataIdentity ("Source->Target:Kind:") goes to.
        public static string Target(string identity)
        {
            int from = identity.IndexOf("->") + 2;
            return identity.Substring(from, identity.IndexOf(':', from) - from);
        }

        public static DataSet Call(string address, DataSet packedBody, DataSet packedMeta)
        {
            var service = new DataTransferUtilities.wsDataTransfer.Service { Url = Url(address), Timeout = 120000 };
            return service.CallRemoteFunction(packedBody, packedMeta);
        }

        public static void NotifyStatus(string address, DataSet packedBody, DataSet packedMeta, int status)
        {
            new StatusClient { Url = Url(address), Timeout = 120000 }.NotifyTransferStatus(packedBody, packedMeta, status);
        }

        // A package of this machine's institutions: sent and answered with the network's key.
        public static DataSet Send(string identity, string sourceAddress, string targetAddress, DataSet data)
        {
            string key = Key();
            var meta = new clMetaData(identity, targetAddress, sourceAddress, DateTime.Now, Guid.NewGuid(), key);
            return new clBodyData(Call(targetAddress, new clBodyData(data, key).PackedDataSet, meta.PackedMetaData), key).UnpackedDataSet;
        }

        public static void Start(int port, string courtsService)
        {
            courts = courtsService;
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
            listener.Start();
            new Thread(() =>
            {
                while (true)
                {
                    HttpListenerContext ctx = listener.GetContext();
                    ThreadPool.QueueUserWorkItem(_ => Handle(ctx));
                }
            }) { IsBackground = true }.Start();
        }

        static void Handle(HttpListenerContext ctx)
        {
            try
            {
                var request = new MemoryStream();
                ctx.Request.InputStream.CopyTo(request);
                var doc = new XmlDocument();
                doc.Load(new MemoryStream(request.ToArray()));
                XmlElement op = null;
                foreach (XmlNode n in doc.GetElementsByTagName("Body", Soap)[0].ChildNodes)
                    if (n is XmlElement) { op = (XmlElement)n; break; }
                if (op.LocalName == "CallRemoteFunction")
                {
                    string key = Key();
                    var meta = new clMetaData(Read(op, "PackedMetaData"), key);
                    if (Partners.Answers(Target(meta.DataIdentity)))
                    {
                        DataSet answer = Partners.Receive(meta, new clBodyData(Read(op, "PackedBodyData"), key));
                        Reply(ctx, 200, w => Write(w, "CallRemoteFunctionResult", new clBodyData(answer ?? DataEncryptionUtilities.CreateMessage(0, meta.DataIdentity), key).PackedDataSet));
                        return;
                    }
                }
                Forward(ctx, request.ToArray());
            }
            catch (Exception ex)
            {
                Program.Log("network web service: " + ex);
                Exception inner = ex is SoapException || ex.InnerException == null ? ex : ex.InnerException;
                Reply(ctx, 500, w =>
                {
                    w.WriteStartElement("soap", "Fault", Soap);
                    w.WriteElementString("faultcode", "soap:Server");
                    w.WriteElementString("faultstring", inner.Message);
                    w.WriteEndElement();
                });
            }
        }

        // What goes to a court goes to the courts' own service in the site, as it came.
        static void Forward(HttpListenerContext ctx, byte[] request)
        {
            var call = (HttpWebRequest)WebRequest.Create(courts);
            call.Method = "POST";
            call.ContentType = ctx.Request.ContentType;
            call.Headers["SOAPAction"] = ctx.Request.Headers["SOAPAction"];
            call.Timeout = 120000;
            // A connection the site's server left idle may be closed under it: each call opens its own.
            call.KeepAlive = false;
            using (Stream s = call.GetRequestStream()) s.Write(request, 0, request.Length);
            HttpWebResponse response;
            try { response = (HttpWebResponse)call.GetResponse(); }
            catch (WebException ex) when (ex.Response != null) { response = (HttpWebResponse)ex.Response; }
            using (response)
            {
                ctx.Response.StatusCode = (int)response.StatusCode;
                ctx.Response.ContentType = response.ContentType;
                response.GetResponseStream().CopyTo(ctx.Response.OutputStream);
                ctx.Response.Close();
            }
        }

        static XmlSerializer Serializer(string name)
        {
            lock (serializers)
            {
                XmlSerializer s;
                if (!serializers.TryGetValue(name, out s))
                    serializers[name] = s = new XmlSerializer(typeof(DataSet), new XmlRootAttribute(name) { Namespace = Ns });
                return s;
            }
        }

        static DataSet Read(XmlElement op, string name)
        {
            return (DataSet)Serializer(name).Deserialize(new XmlNodeReader(op[name, Ns]));
        }

        static void Write(XmlWriter w, string name, DataSet ds)
        {
            w.WriteStartElement("CallRemoteFunctionResponse", Ns);
            Serializer(name).Serialize(w, ds);
            w.WriteEndElement();
        }

        static void Reply(HttpListenerContext ctx, int status, Action<XmlWriter> body)
        {
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = "text/xml; charset=utf-8";
            using (XmlWriter w = XmlWriter.Create(ctx.Response.OutputStream, new XmlWriterSettings { Encoding = new System.Text.UTF8Encoding(false) }))
            {
                w.WriteStartElement("soap", "Envelope", Soap);
                w.WriteStartElement("soap", "Body", Soap);
                body(w);
                w.WriteEndElement();
                w.WriteEndElement();
            }
            ctx.Response.Close();
        }
    }

    // The courts' operation that tells them what became of a package they sent.
    [WebServiceBinding(Name = "ServiceSoap", Namespace = "http://tempuri.org/")]
    class StatusClient : SoapHttpClientProtocol
    {
        [SoapDocumentMethod("http://tempuri.org/NotifyTransferStatus", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/", Use = SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public void NotifyTransferStatus(DataSet PackedBodyData, DataSet PackedMetaData, int Status)
        {
            Invoke("NotifyTransferStatus", new object[] { PackedBodyData, PackedMetaData, Status });
        }
    }
}
