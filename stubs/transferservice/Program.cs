// Stand-in for the transfer service of the institutions' network, which can't be had. One process
// on 127.0.0.1, set from the site's Web.config:
//   the request router (Router.cs)   hosts 017's Remoter on tcp portNumber; a court's request for a
//                                    dossier of another court (dosar_transfer.aspx) is fetched from
//                                    that court and written into the requesting one;
//   the delivery (Delivery.cs)       takes the packages of the output log with 016's DataTransporter
//                                    and hands each to the data-transfer web service at its
//                                    TargetIP, then tells the sending court what became of it;
//   the network's web service        (Network.cs) on the port of wsDataTransfer.Service, the
//                                    address (ECRIS_appserver) of every institution on this
//                                    machine: what goes to a court is passed to the court's own
//                                    service in the site, what goes to a partner institution is
//                                    answered by its stand-in (Partners.cs: probation service,
//                                    penitentiary, prosecutor's office).
// Usage: mono TransferService.exe <site folder> <site address, http://127.0.0.1:8090/>
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace TransferService
{
    static class Program
    {
        public static string ConnectionString, ArchiveConnectionString, ConfigFile;

        static void Main(string[] args)
        {
            string site = args[0], siteUrl = args[1].TrimEnd('/') + "/";
            XDocument config = XDocument.Load(Path.Combine(site, "Web.config"));
            Func<string, string> setting = key => (string)config.Descendants("appSettings").Elements("add").First(e => (string)e.Attribute("key") == key).Attribute("value");
            Func<string, string> connection = name => (string)config.Descendants("connectionStrings").Elements("add").First(e => (string)e.Attribute("name") == name).Attribute("connectionString");
            ConnectionString = connection("ConnectionString");
            ArchiveConnectionString = connection("ConnectionStringArchive");
            ConfigFile = Path.Combine(site, "ECRISDataTransferWebService", "Config", "configurare.xml");
            int routerPort = int.Parse(setting("portNumber"));
            Uri network = new Uri(setting("wsDataTransfer.Service"));

            Network.Start(network.Port, siteUrl + "ECRISDataTransferWebService/DataTransferWS.asmx");
            Router.Start(routerPort);
            Console.WriteLine("transfer service: router on tcp {0}, network web service on 127.0.0.1:{1}, courts at {2}", routerPort, network.Port, siteUrl);
            Delivery.Run();
        }

        public static void Log(string message)
        {
            Console.WriteLine("{0:HH:mm:ss} {1}", DateTime.Now, message);
        }
    }
}
