using System;
using System.Configuration;

using ECRIS.Court.DAL;
using ECRIS.Court.Entities;

namespace ECRIS.Court.BusinessLogic
{
	/// <summary>
	/// Static facade over SqlClientIxridex for trade register requests and the proofs of publication
	/// returned for them. Each call opens its own client and holds no state.
	/// </summary>
	public class IxridexController
	{
		static int _defaultTimeout = 0;

		public static bool DossierIsIxridexEnabled(long id_dosar)
		{
			SqlClientIxridex client = new SqlClientIxridex();
			return client.DossierIsIxridexEnabled(id_dosar);
		}

        public static void AdaugaCerere(long id_dosar, Guid id_mesaj, BPIStatusCerere status, BPITipCerere tip, DateTime dataCreare, byte[] cerere)
		{
			SqlClientIxridex client = new SqlClientIxridex();
            client.AdaugaCerere(id_dosar, id_mesaj, status, tip, dataCreare, cerere);
		}
        public static void AdaugaDovada(int numarInregistrare, DateTime dataInregistrare, int numarPublicare, DateTime dataPublicare, DateTime dataTransmitere, int numarDovada, DateTime dataDovada, Guid idMesajOriginal, byte[] dovada)
		{
			SqlClientIxridex client = new SqlClientIxridex();
            bool updated = client.AdaugaDovada(numarInregistrare, dataInregistrare, numarPublicare, dataPublicare, dataTransmitere, numarDovada, dataDovada, idMesajOriginal, dovada);
			// A false result means no stored request matched the proof, so the error is raised
			// here rather than dropping the proof without notice.
			if(!updated) throw new ApplicationException("Nu s-a putut adauga dovada (nu s-a gasit cererea corespunzatoare dovezii primite).");
		}

		public static int DefaultTimeout
        {
			get
            {
                // Zero marks "not read yet", so the setting is parsed on first use and cached. A
                // missing "IXRIDEXClientTimeout" key or a non-numeric value makes int.Parse throw on
                // every read. A configured value of 0 is parsed again on every call.
                if (_defaultTimeout == 0)
                    _defaultTimeout = int.Parse(ConfigurationManager.AppSettings["IXRIDEXClientTimeout"]);

				return _defaultTimeout;
			}
		}
	}
}
