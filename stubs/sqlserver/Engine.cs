// Part of the SQL Server stand-in: sessions and the T-SQL interpreter. Batches, procedures and
// dynamic SQL run statement by statement; each data statement is translated and run on PostgreSQL.
using System.Collections.Concurrent;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using Npgsql;

namespace SqlServerStandIn;

sealed class TsqlError : Exception
{
    public int Number, Severity, State, Line; public string Procedure; public bool Abort;
    readonly string msg;
    public override string Message => msg;
    public TsqlError(int number, int severity, int state, string message) { Number = number; Severity = severity; State = state; msg = message; }

    public static TsqlError From(Exception ex)
    {
        if (ex is TsqlError t) return t;
        if (ex is PostgresException pe)
        {
            int n = pe.SqlState switch
            {
                "23505" => 2627, "23503" => 547, "23514" => 547, "23502" => 515, "22012" => 8134, "22001" => 8152, "22003" => 8115,
                "22P02" or "22007" or "22008" or "22023" => 245, "42P01" => 208, "42703" => 207, "42883" => 4121, "42601" => 102,
                "21000" => 512, "40P01" => 1205, "42P07" => 2714, "42710" => 2714, "3F000" => 2760, "42P06" => 1801, _ => 0
            };
            return new TsqlError(n, 16, 1, pe.MessageText + (pe.Detail != null ? " " + pe.Detail : ""));
        }
        if (ex is FormatException or InvalidCastException or OverflowException) return new TsqlError(245, 16, 1, "Conversion failed: " + ex.Message);
        return new TsqlError(0, 16, 1, ex.Message);
    }
}

sealed class ResultSet { public List<string> Names = new(); public List<Type> Types = new(); public List<object[]> Rows = new(); }

/// <summary>Where a session's results, messages and state changes go (TDS tokens, the console, a capture).</summary>
class Output
{
    public virtual void Rows(ResultSet rs) { }
    public virtual void Done(int kind, bool count, long rows, ushort curCmd, bool error) { }
    public virtual void Message(TsqlError e) { }
    public virtual void ReturnStatus(int v) { }
    public virtual void Tran(int type) { }
    public virtual void Database(string newDb, string oldDb) { }
}

sealed class ConsoleOutput : Output
{
    public int Errors; public bool Verbose;
    public override void Rows(ResultSet rs)
    {
        if (!Verbose) return;
        Console.WriteLine(string.Join(" | ", rs.Names.Select((n, i) => n + ":" + rs.Types[i].Name)));
        foreach (var r in rs.Rows) Console.WriteLine(string.Join(" | ", r.Select(v => v == null ? "NULL" : DataType.Text(v))));
    }
    public override void Message(TsqlError e)
    {
        if (e.Severity > 10) { Errors++; Console.Error.WriteLine($"Msg {e.Number}, Level {e.Severity}, State {e.State}{(e.Procedure != null ? ", Procedure " + e.Procedure : "")}: {e.Message}"); }
        else if (e.Number == 0) Console.WriteLine(e.Message);
    }
}

/// <summary>Collects the result sets of INSERT ... EXEC; messages go on to the real output.</summary>
sealed class CaptureOutput : Output
{
    readonly Output inner; public readonly List<ResultSet> Sets = new();
    public CaptureOutput(Output o) { inner = o; }
    public override void Rows(ResultSet rs) => Sets.Add(rs);
    public override void Message(TsqlError e) => inner.Message(e);
    public override void Tran(int type) => inner.Tran(type);
}

/// <summary>A declared T-SQL type, converting values to it and writing them as PostgreSQL literals.</summary>
sealed class DataType
{
    public string Kind = "string", Pg = "text"; public int Len = -1, Scale;
    public static readonly DataType Any = new() { Kind = "any" };

    public static DataType Of(DataTypeReference d)
    {
        var t = new DataType { Pg = Sql.PgType(d) };
        t.Kind = t.Pg switch
        {
            "integer" => "int", "bigint" => "bigint", "smallint" => "smallint", "boolean" => "bit", "real" or "double precision" => "float",
            "timestamp(3)" or "timestamp" => "datetime", "date" => "date", "time" => "time", "bytea" => "binary", "uuid" => "guid",
            "citext" or "text" => "string", _ => t.Pg.StartsWith("numeric") ? "decimal" : "any"
        };
        if (t.Kind == "decimal") t.Scale = int.Parse(Regex.Match(t.Pg, @",(\d+)\)").Groups[1].Value);
        if (t.Kind == "string" && d is SqlDataTypeReference s && s.Parameters.Count > 0 && s.Parameters[0].LiteralType == LiteralType.Integer) t.Len = int.Parse(s.Parameters[0].Value);
        if (t.Kind == "string" && d is SqlDataTypeReference s2 && s2.Parameters.Count == 0 && s2.SqlDataTypeOption is SqlDataTypeOption.Char or SqlDataTypeOption.NChar) t.Len = 1;
        return t;
    }

    static readonly string[] DateFormats = { "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyyMMdd", "yyyyMMdd HH:mm:ss.FFF", "yyyy-MM-ddTHH:mm:ss.FFFFFFFK" };
    static readonly string[] Dmy = { "d/M/yyyy", "d/M/yyyy H:mm:ss", "d/M/yyyy H:mm", "d.M.yyyy", "d.M.yyyy H:mm:ss", "d.M.yyyy H:mm", "d-M-yyyy", "d-M-yyyy H:mm:ss", "d/M/yyyy h:mm:ss tt", "d.M.yyyy HH:mm:ss.FFF", "d/M/yyyy HH:mm:ss.FFF" };

    public static DateTime ParseDate(string s, bool dmy)
    {
        s = s.Trim();
        var inv = CultureInfo.InvariantCulture;
        if (DateTime.TryParseExact(s, DateFormats, inv, DateTimeStyles.AllowWhiteSpaces, out var d)) return d;
        var f = dmy ? Dmy : Dmy.Select(x => x.Replace("d/M", "M/d").Replace("d.M", "M.d").Replace("d-M", "M-d")).ToArray();
        if (DateTime.TryParseExact(s, f, inv, DateTimeStyles.AllowWhiteSpaces, out d)) return d;
        return DateTime.Parse(s, inv);
    }

    public static string Text(object v) => v switch
    {
        DateTime d => d.ToString("MMM ", CultureInfo.InvariantCulture) + d.Day.ToString().PadLeft(2) + d.ToString(" yyyy h:mmtt", CultureInfo.InvariantCulture),
        Guid g => g.ToString().ToUpperInvariant(), byte[] b => Encoding.UTF8.GetString(b), _ => TypeInfo.Text(v)
    };

    public object Convert(object v, bool dmy = true)
    {
        if (v == null || v is DBNull) return null;
        var inv = CultureInfo.InvariantCulture;
        switch (Kind)
        {
            case "int": case "bigint": case "smallint":
            {
                decimal d = v switch { bool b => b ? 1 : 0, string s => decimal.Parse(s.Trim(), NumberStyles.Float, inv), DateTime dt => (dt - new DateTime(1900, 1, 1)).Days, _ => System.Convert.ToDecimal(v, inv) };
                if (v is string s2 && s2.Trim().Contains('.')) throw new TsqlError(245, 16, 1, $"Conversion failed when converting the varchar value '{s2}' to data type {Kind}.");
                d = decimal.Truncate(d);
                return Kind == "int" ? (object)decimal.ToInt32(d) : Kind == "bigint" ? (object)decimal.ToInt64(d) : decimal.ToInt16(d);
            }
            case "bit": return v switch { bool b => b, string s => s.Trim() == "1" || s.Trim().Equals("true", StringComparison.OrdinalIgnoreCase) || (decimal.TryParse(s, NumberStyles.Float, inv, out var n) && n != 0), _ => System.Convert.ToDecimal(v, inv) != 0 };
            case "decimal": return Math.Round(v is string s3 ? decimal.Parse(s3.Trim(), NumberStyles.Float, inv) : v is bool b2 ? (b2 ? 1 : 0) : System.Convert.ToDecimal(v, inv), Scale, MidpointRounding.AwayFromZero);
            case "float": return v is string s4 ? double.Parse(s4.Trim(), inv) : System.Convert.ToDouble(v, inv);
            case "datetime": return v is DateTime d1 ? d1 : v is string s5 ? ParseDate(s5, dmy) : new DateTime(1900, 1, 1).AddDays(System.Convert.ToDouble(v, inv));
            case "date": return (v is DateTime d2 ? d2 : ParseDate(Text(v), dmy)).Date;
            case "time": return v is TimeSpan ? v : v is DateTime d3 ? d3.TimeOfDay : TimeSpan.Parse(Text(v), inv);
            case "guid": return v is Guid ? v : Guid.Parse(Text(v));
            case "binary": return v is byte[] ? v : Encoding.UTF8.GetBytes(Text(v));
            case "string": { var s = Text(v); return Len > 0 && s.Length > Len ? s[..Len] : s; }
        }
        return v;
    }

    public string Literal(object v) => v == null ? (Kind is "any" or "string" ? "NULL" : "NULL::" + Pg) : Lit(v);

    public static string Lit(object v)
    {
        var inv = CultureInfo.InvariantCulture;
        return v switch
        {
            null or DBNull => "NULL",
            bool b => b ? "true" : "false",
            int or short or byte => System.Convert.ToInt64(v) < 0 ? "(" + v + ")" : v.ToString(),
            long l => "(" + l + "::bigint)",
            decimal d => "(" + d.ToString(inv) + "::numeric)",
            double or float => "(" + System.Convert.ToDouble(v).ToString("R", inv) + "::float8)",
            DateTime t => "'" + t.ToString("yyyy-MM-dd HH:mm:ss.fff", inv) + "'::timestamp",
            TimeSpan ts => "'" + ts.ToString("c", inv) + "'::time",
            Guid g => "'" + g + "'::uuid",
            byte[] bytes => "'\\x" + System.Convert.ToHexString(bytes) + "'::bytea",
            _ => Sql.Lit(TypeInfo.Text(v))
        };
    }

    public static DataType ForValue(object v) => v switch
    {
        int => new DataType { Kind = "int", Pg = "integer" }, long => new DataType { Kind = "bigint", Pg = "bigint" },
        short or byte => new DataType { Kind = "smallint", Pg = "smallint" }, bool => new DataType { Kind = "bit", Pg = "boolean" },
        decimal d => new DataType { Kind = "decimal", Pg = "numeric", Scale = d.Scale }, double or float => new DataType { Kind = "float", Pg = "double precision" },
        DateTime => new DataType { Kind = "datetime", Pg = "timestamp(3)" }, Guid => new DataType { Kind = "guid", Pg = "uuid" },
        byte[] => new DataType { Kind = "binary", Pg = "bytea" }, _ => new DataType()
    };
}

sealed class Var { public DataType Type; public object Value; }
sealed class ReturnSignal : Exception { }
sealed class BreakSignal : Exception { }
sealed class ContinueSignal : Exception { }
sealed class BatchAbort : Exception { }
sealed class GotoSignal : Exception { public string Label; public GotoSignal(string l) { Label = l; } }
sealed class Cursor { public SelectStatement Select; public List<object[]> Rows; public int Pos; }
sealed class Arg { public string Name; public object Value; public bool Output, Default; public Action<object> Back; }

/// <summary>One scope of variables: a batch, a procedure call or a piece of dynamic SQL.</summary>
sealed class Frame : IScope
{
    public readonly Session S; public string Db; public readonly string Proc; public readonly int Depth; public readonly bool InProc;
    public readonly Dictionary<string, Var> Vars = new(StringComparer.OrdinalIgnoreCase);
    public readonly Dictionary<string, string> TableVars = new(StringComparer.OrdinalIgnoreCase);
    public readonly List<string> Temps = new();
    public TsqlError Caught; public int Return; public string Text;
    public Frame(Session s, string db, string proc, int depth, bool inProc) { S = s; Db = db; Proc = proc; Depth = depth; InProc = inProc; }

    string IScope.Db => Db;
    public int DateFirst => S.DateFirst;
    public Var Get(string name) => Vars.TryGetValue(name, out var v) ? v : throw new TsqlError(137, 15, 2, $"Must declare the scalar variable \"{name}\".");
    public string Var(string name) { var v = Get(name); return v.Type.Literal(v.Value); }
    public object Value(string name) => Vars.TryGetValue(name, out var v) ? v.Value : null;
    public string TableVar(string name) => TableVars.TryGetValue(name, out var t) ? t : throw new TsqlError(1087, 15, 2, $"Must declare the table variable \"{name}\".");
    public string Global(string name) => name switch
    {
        "@@ROWCOUNT" => S.RowCount.ToString(), "@@ERROR" => S.Error.ToString(), "@@IDENTITY" => "public.tsql_identity()",
        "@@TRANCOUNT" => S.TranCount.ToString(), "@@FETCH_STATUS" => "(" + S.FetchStatus + ")", "@@SPID" => "pg_backend_pid()",
        "@@VERSION" => "'Microsoft SQL Server 2019 (stand-in on PostgreSQL)'", "@@SERVERNAME" or "@@SERVICENAME" => "'SQLSTANDIN'",
        "@@DATEFIRST" => S.DateFirst.ToString(), "@@LANGUAGE" => "'us_english'", "@@NESTLEVEL" => Depth.ToString(), "@@PROCID" => "0",
        "@@MAX_PRECISION" => "38", "@@OPTIONS" => "0",
        _ => throw new TsqlError(195, 15, 10, $"'{name}' is not a recognized built-in function name.")
    };
    public string ErrorFunction(string name)
    {
        var e = Caught;
        if (e == null) return "NULL";
        return name switch
        {
            "ERROR_MESSAGE" => Sql.Lit(e.Message), "ERROR_NUMBER" => e.Number.ToString(), "ERROR_SEVERITY" => e.Severity.ToString(),
            "ERROR_STATE" => e.State.ToString(), "ERROR_LINE" => e.Line.ToString(), _ => e.Procedure == null ? "NULL" : Sql.Lit(e.Procedure)
        };
    }
}

/// <summary>The server: settings, the PostgreSQL data source, caches shared by all sessions.</summary>
sealed partial class Engine
{
    public readonly Settings Settings;
    public NpgsqlDataSource Pg;
    public readonly ConcurrentDictionary<string, string> Names = new();
    public readonly ConcurrentDictionary<string, bool> Tinyint = new();
    public readonly ConcurrentDictionary<string, TSqlStatement> Parsed = new();
    int nextId;
    public int NextId() => Interlocked.Increment(ref nextId);
    public Engine(Settings s) { Settings = s; }

    public void Init()
    {
        var b = new NpgsqlConnectionStringBuilder(Settings.Postgres);
        string db = b.Database;
        var admin = new NpgsqlConnectionStringBuilder(Settings.Postgres) { Database = "postgres", Pooling = false };
        using (var c = new NpgsqlConnection(admin.ConnectionString))
        {
            c.Open();
            using var q = new NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = @d", c);
            q.Parameters.AddWithValue("d", db);
            if (q.ExecuteScalar() == null) new NpgsqlCommand($"CREATE DATABASE {Sql.Id(db)} ENCODING 'UTF8' TEMPLATE template0", c).ExecuteNonQuery();
        }
        using (var c = new NpgsqlConnection(new NpgsqlConnectionStringBuilder(Settings.Postgres) { Pooling = false }.ConnectionString))
        {
            c.Open();
            var script = File.ReadAllText(Path.Combine(AppContext.BaseDirectory, "support.sql"));
            new NpgsqlCommand(script, c).ExecuteNonQuery();
            new NpgsqlCommand("CREATE SCHEMA IF NOT EXISTS master", c).ExecuteNonQuery();
        }
        Pg = new NpgsqlDataSourceBuilder(Settings.Postgres).Build();
        using var conn = Pg.OpenConnection();
        LoadNames(conn);
    }

    /// <summary>Reads the declared spellings of column names, and the tinyint columns, again when other processes (a load) added some.</summary>
    public void LoadNames(NpgsqlConnection conn)
    {
        if (Convert.ToInt32(new NpgsqlCommand("SELECT count(*) FROM public.tsql_tinyint", conn).ExecuteScalar()) != Tinyint.Count)
        {
            using var t = new NpgsqlCommand("SELECT lname FROM public.tsql_tinyint", conn).ExecuteReader();
            while (t.Read()) Tinyint[t.GetString(0)] = true;
        }
        if (Convert.ToInt32(new NpgsqlCommand("SELECT count(*) FROM public.tsql_names", conn).ExecuteScalar()) == Names.Count) return;
        using var r = new NpgsqlCommand("SELECT lname, name FROM public.tsql_names", conn).ExecuteReader();
        while (r.Read()) Names[r.GetString(0)] = r.GetString(1);
    }

    public Session Open(Output o)
    {
        try { return new Session(this, o); }
        catch (NpgsqlException) { NpgsqlConnection.ClearAllPools(); return new Session(this, o); }
    }

    public static IList<TSqlStatement> Parse(string text, out TsqlError error)
    {
        var frag = new TSql160Parser(true).Parse(new StringReader(text), out IList<ParseError> errors);
        error = null;
        if (errors.Count > 0)
        {
            // syntax that later versions dropped (BACKUP ... WITH MEDIAPASSWORD): SQL Server 2008's grammar
            var old = new TSql100Parser(true).Parse(new StringReader(text), out IList<ParseError> oldErrors);
            if (oldErrors.Count == 0) { frag = old; errors = oldErrors; }
        }
        if (errors.Count > 0)
        {
            var e = errors[0];
            error = new TsqlError(102, 15, 1, $"Incorrect syntax near line {e.Line}, column {e.Column}: {e.Message}") { Line = e.Line };
            return null;
        }
        return ((TSqlScript)frag).Batches.SelectMany(b => b.Statements).ToList();
    }
}

/// <summary>One client connection's state on one PostgreSQL connection.</summary>
sealed partial class Session : IDisposable
{
    public readonly Engine En; public Output Out; public NpgsqlConnection Pg;
    public string Db, LoginDb; public int TranCount, RowCount, Error, FetchStatus = -1, DateFirst, TryDepth;
    public bool NoCount, XactAbort; string dateFormat;
    readonly Dictionary<string, Cursor> cursors = new(StringComparer.OrdinalIgnoreCase);
    readonly HashSet<string> identityInsert = new();
    readonly HashSet<string> savepoints = new(StringComparer.OrdinalIgnoreCase);

    public Session(Engine en, Output o) { En = en; Out = o; Pg = en.Pg.OpenConnection(); Defaults(); }

    void Defaults()
    {
        NoCount = XactAbort = false; DateFirst = En.Settings.DateFirst; dateFormat = En.Settings.DateFormat;
        Exec($"SET DateStyle = 'ISO, {dateFormat.ToUpperInvariant()}'");
    }

    public void Dispose() { try { Pg.Dispose(); } catch { } }

    public void Login(string db)
    {
        if (string.IsNullOrEmpty(db)) db = En.Settings.DefaultDatabase;
        UseDb(db);
        LoginDb = Db;
        En.LoadNames(Pg);
    }

    void UseDb(string db)
    {
        db = db.Trim('[', ']').ToLowerInvariant();
        using var q = new NpgsqlCommand("SELECT 1 FROM pg_namespace WHERE nspname = @n", Pg);
        q.Parameters.AddWithValue("n", db);
        if (q.ExecuteScalar() == null || db is "public" or "pg_catalog" or "information_schema")
            throw new TsqlError(911, 16, 1, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
        Db = db;
        Exec($"SET search_path = {Sql.Id(db)}, public");
    }

    public void Reset(bool keepTran)
    {
        if (!keepTran && TranCount > 0) { Exec("ROLLBACK"); TranCount = 0; }
        if (TranCount == 0) Exec("DISCARD TEMP");
        cursors.Clear(); identityInsert.Clear();
        Defaults();
        if (Db != LoginDb) UseDb(LoginDb);
    }

    static readonly bool Debug = Environment.GetEnvironmentVariable("SQLSTANDIN_DEBUG") == "1";

    public volatile bool Cancelled;
    NpgsqlCommand current;

    /// <summary>The client sent an attention: the running command is cancelled and the batch stops.</summary>
    public void Cancel()
    {
        Cancelled = true;
        try { current?.Cancel(); } catch (Exception) { }
    }

    public int Exec(string sql)
    {
        using var c = new NpgsqlCommand(sql, Pg) { CommandTimeout = 0 };
        current = c;
        try { return c.ExecuteNonQuery(); } finally { current = null; }
    }

    /// <summary>Runs one translated statement; returns the rows it affected and its result set, if any.</summary>
    public long Run(string sql, Dictionary<string, string> names, out ResultSet rs)
    {
        rs = null;
        using var c = new NpgsqlCommand(sql, Pg) { CommandTimeout = 0 };
        NpgsqlDataReader r;
        current = c;
        try { r = c.ExecuteReader(); }
        catch (PostgresException) when (Debug) { Console.Error.WriteLine("-- failed: " + sql); throw; }
        using var _ = r;
        try { return Read(r, names, out rs); } finally { current = null; }
    }

    long Read(NpgsqlDataReader r, Dictionary<string, string> names, out ResultSet rs)
    {
        rs = null;
        if (r.FieldCount == 0) return r.RecordsAffected;
        rs = new ResultSet();
        for (int i = 0; i < r.FieldCount; i++)
        {
            string n = r.GetName(i);
            rs.Names.Add(n == "?column?" ? "" : names != null && names.TryGetValue(n, out var s) ? s : En.Names.TryGetValue(n, out s) ? s : n);
            var t = r.GetFieldType(i);
            if (t == typeof(short) && En.Tinyint.ContainsKey(n)) t = typeof(byte);
            rs.Types.Add(t == typeof(DateTimeOffset) || t == typeof(DateOnly) ? typeof(DateTime) : t == typeof(TimeOnly) ? typeof(TimeSpan) : t);
        }
        while (r.Read())
        {
            var row = new object[r.FieldCount];
            for (int i = 0; i < row.Length; i++)
            {
                object v;
                try { v = r.IsDBNull(i) ? null : r.GetValue(i); }
                catch (InvalidCastException) { v = r.GetFieldValue<string>(i); rs.Types[i] = typeof(string); }
                if (v is short sh && rs.Types[i] == typeof(byte)) v = (byte)sh;
                row[i] = v switch { DateTimeOffset o => o.LocalDateTime, DateOnly d => d.ToDateTime(TimeOnly.MinValue), TimeOnly t => t.ToTimeSpan(), _ => v };
            }
            rs.Rows.Add(row);
        }
        return r.RecordsAffected > 0 ? r.RecordsAffected : rs.Rows.Count;
    }

    public object Scalar(string sql)
    {
        Run(sql, null, out var rs);
        return rs == null || rs.Rows.Count == 0 ? null : rs.Rows[0][0];
    }

    // ---------------------------------------------------------------- entry points
    public void Batch(string text)
    {
        var stmts = Engine.Parse(text, out var err);
        if (err != null) { Out.Message(err); Out.Done(0, false, 0, 0, true); return; }
        var f = new Frame(this, Db, null, 0, false);
        RunFrame(f, stmts);
    }

    void RunFrame(Frame f, IList<TSqlStatement> stmts)
    {
        try { Block(stmts, f); }
        catch (ReturnSignal) { }
        catch (BatchAbort) { }
        finally { EndFrame(f); }
    }

    void EndFrame(Frame f)
    {
        foreach (var t in f.Temps.Concat(f.TableVars.Values))
            try { Exec("DROP TABLE IF EXISTS " + t); } catch (PostgresException) { }
    }

    public void Rpc(string name, List<RpcParam> ps)
    {
        var top = new Frame(this, Db, null, 0, true);
        var args = ps.Select(p => new Arg { Name = p.Name, Value = p.Value, Output = p.Output, Back = v => p.Value = v }).ToList();
        try { Out.ReturnStatus(Call(name, args, top, true)); }
        catch (Exception e) when (e is TsqlError or FormatException or InvalidCastException or OverflowException) { Fail(TsqlError.From(e), top, swallow: true); }
        catch (BatchAbort) { }
    }

    public void TmBegin(byte isolation)
    {
        Exec(isolation switch { 0x04 => "BEGIN ISOLATION LEVEL REPEATABLE READ", 0x08 or 0x10 => "BEGIN ISOLATION LEVEL SERIALIZABLE", _ => "BEGIN" });
        TranCount = 1; savepoints.Clear();
        Out.Tran(8);
    }

    public void TmEnd(bool commit)
    {
        if (TranCount == 0) return;
        Exec(commit ? "COMMIT" : "ROLLBACK");
        TranCount = 0;
        Out.Tran(commit ? 9 : 10);
    }

    // ---------------------------------------------------------------- statements
    void Block(IList<TSqlStatement> list, Frame f)
    {
        if (list == null) return;
        for (int i = 0; i < list.Count; i++)
        {
            try { Exec(list[i], f); }
            catch (GotoSignal g)
            {
                int j = list.Select((s, k) => (s, k)).Where(x => x.s is LabelStatement l && l.Value.TrimEnd(':').Equals(g.Label, StringComparison.OrdinalIgnoreCase)).Select(x => x.k).DefaultIfEmpty(-1).First();
                if (j < 0) throw;
                i = j;
            }
        }
    }

    void Done(Frame f, ushort cmd, long n) => Out.Done(f.InProc ? 1 : 0, !NoCount, n, cmd, false);

    /// <summary>Runs one statement as SQL Server does: on an error, only that statement is undone and the batch goes on.</summary>
    void Guard(Frame f, Action a)
    {
        bool sp = TranCount > 0;
        try
        {
            if (sp) Exec("SAVEPOINT tsql_stmt");
            a();
            if (sp && TranCount > 0) Exec("RELEASE SAVEPOINT tsql_stmt");
            Error = 0;
        }
        catch (Exception ex) when (ex is PostgresException or TsqlError or NotSupportedException or FormatException or InvalidCastException or OverflowException or ArgumentException or NpgsqlException)
        {
            var e = TsqlError.From(ex);
            e.Procedure ??= f.Proc;
            if (ex is PostgresException { SqlState: "42P01" } pe && Regex.Match(pe.MessageText, "\"(?:([^\".]+)\\.)?([^\".]+)\"") is { Success: true } m)
            {
                // SQL Server's text, with the name as the statement spells it
                string name = m.Groups[2].Value;
                var spelled = Regex.Match(f.Text ?? "", (m.Groups[1].Success ? "(?:" + Regex.Escape(m.Groups[1].Value) + "\\.(?:\\[?dbo\\]?)?\\.)?" : "") + "#?" + Regex.Escape(name) + "\\b", RegexOptions.IgnoreCase);
                e = new TsqlError(208, 16, 1, $"Invalid object name '{(spelled.Success ? spelled.Value : name)}'.") { Procedure = f.Proc };
            }
            if (sp && TranCount > 0) try { Exec("ROLLBACK TO SAVEPOINT tsql_stmt; RELEASE SAVEPOINT tsql_stmt"); } catch (PostgresException) { }
            if (e.Severity > 10) Error = e.Number;
            Fail(e, f);
        }
    }

    void Fail(TsqlError e, Frame f, bool swallow = false)
    {
        if (XactAbort && TranCount > 0 && e.Severity > 10) { RollbackAll(); e.Abort = true; }
        if (TryDepth > 0 && e.Severity > 10 && !swallow) throw e;
        Out.Message(e);
        if (e.Severity > 10) Out.Done(f.InProc ? 1 : 0, false, 0, 0, true);
        if (e.Abort && !swallow) throw new BatchAbort();
    }

    void RollbackAll()
    {
        if (TranCount == 0) return;
        Exec("ROLLBACK"); TranCount = 0; savepoints.Clear(); Out.Tran(10);
    }

    Sql Tr(Frame f) => new(f);

    void Exec(TSqlStatement s, Frame f)
    {
        if (Cancelled) throw new BatchAbort();
        switch (s)
        {
            case BeginEndBlockStatement b: Block(b.StatementList?.Statements, f); return;
            case IfStatement i:
                if (Cond(i.Predicate, f) == true) Exec(i.ThenStatement, f);
                else if (i.ElseStatement != null) Exec(i.ElseStatement, f);
                return;
            case WhileStatement w:
                while (Cond(w.Predicate, f) == true)
                {
                    try { Exec(w.Statement, f); }
                    catch (BreakSignal) { break; }
                    catch (ContinueSignal) { }
                }
                return;
            case BreakStatement: throw new BreakSignal();
            case ContinueStatement: throw new ContinueSignal();
            case GoToStatement g: throw new GotoSignal(g.LabelName.Value);
            case LabelStatement: return;
            case ReturnStatement r:
                if (r.Expression != null) Guard(f, () => f.Return = Convert.ToInt32(Eval(r.Expression, f) ?? 0));
                throw new ReturnSignal();
            case TryCatchStatement t: TryCatch(t, f); return;
            case BeginTransactionStatement:
                if (TranCount == 0) { Exec("BEGIN"); savepoints.Clear(); Out.Tran(8); }
                TranCount++;
                return;
            case CommitTransactionStatement:
                if (TranCount == 0) { Fail(new TsqlError(3902, 16, 1, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.") { Procedure = f.Proc }, f); return; }
                if (--TranCount == 0) { Exec("COMMIT"); Out.Tran(9); }
                return;
            case RollbackTransactionStatement rb:
            {
                string name = rb.Name?.Identifier?.Value ?? (rb.Name?.ValueExpression != null ? TypeInfo.Text(Eval(rb.Name.ValueExpression, f)) : null);
                if (name != null && savepoints.Contains(name)) { Exec("ROLLBACK TO SAVEPOINT " + Sql.Id(name)); return; }
                if (TranCount == 0) { Fail(new TsqlError(3903, 16, 1, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.") { Procedure = f.Proc }, f); return; }
                RollbackAll();
                return;
            }
            case SaveTransactionStatement sv:
            {
                string name = sv.Name?.Identifier?.Value ?? TypeInfo.Text(Eval(sv.Name.ValueExpression, f));
                Exec("SAVEPOINT " + Sql.Id(name)); savepoints.Add(name);
                return;
            }
            case ExecuteStatement ex: Execute(ex, f); return;
            case DeclareCursorStatement dc: cursors[dc.Name.Value] = new Cursor { Select = dc.CursorDefinition.Select }; return;
            case PredicateSetStatement ps:
                if (ps.Options.HasFlag(SetOptions.NoCount)) NoCount = ps.IsOn;
                if (ps.Options.HasFlag(SetOptions.XactAbort)) XactAbort = ps.IsOn;
                return;
            case SetCommandStatement sc:
                foreach (var c in sc.Commands.OfType<GeneralSetCommand>())
                {
                    var v = TypeInfo.Text(c.Parameter is ColumnReferenceExpression cr ? cr.MultiPartIdentifier.Identifiers[0].Value : Eval(c.Parameter, f));
                    if (c.CommandType == GeneralSetCommandType.DateFormat && Regex.IsMatch(v, "^(dmy|mdy|ymd)$", RegexOptions.IgnoreCase)) { dateFormat = v.ToLowerInvariant(); Exec($"SET DateStyle = 'ISO, {v.ToUpperInvariant()}'"); }
                    if (c.CommandType == GeneralSetCommandType.DateFirst) DateFirst = int.Parse(v);
                }
                return;
            case SetTransactionIsolationLevelStatement or SetRowCountStatement or SetOnOffStatement and not SetIdentityInsertStatement: return;
            case UseStatement u:
            {
                string old = Db;
                try { UseDb(u.DatabaseName.Value); f.Db = Db; Out.Database(Db, old); }
                catch (TsqlError e) { Fail(e, f); }
                return;
            }
            case PrintStatement p: Guard(f, () => Out.Message(new TsqlError(0, 0, 1, DataType.Text(Eval(p.Expression, f) ?? "")))); return;
            case WaitForStatement wf: Guard(f, () => Exec("SELECT pg_sleep(" + TimeSpan.Parse(TypeInfo.Text(Eval(wf.Parameter, f)), CultureInfo.InvariantCulture).TotalSeconds.ToString(CultureInfo.InvariantCulture) + ")")); return;
            case GrantStatement or DenyStatement or RevokeStatement or CreateUserStatement or CreateLoginStatement or CreateRoleStatement or AlterDatabaseStatement
                or AlterAuthorizationStatement or CreateSchemaStatement or CheckpointStatement or AlterRoleStatement or DbccStatement
                or AlterTableConstraintModificationStatement or AlterLoginStatement or AlterUserStatement or DropUserStatement or DropLoginStatement:
                return;
        }
        f.Text = Sql.Text(s);
        Guard(f, () => Simple(s, f));
    }

    void TryCatch(TryCatchStatement t, Frame f)
    {
        int depth = TryDepth;
        TryDepth++;
        try { Block(t.TryStatements?.Statements, f); }
        catch (TsqlError e)
        {
            TryDepth = depth;
            var saved = f.Caught;
            f.Caught = e;
            try { Block(t.CatchStatements?.Statements, f); }
            finally { f.Caught = saved; }
        }
        finally { TryDepth = depth; }
    }

    void Simple(TSqlStatement s, Frame f)
    {
        switch (s)
        {
            case SelectStatement sel: Select(sel, f); return;
            case InsertStatement ins:
            {
                var tr = Tr(f);
                string sql = tr.Insert(ins, out string table);
                if (sql == null) { InsertExec(ins, table, f); return; }
                Dml(f, tr, sql, 0xC3);
                if (identityInsert.Contains(table)) ResyncIdentity(table);
                return;
            }
            case UpdateStatement up: { var tr = Tr(f); Dml(f, tr, tr.Update(up, out _), 0xC5); return; }
            case DeleteStatement del: { var tr = Tr(f); Dml(f, tr, tr.Delete(del, out _), 0xC4); return; }
            case DeclareVariableStatement d:
                foreach (var v in d.Declarations)
                {
                    if (!f.Vars.TryGetValue(v.VariableName.Value, out var var)) f.Vars[v.VariableName.Value] = var = new Var { Type = DataType.Of(v.DataType) };
                    if (v.Value != null) var.Value = var.Type.Convert(Eval(v.Value, f), dateFormat == "dmy");
                }
                return;
            case DeclareTableVariableStatement dt:
            {
                string name = dt.Body.VariableName.Value;
                if (f.TableVars.ContainsKey(name)) return;
                string pg = Sql.Id(name + "_" + En.NextId());
                Exec(Tr(f).CreateTable(pg, dt.Body.Definition, true, null));
                f.TableVars[name] = pg;
                return;
            }
            case SetVariableStatement sv:
            {
                var v = f.Get(sv.Variable.Name);
                Assign(v, Eval(sv.Expression, f), sv.AssignmentKind);
                return;
            }
            case RaiseErrorStatement re: RaiseError(re, f); return;
            case ThrowStatement th:
            {
                if (th.ErrorNumber == null)
                {
                    var c = f.Caught ?? throw new TsqlError(10704, 16, 1, "To rethrow an error, a THROW statement must be used inside a CATCH block.");
                    throw new TsqlError(c.Number, c.Severity, c.State, c.Message) { Procedure = c.Procedure, Abort = true };
                }
                throw new TsqlError(Convert.ToInt32(Eval(th.ErrorNumber, f)), 16, Convert.ToInt32(Eval(th.State, f)), TypeInfo.Text(Eval(th.Message, f))) { Procedure = f.Proc, Abort = true };
            }
            case OpenCursorStatement oc:
            {
                var c = GetCursor(oc.Cursor);
                var tr = Tr(f);
                Run(tr.Select(c.Select), null, out var rs);
                c.Rows = rs?.Rows ?? new(); c.Pos = -1;
                return;
            }
            case FetchCursorStatement fc:
            {
                var c = GetCursor(fc.Cursor);
                if (c.Rows == null) throw new TsqlError(16917, 16, 1, "Cursor is not open.");
                var o = fc.FetchType?.Orientation ?? FetchOrientation.Next;
                c.Pos = o switch
                {
                    FetchOrientation.First => 0, FetchOrientation.Last => c.Rows.Count - 1, FetchOrientation.Prior => c.Pos - 1,
                    FetchOrientation.Absolute => Convert.ToInt32(Eval(fc.FetchType.RowOffset, f)) - 1, FetchOrientation.Relative => c.Pos + Convert.ToInt32(Eval(fc.FetchType.RowOffset, f)),
                    _ => c.Pos + 1
                };
                if (c.Pos < 0 || c.Pos >= c.Rows.Count) { FetchStatus = -1; c.Pos = Math.Clamp(c.Pos, -1, c.Rows.Count); return; }
                FetchStatus = 0;
                for (int i = 0; i < fc.IntoVariables.Count; i++) Assign(f.Get(fc.IntoVariables[i].Name), c.Rows[c.Pos][i], AssignmentKind.Equals);
                return;
            }
            case CloseCursorStatement cc: GetCursor(cc.Cursor).Rows = null; return;
            case DeallocateCursorStatement dc: cursors.Remove(dc.Cursor.Name.Value); return;
            case SetIdentityInsertStatement si:
            {
                string t = Tr(f).Table(si.Table);
                if (si.IsOn) identityInsert.Add(t); else { identityInsert.Remove(t); ResyncIdentity(t); }
                return;
            }
        }
        Ddl(s, f);
    }

    Cursor GetCursor(CursorId id) => cursors.TryGetValue(id.Name.Value, out var c) ? c : throw new TsqlError(16916, 16, 1, $"A cursor with the name '{id.Name.Value}' does not exist.");

    void Assign(Var v, object value, AssignmentKind kind)
    {
        value = v.Type.Convert(value, dateFormat == "dmy");
        if (kind != AssignmentKind.Equals)
        {
            var cur = v.Value;
            if (cur == null || value == null) value = null;
            else if (cur is string a) value = a + (string)value;
            else
            {
                decimal x = Convert.ToDecimal(cur), y = Convert.ToDecimal(value);
                value = v.Type.Convert(kind switch { AssignmentKind.AddEquals => x + y, AssignmentKind.SubtractEquals => x - y, AssignmentKind.MultiplyEquals => x * y, AssignmentKind.DivideEquals => x / y, AssignmentKind.ModEquals => x % y, _ => y });
            }
        }
        v.Value = value;
    }

    void Dml(Frame f, Sql tr, string sql, ushort cmd)
    {
        long n = Run(sql, tr.Names, out var rs);
        if (rs != null) { Out.Rows(rs); n = rs.Rows.Count; }
        RowCount = (int)n;
        Done(f, cmd, n);
    }

    void ResyncIdentity(string table)
    {
        var parts = table.Split("\".\"");
        if (parts.Length != 2) return;
        string schema = parts[0].Trim('"'), name = parts[1].Trim('"');
        var col = Scalar($"SELECT a.attname::text FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace WHERE n.nspname = {Sql.Lit(schema)} AND c.relname = {Sql.Lit(name)} AND a.attidentity <> ''") as string;
        if (col != null) Exec($"SELECT setval(pg_get_serial_sequence({Sql.Lit(table)}, {Sql.Lit(col)}), (SELECT coalesce(max({Sql.Id(col)}), 0) + 1 FROM {table}), false)");
    }

    void Select(SelectStatement s, Frame f)
    {
        var tr = Tr(f);
        if (s.Into != null)
        {
            string target = tr.Table(s.Into);
            bool temp = s.Into.BaseIdentifier.Value.StartsWith("#");
            var sql = "CREATE " + (temp ? "TEMP " : "") + "TABLE " + target + " AS " + tr.Select(s);
            long n = Run(sql, null, out _);
            if (temp && f.Depth > 0) f.Temps.Add(target);
            if (!temp) Catalog(Sql.DbOf(s.Into, f.Db), s.Into.BaseIdentifier.Value, "U", Sql.Text(s));
            RowCount = (int)n; Done(f, 0xC1, n);
            return;
        }
        string q = tr.Select(s);
        if (tr.Assigns.Count > 0)
        {
            Run(q, null, out var rs);
            RowCount = rs?.Rows.Count ?? 0;
            if (rs != null && rs.Rows.Count > 0)
            {
                var row = rs.Rows[^1];
                for (int i = 0; i < tr.Assigns.Count; i++) Assign(f.Get(tr.Assigns[i].Variable.Name), row[i], tr.Assigns[i].AssignmentKind);
            }
            return;
        }
        Run(q, tr.Names, out var res);
        if (res == null) return;
        Out.Rows(res);
        RowCount = res.Rows.Count;
        Done(f, 0xC1, res.Rows.Count);
    }

    void InsertExec(InsertStatement ins, string table, Frame f)
    {
        var i = ins.InsertSpecification;
        var cap = new CaptureOutput(Out);
        var saved = Out;
        Out = cap;
        try { Execute(new ExecuteStatement { ExecuteSpecification = ((ExecuteInsertSource)i.InsertSource).Execute }, f); }
        finally { Out = saved; }
        string cols = i.Columns.Count > 0 ? " (" + string.Join(", ", i.Columns.Select(c => Sql.Id(c.MultiPartIdentifier.Identifiers[^1].Value))) + ")" : "";
        long n = 0;
        foreach (var rs in cap.Sets)
            foreach (var chunk in rs.Rows.Chunk(500))
                n += Exec("INSERT INTO " + table + cols + " VALUES " + string.Join(", ", chunk.Select(r => "(" + string.Join(", ", r.Select(DataType.Lit)) + ")")));
        RowCount = (int)n;
        Done(f, 0xC3, n);
    }

    void RaiseError(RaiseErrorStatement re, Frame f)
    {
        object m = Eval(re.FirstParameter, f);
        int sev = Convert.ToInt32(Eval(re.SecondParameter, f)), state = Convert.ToInt32(Eval(re.ThirdParameter, f));
        var args = re.OptionalParameters.Select(p => Eval(p, f)).ToArray();
        int number = 50000; string text;
        if (m is string s) text = s;
        else
        {
            number = Convert.ToInt32(m);
            text = Scalar($"SELECT text FROM public.tsql_messages WHERE number = {number}") as string ?? $"Error {number}";
        }
        var e = new TsqlError(number, sev, state, Printf(text, args)) { Procedure = f.Proc };
        if (sev <= 10) { Out.Message(e); return; }
        throw e;
    }

    static string Printf(string fmt, object[] args)
    {
        int k = 0;
        return Regex.Replace(fmt, @"%([-+ 0#]*)(\d+|\*)?(?:\.(\d+|\*))?(?:h|l|I64)?([diosuxX%])", m =>
        {
            if (m.Groups[4].Value == "%") return "%";
            int width = 0;
            if (m.Groups[2].Value == "*") width = Convert.ToInt32(k < args.Length ? args[k++] : 0); else if (m.Groups[2].Success) width = int.Parse(m.Groups[2].Value);
            if (m.Groups[3].Value == "*") k++;
            object a = k < args.Length ? args[k++] : null;
            string v = a == null ? "(null)" : m.Groups[4].Value switch
            {
                "x" => Convert.ToInt64(a).ToString("x"), "X" => Convert.ToInt64(a).ToString("X"), "o" => Convert.ToString(Convert.ToInt64(a), 8),
                _ => DataType.Text(a)
            };
            return m.Groups[1].Value.Contains('-') ? v.PadRight(width) : v.PadLeft(width, m.Groups[1].Value.Contains('0') ? '0' : ' ');
        });
    }

    // ---------------------------------------------------------------- expressions
    public object Eval(ScalarExpression e, Frame f)
    {
        if (TryLocal(e, f, out var v)) return v;
        return Scalar("SELECT " + Tr(f).E(e));
    }

    bool? Cond(BooleanExpression b, Frame f)
    {
        bool? r = null;
        bool ok = false;
        Guard(f, () =>
        {
            if (TryLocal(b, f, out r)) { ok = true; return; }
            var v = Scalar("SELECT " + Tr(f).B(b));
            r = v == null ? null : (bool)v;
            ok = true;
        });
        return ok ? r : false;
    }

    bool TryLocal(ScalarExpression e, Frame f, out object v)
    {
        v = null;
        switch (e)
        {
            case IntegerLiteral i: v = long.TryParse(i.Value, out var l) && l <= int.MaxValue ? (int)l : decimal.Parse(i.Value, CultureInfo.InvariantCulture); return true;
            case NumericLiteral n: v = decimal.Parse(n.Value, CultureInfo.InvariantCulture); return true;
            case StringLiteral s: v = s.Value; return true;
            case NullLiteral: return true;
            case VariableReference r: v = f.Get(r.Name).Value; return true;
            case GlobalVariableExpression g:
                switch (g.Name.ToUpperInvariant())
                {
                    case "@@ROWCOUNT": v = RowCount; return true;
                    case "@@ERROR": v = Error; return true;
                    case "@@TRANCOUNT": v = TranCount; return true;
                    case "@@FETCH_STATUS": v = FetchStatus; return true;
                }
                return false;
            case ParenthesisExpression p: return TryLocal(p.Expression, f, out v);
            case UnaryExpression { UnaryExpressionType: UnaryExpressionType.Negative } u when TryLocal(u.Expression, f, out var x) && x is int or decimal:
                v = x is int xi ? -xi : -(decimal)x; return true;
            case BinaryExpression { BinaryExpressionType: BinaryExpressionType.Add } be when TryLocal(be.FirstExpression, f, out var a) && TryLocal(be.SecondExpression, f, out var c) && a is string && c is string:
                v = (string)a + (string)c; return true;
            case BinaryExpression { BinaryExpressionType: BinaryExpressionType.Add or BinaryExpressionType.Subtract } be2
                when TryLocal(be2.FirstExpression, f, out var a2) && TryLocal(be2.SecondExpression, f, out var c2) && a2 is int && c2 is int:
                v = be2.BinaryExpressionType == BinaryExpressionType.Add ? (long)(int)a2 + (int)c2 : (long)(int)a2 - (int)c2;
                if ((long)v is >= int.MinValue and <= int.MaxValue) { v = (int)(long)v; return true; }
                return false;
        }
        return false;
    }

    bool TryLocal(BooleanExpression b, Frame f, out bool? r)
    {
        r = null;
        switch (b)
        {
            case BooleanParenthesisExpression p: return TryLocal(p.Expression, f, out r);
            case BooleanNotExpression n: if (!TryLocal(n.Expression, f, out var x)) return false; r = x == null ? null : !x; return true;
            case BooleanBinaryExpression bb:
            {
                if (!TryLocal(bb.FirstExpression, f, out var a) || !TryLocal(bb.SecondExpression, f, out var c)) return false;
                r = bb.BinaryExpressionType == BooleanBinaryExpressionType.And
                    ? (a == false || c == false ? false : a == null || c == null ? null : true)
                    : (a == true || c == true ? true : a == null || c == null ? null : false);
                return true;
            }
            case BooleanIsNullExpression isn: if (!TryLocal(isn.Expression, f, out var v)) return false; r = (v == null) != isn.IsNot; return true;
            case BooleanComparisonExpression c2:
            {
                if (!TryLocal(c2.FirstExpression, f, out var a) || !TryLocal(c2.SecondExpression, f, out var c)) return false;
                if (a == null || c == null) return true;
                int? cmp = Compare(a, c);
                if (cmp == null) return false;
                r = c2.ComparisonType switch
                {
                    BooleanComparisonType.Equals => cmp == 0, BooleanComparisonType.GreaterThan => cmp > 0, BooleanComparisonType.LessThan => cmp < 0,
                    BooleanComparisonType.GreaterThanOrEqualTo or BooleanComparisonType.NotLessThan => cmp >= 0,
                    BooleanComparisonType.LessThanOrEqualTo or BooleanComparisonType.NotGreaterThan => cmp <= 0, _ => cmp != 0
                };
                return true;
            }
        }
        return false;
    }

    static int? Compare(object a, object b)
    {
        static bool Num(object x) => x is int or long or short or byte or decimal or double or float or bool;
        static decimal D(object x) => x is bool bx ? (bx ? 1 : 0) : Convert.ToDecimal(x);
        if (Num(a) && Num(b)) return D(a).CompareTo(D(b));
        if (a is string sa && b is string sb) return string.Compare(sa.TrimEnd(' '), sb.TrimEnd(' '), CultureInfo.InvariantCulture, CompareOptions.IgnoreCase);
        if (a is string s1 && Num(b) && decimal.TryParse(s1, NumberStyles.Float, CultureInfo.InvariantCulture, out var d1)) return d1.CompareTo(D(b));
        if (b is string s2 && Num(a) && decimal.TryParse(s2, NumberStyles.Float, CultureInfo.InvariantCulture, out var d2)) return D(a).CompareTo(d2);
        if (a is DateTime da && b is DateTime db) return da.CompareTo(db);
        if (a is DateTime da2 && b is string sb2 && DateTime.TryParse(sb2, CultureInfo.InvariantCulture, DateTimeStyles.None, out var db2)) return da2.CompareTo(db2);
        if (b is DateTime db3 && a is string sa3 && DateTime.TryParse(sa3, CultureInfo.InvariantCulture, DateTimeStyles.None, out var da3)) return da3.CompareTo(db3);
        if (a is Guid ga && b is Guid gb) return ga == gb ? 0 : 1;
        return null;
    }
}
