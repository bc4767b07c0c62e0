/*
 * Detects database objects whose code changed since the last recorded update by comparing hashes
 * of their current code with a stored hash list. Initialize records the web application folder and
 * then runs SetUp, which decrypts the hash list into a shared DbObjectsHash unless the folder
 * marks a development environment. It must run first, because every file path here is built from
 * that folder. GetChangedDbObjectsSinceUpdate asks the database for objects altered since the
 * decrypted last-update time, hashes each one's whitespace-free code and reports those that
 * differ. All state is static and shared by every instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using System.IO;
using System.Security.Cryptography;
using System.Web;
using System.Xml;

using log4net;

using ECRIS.Court.DAL;

namespace ECRIS.Court.BusinessLogic
{
    /// <summary>
    /// Summary description for SystemController
    /// </summary>
    public class SystemController
    {
        /// <summary>
        /// Filled on the first read of LastUpdateTime; the update-time file is not read again while
        /// the process runs.
        /// </summary>
        private static DateTime? _lastUpdateTime = null;
        private static bool? _isDevelopmentEnvironment = null;

        /// <summary>
        /// Left null in a development environment, where SetUp returns early;
        /// GetChangedDbObjectsSinceUpdate returns before using it in that case.
        /// </summary>
        private static DbObjectsHash _objectsHash = null;

        private static string _webAppFolder = null;

        private static string _sysstr = "REPLACE_WITH_32_CHAR_SYSTEM_KEY!";
        /// <summary>
        /// The ASCII bytes of the string above, used as the key when decrypting both the
        /// update-time file and the hash list.
        /// </summary>
        private static byte[] _sysbytes = System.Text.Encoding.ASCII.GetBytes(_sysstr);

        public static void Initialize(string webAppFolder)
        {
            WebAppFolder = webAppFolder;
            SetUp();
        }

        public static DateTime LastUpdateTime
        {
            get
            {
                if (!_lastUpdateTime.HasValue)
                {
                    var encryptedTime = File.ReadAllBytes(Path.Combine(WebAppFolder, "dbobjupd.dat"));

                    EncryptionController encryptionController = new EncryptionController();
                    var dec = encryptionController.Decrypt(_sysbytes, encryptedTime);

                    // The decrypted bytes are read as ASCII text in XML date format and
                    // interpreted as local time.
                    _lastUpdateTime = XmlConvert.ToDateTime(System.Text.Encoding.ASCII.GetString(dec), XmlDateTimeSerializationMode.Local);
                }

                return _lastUpdateTime.Value;
            }
        }

        public List<string> GetChangedDbObjectsSinceUpdate()
        {
            List<string> changedDbObjects = new List<string>();

            if (IsDevelopmentEnvironment)
            {
                return changedDbObjects;
            }

            SqlClientSystem sc = new SqlClientSystem();
            var changes = sc.GetChangedDatabaseCode(LastUpdateTime);

            // More than 20 changed objects aborts the check with an ApplicationException whose
            // message carries the count; 21 rows throw, while 20 are checked one by one.
            if (changes.Tables[0].Rows.Count > 20)
            {
                throw new ApplicationException(String.Format("Un numar de {0} obiecte din baza de date au fost modificate de la ultimul update. Contactati administratorul.", changes.Tables[0].Rows.Count));
            }

            foreach (DataRow drow in changes.Tables[0].Rows)
            {
                string objectName = drow["name"].ToString();
                string objectType = drow["type"].ToString();

                string objectHash = GetDbObjectHash(objectName);

                // An object missing from the stored list gives null and is not reported. Only a
                // known object whose hash differs is added, formatted as "[type] name".
                var hash = _objectsHash.Hashes.FindByObjectNameObjectType(objectName, objectType);

                if (hash != null && hash.Hash != objectHash)
                {
                    changedDbObjects.Add(string.Format("[{1}] {0}", drow["name"].ToString(), drow["type"].ToString()));
                }
            }

            return changedDbObjects;
        }

        public static bool IsDevelopmentEnvironment
        {
            get
            {
                if (!_isDevelopmentEnvironment.HasValue)
                {
                    _isDevelopmentEnvironment = DevelopmentEnvironmentCheck();
                }

                return _isDevelopmentEnvironment.Value;
            }
        }

        private static string WebAppFolder
        {
            get
            {
                return _webAppFolder;
            }

            set
            {
                _webAppFolder = value;
            }
        }

        private static string GetDbObjectHash(string objectName)
        {
            SqlClientSystem sc = new SqlClientSystem();
            var ec = new EncryptionController();
            
            var code = sc.GetDatabaseObjectCode(objectName);

            // The pattern \s* strips all whitespace before hashing, so changes to spacing or line
            // breaks alone keep the same MD5.
            code = System.Text.RegularExpressions.Regex.Replace(code, @"\s*", string.Empty);
            
            return ec.CalculateMD5Hash(code);
        }

        /// <summary>
        /// Both files must exist in the web app folder. The second file, decrypted with the first
        /// as the key, must read in ASCII as one fixed sentence; otherwise the result is false.
        /// </summary>
        private static bool DevelopmentEnvironmentCheck()
        {
            var devKeyFile = Path.Combine(WebAppFolder, "development.key.exclude");
            var encryptedDevKeyFile = Path.Combine(WebAppFolder, "devcheck.dat.exclude");

            if (!File.Exists(devKeyFile) || !File.Exists(encryptedDevKeyFile))
            {
                return false;
            }

            var key = File.ReadAllBytes(devKeyFile);
            var encInfo = File.ReadAllBytes(encryptedDevKeyFile);

            EncryptionController ec = new EncryptionController();

            var info = ec.Decrypt(key, encInfo);

            var str = System.Text.Encoding.ASCII.GetString(info);

            if (str == "This is a development environment. Certain things should 'just work' :)")
            {
                return true;
            }

            return false;
        }

        private static void SetUp()
        {
            if (IsDevelopmentEnvironment)
            {
                return;
            }

            _objectsHash = new DbObjectsHash();

            var encxmldata = File.ReadAllBytes(Path.Combine(WebAppFolder, "dbobjects.dat"));

            EncryptionController ec = new EncryptionController();
            var xmldata = ec.Decrypt(_sysbytes, encxmldata);

            using (var ms = new MemoryStream(xmldata))
            {
                // IgnoreSchema loads the decrypted XML into the typed DataSet's existing schema,
                // so data that does not fit that schema is not loaded.
                _objectsHash.ReadXml(ms, XmlReadMode.IgnoreSchema);
            }
        }
    }
}
