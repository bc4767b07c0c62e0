// Makes the site's dbobjects.dat and dbobjupd.dat, which SystemController.Initialize reads at the
// start, with the project's own EncryptionController and key: the MD5 hash of the code of every
// view, function and procedure that database/*.sql creates in the site's database (the one of its
// ConnectionString; whitespace left out, as SystemController hashes it), and the time of this update.
// scripts/start.sh builds it with mcs and runs: mono dbobjects.exe <database folder> <site root>
using System;
using System.IO;
using System.Data.SqlClient;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using ECRIS.Court.BusinessLogic;

class DbObjects
{
    static void Main(string[] args)
    {
        byte[] key = (byte[])typeof(SystemController).GetField("_sysbytes", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
        EncryptionController ec = new EncryptionController();
        DbObjectsHash hashes = new DbObjectsHash();
        XmlDocument config = new XmlDocument();
        config.Load(Path.Combine(args[1], "Web.config"));
        string site = new SqlConnectionStringBuilder(config.SelectSingleNode("//connectionStrings/add[@name='ConnectionString']/@connectionString").Value).InitialCatalog;
        Regex use = new Regex(@"^\s*USE\s+\[?(\w+)\]?\s*$", RegexOptions.IgnoreCase | RegexOptions.Multiline);
        Regex create = new Regex(@"\bCREATE\s+(VIEW|PROCEDURE|PROC|FUNCTION)\s+(?:\[?dbo\]?\.)?\[?(\w+)", RegexOptions.IgnoreCase);
        foreach (string file in Directory.GetFiles(args[0], "*.sql"))
        {
            string db = "master";
            foreach (string batch in Regex.Split(File.ReadAllText(file), @"^\s*GO\s*(?:--[^\n]*)?$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
            {
                Match u = use.Match(batch);
                if (u.Success) db = u.Groups[1].Value;
                Match m = create.Match(batch);
                if (!m.Success || !db.Equals(site, StringComparison.OrdinalIgnoreCase)) continue;
                string kind = m.Groups[1].Value.ToUpper();
                string type = kind == "VIEW" ? "V" : kind.StartsWith("PROC") ? "P"
                    : Regex.IsMatch(batch, @"RETURNS\s+TABLE", RegexOptions.IgnoreCase) ? "IF"
                    : Regex.IsMatch(batch, @"RETURNS\s+@", RegexOptions.IgnoreCase) ? "TF" : "FN";
                hashes.Hashes.Rows.Add(m.Groups[2].Value, type, ec.CalculateMD5Hash(Regex.Replace(batch.Trim(), @"\s*", string.Empty)));
            }
        }
        MemoryStream xml = new MemoryStream();
        hashes.WriteXml(xml);
        File.WriteAllBytes(Path.Combine(args[1], "dbobjects.dat"), ec.Encrypt(key, xml.ToArray()));
        string now = XmlConvert.ToString(DateTime.Now, XmlDateTimeSerializationMode.Local);
        File.WriteAllBytes(Path.Combine(args[1], "dbobjupd.dat"), ec.Encrypt(key, Encoding.ASCII.GetBytes(now)));
    }
}
