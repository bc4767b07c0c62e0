// Stand-in for Microsoft SQL Server: listens on TCP (TDS) and runs T-SQL on PostgreSQL.
//   SqlServer serve                     run the listener (address and port from sqlserver.json)
//   SqlServer load [-v] [-d DB] [--drop] FILE...  run T-SQL script files, each starting in database DB
//                                       (batches split on GO lines; -v prints the results)
//   SqlServer load --exists             exit code 0 when databases were already loaded
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.Json;
using System.Text.RegularExpressions;
using SqlServerStandIn;

Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
var settings = Settings.Load();
var engine = new Engine(settings);
engine.Init();
string verb = args.Length > 0 ? args[0] : "serve";
if (verb == "load")
{
    var o = new ConsoleOutput();
    using var s = engine.Open(o);
    s.Login(null);
    var files = args.Skip(1).ToList();
    o.Verbose = files.Remove("-v");
    int di = files.IndexOf("-d");
    string dbName = di >= 0 ? files[di + 1] : null;
    if (di >= 0) files.RemoveRange(di, 2);
    if (files.Remove("--exists")) return s.Scalar("SELECT 1 FROM public.tsql_modules LIMIT 1") != null ? 0 : 1;
    if (files.Remove("--drop"))
        foreach (var db in s.Scalar("SELECT string_agg(nspname, ',') FROM pg_namespace WHERE nspname NOT IN ('public', 'master', 'information_schema') AND nspname NOT LIKE 'pg\\_%'") is string list ? list.Split(',') : Array.Empty<string>())
            s.Batch($"DROP DATABASE [{db}]");
    foreach (var file in files)
    {
        Console.WriteLine("load " + Path.GetFileName(file));
        try { s.Login(dbName); } catch (TsqlError) { s.Login(null); }
        foreach (var batch in Regex.Split(File.ReadAllText(file), @"^\s*GO\s*(?:--[^\n]*)?$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
            if (batch.Trim().Length > 0) s.Batch(batch);
    }
    return o.Errors == 0 ? 0 : 1;
}
var listener = new TcpListener(IPAddress.Parse(settings.Address), settings.Port);
listener.Start();
Console.WriteLine($"SQL Server stand-in listening on {settings.Address},{settings.Port}");
while (true)
{
    var client = listener.AcceptTcpClient();
    client.NoDelay = true;
    new Thread(() => new TdsConnection(client.GetStream(), engine).Run()) { IsBackground = true }.Start();
}

namespace SqlServerStandIn
{
    sealed class Settings
    {
        public string Address { get; set; } = "127.0.0.1";
        public int Port { get; set; } = 1433;
        public string Postgres { get; set; }
        public string PgBin { get; set; } = "/usr/lib/postgresql/15/bin";
        public string DateFormat { get; set; } = "dmy";
        public int DateFirst { get; set; } = 1;
        public string DefaultDatabase { get; set; } = "master";
        /// <summary>The default backup folder, where a relative BACKUP ... TO DISK path goes; relative to the settings file's folder.</summary>
        public string BackupDirectory { get; set; } = ".";
        [System.Text.Json.Serialization.JsonIgnore] public string Folder { get; set; }

        public static Settings Load()
        {
            string file = File.Exists("sqlserver.json") ? "sqlserver.json" : Path.Combine(AppContext.BaseDirectory, "sqlserver.json");
            var s = JsonSerializer.Deserialize<Settings>(File.ReadAllText(file), new JsonSerializerOptions { PropertyNameCaseInsensitive = true });
            s.Folder = Path.GetDirectoryName(Path.GetFullPath(file));
            return s;
        }
    }
}
