// Part of the SQL Server stand-in: EXEC of procedures and dynamic SQL, the system procedures the
// code calls, and the DDL (databases, tables, views, procedures, functions, BACKUP) with its catalog.
using System.Diagnostics;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.SqlServer.TransactSql.ScriptDom;
using Npgsql;

namespace SqlServerStandIn;

sealed partial class Session
{
    static string[] SplitName(string name) => Regex.Matches(name, @"\[([^\]]*)\]|""([^""]*)""|([^.]+)|(?<=\.)(?=\.)")
        .Select(m => m.Groups[1].Success ? m.Groups[1].Value : m.Groups[2].Success ? m.Groups[2].Value : m.Groups[3].Value.Trim()).ToArray();

    IList<TSqlStatement> ParseCached(string text)
    {
        if (En.Parsed.TryGetValue(text, out var s)) return s is BeginEndBlockStatement b ? b.StatementList.Statements : new[] { s };
        var list = Engine.Parse(text, out var err);
        if (err != null) throw err;
        var block = new BeginEndBlockStatement { StatementList = new StatementList() };
        foreach (var x in list) block.StatementList.Statements.Add(x);
        if (En.Parsed.Count > 20000) En.Parsed.Clear();
        En.Parsed[text] = block;
        return list;
    }

    void Execute(ExecuteStatement ex, Frame f)
    {
        var spec = ex.ExecuteSpecification;
        try
        {
            if (spec.ExecutableEntity is ExecutableStringList sl)
            {
                var sql = string.Concat(sl.Strings.Select(x => TypeInfo.Text(Eval(x, f) ?? "")));
                SpExecuteSql(new List<Arg> { new() { Value = sql } }, f);
                return;
            }
            var pr = (ExecutableProcedureReference)spec.ExecutableEntity;
            string name = pr.ProcedureReference.ProcedureReference != null ? Sql.Text(pr.ProcedureReference.ProcedureReference.Name)
                : TypeInfo.Text(f.Get(pr.ProcedureReference.ProcedureVariable.Name).Value);
            var args = pr.Parameters.Select(p =>
            {
                var a = new Arg { Name = p.Variable?.Name, Output = p.IsOutput };
                if (p.ParameterValue is DefaultLiteral) a.Default = true;
                else if (p.ParameterValue is ColumnReferenceExpression c && c.MultiPartIdentifier?.Count == 1) a.Value = c.MultiPartIdentifier.Identifiers[0].Value;
                else a.Value = Eval(p.ParameterValue, f);
                if (p.IsOutput && p.ParameterValue is VariableReference vr) a.Back = v => f.Get(vr.Name).Value = f.Get(vr.Name).Type.Convert(v);
                return a;
            }).ToList();
            int rv = Call(name, args, f, false);
            if (spec.Variable != null) f.Get(spec.Variable.Name).Value = rv;
            Error = 0;
        }
        catch (Exception e) when (e is TsqlError or PostgresException or NotSupportedException or FormatException or InvalidCastException)
        {
            var te = TsqlError.From(e);
            te.Procedure ??= f.Proc;
            Error = te.Number;
            Fail(te, f);
        }
    }

    /// <summary>Runs a procedure (a system one or one from the catalog) and returns its RETURN value.</summary>
    public int Call(string name, List<Arg> args, Frame caller, bool rpc)
    {
        var parts = SplitName(name);
        string pname = parts[^1].ToLowerInvariant();
        string db = parts.Length >= 3 && parts[^3] != "" ? parts[^3].ToLowerInvariant() : caller.Db;
        switch (pname)
        {
            case "sp_executesql": return SpExecuteSql(args, caller);
            case "sp_reset_connection": Reset(false); return 0;
            case "sp_helptext": HelpText(TypeInfo.Text(args[0].Value), caller); return 0;
            case "sp_addmessage":
                Exec($"INSERT INTO public.tsql_messages VALUES ({Convert.ToInt32(Arg(args, 0, "@msgnum"))}, {Sql.Lit(TypeInfo.Text(Arg(args, 2, "@msgtext")))}) ON CONFLICT (number) DO UPDATE SET text = EXCLUDED.text");
                return 0;
            case "sp_dropmessage": Exec($"DELETE FROM public.tsql_messages WHERE number = {Convert.ToInt32(Arg(args, 0, "@msgnum"))}"); return 0;
        }
        var def = Scalar($"SELECT definition FROM public.tsql_modules WHERE db = {Sql.Lit(db)} AND name = {Sql.Lit(pname)} AND type = 'P'") as string;
        if (def == null) throw new TsqlError(2812, 16, 62, $"Could not find stored procedure '{name}'.");
        var proc = (ProcedureStatementBody)ParseCached(def)[0];
        var fr = new Frame(this, db, proc.ProcedureReference.Name.BaseIdentifier.Value, caller.Depth + 1, true);
        if (fr.Depth > 32) throw new TsqlError(217, 16, 1, "Maximum stored procedure, function, trigger, or view nesting level exceeded (limit 32).");
        var bound = Bind(fr, proc.Parameters, args, fr.Proc);
        bool noCount = NoCount, xactAbort = XactAbort;
        try { Block(proc.StatementList?.Statements, fr); }
        catch (ReturnSignal) { }
        finally { EndFrame(fr); NoCount = noCount; XactAbort = xactAbort; }
        foreach (var (p, a) in bound) if (a.Output) a.Back?.Invoke(fr.Vars[p].Value);
        return fr.Return;
    }

    static object Arg(List<Arg> args, int pos, string name) =>
        (args.FirstOrDefault(a => name.Equals(a.Name, StringComparison.OrdinalIgnoreCase)) ?? (pos < args.Count && string.IsNullOrEmpty(args[pos].Name) ? args[pos] : null))?.Value;

    List<(string, Arg)> Bind(Frame fr, IList<ProcedureParameter> ps, List<Arg> args, string name)
    {
        var bound = new Dictionary<string, Arg>(StringComparer.OrdinalIgnoreCase);
        int pos = 0;
        foreach (var a in args)
        {
            if (string.IsNullOrEmpty(a.Name))
            {
                if (pos >= ps.Count) throw new TsqlError(8144, 16, 2, $"Procedure or function {name} has too many arguments specified.");
                bound[ps[pos++].VariableName.Value] = a;
            }
            else if (ps.Any(p => p.VariableName.Value.Equals(a.Name, StringComparison.OrdinalIgnoreCase))) bound[a.Name] = a;
            else throw new TsqlError(8145, 16, 2, $"{a.Name} is not a parameter for procedure {name}.");
        }
        var result = new List<(string, Arg)>();
        foreach (var p in ps)
        {
            var v = new Var { Type = DataType.Of(p.DataType) };
            string pn = p.VariableName.Value;
            if (bound.TryGetValue(pn, out var a) && !a.Default) v.Value = v.Type.Convert(a.Value, dateFormat == "dmy");
            else if (p.Value != null) v.Value = v.Type.Convert(Eval(p.Value, fr), dateFormat == "dmy");
            else throw new TsqlError(201, 16, 4, $"Procedure or function '{name}' expects parameter '{pn}', which was not supplied.");
            fr.Vars[pn] = v;
            if (a != null) result.Add((pn, a));
        }
        return result;
    }

    int SpExecuteSql(List<Arg> args, Frame caller)
    {
        string sql = TypeInfo.Text(Arg(args, 0, "@stmt") ?? "");
        string decl = Arg(args, 1, "@params") as string;
        var fr = new Frame(this, caller.Db, caller.Proc, caller.Depth + 1, caller.InProc);
        List<(string, Arg)> bound = new();
        if (!string.IsNullOrWhiteSpace(decl))
        {
            var proc = (ProcedureStatementBody)ParseCached("CREATE PROCEDURE __sp_executesql " + decl + " AS RETURN")[0];
            var rest = args.Where(a => !(a.Name ?? "").Equals("@stmt", StringComparison.OrdinalIgnoreCase) && !(a.Name ?? "").Equals("@params", StringComparison.OrdinalIgnoreCase)).ToList();
            if (rest.Count == args.Count) rest = args.Skip(2).ToList();
            bound = Bind(fr, proc.Parameters, rest, "sp_executesql");
        }
        var stmts = ParseCached(sql);
        bool noCount = NoCount, xactAbort = XactAbort;
        try { Block(stmts, fr); }
        catch (ReturnSignal) { }
        finally { EndFrame(fr); NoCount = noCount; XactAbort = xactAbort; }
        foreach (var (p, a) in bound) if (a.Output) a.Back?.Invoke(fr.Vars[p].Value);
        return fr.Return;
    }

    void HelpText(string name, Frame f)
    {
        var parts = SplitName(name);
        string db = parts.Length >= 3 && parts[^3] != "" ? parts[^3].ToLowerInvariant() : f.Db;
        Run($"SELECT type, definition FROM public.tsql_modules WHERE db = {Sql.Lit(db)} AND name = {Sql.Lit(parts[^1].ToLowerInvariant())}", null, out var rs);
        if (rs.Rows.Count == 0) throw new TsqlError(15009, 16, 1, $"The object '{name}' does not exist in database '{db}' or is invalid for this operation.");
        if ((string)rs.Rows[0][0] == "U") throw new TsqlError(15197, 16, 1, $"There is no text for object '{name}'.");
        var result = new ResultSet { Names = { "Text" }, Types = { typeof(string) } };
        foreach (Match m in Regex.Matches((string)rs.Rows[0][1], @"[^\n]*\n|[^\n]+"))
            for (int i = 0; i < m.Value.Length; i += 255) result.Rows.Add(new object[] { m.Value.Substring(i, Math.Min(255, m.Value.Length - i)) });
        Out.Rows(result);
        Done(f, 0xC1, result.Rows.Count);
    }

    // ---------------------------------------------------------------- catalog and DDL
    bool Exists(string db, string name) => Scalar($"SELECT 1 FROM public.tsql_modules WHERE db = {Sql.Lit(db)} AND name = {Sql.Lit(name.ToLowerInvariant())}") != null;

    void Catalog(string db, string name, string type, string text)
    {
        Exec($"INSERT INTO public.tsql_modules (db, name, oname, type, definition) VALUES ({Sql.Lit(db)}, {Sql.Lit(name.ToLowerInvariant())}, {Sql.Lit(name)}, {Sql.Lit(type)}, {Sql.Lit(text)}) "
            + "ON CONFLICT (db, name) DO UPDATE SET oname = EXCLUDED.oname, type = EXCLUDED.type, definition = EXCLUDED.definition, modify_date = public.getdate()");
    }

    void Uncatalog(string db, string name) => Exec($"DELETE FROM public.tsql_modules WHERE db = {Sql.Lit(db)} AND name = {Sql.Lit(name.ToLowerInvariant())}");

    void SaveNames(IEnumerable<string> names)
    {
        foreach (var n in names.Where(n => n != n.ToLowerInvariant() && En.Names.TryAdd(n.ToLowerInvariant(), n)))
            Exec($"INSERT INTO public.tsql_names VALUES ({Sql.Lit(n.ToLowerInvariant())}, {Sql.Lit(n)}) ON CONFLICT DO NOTHING");
    }

    void SaveTinyint(IEnumerable<ColumnDefinition> columns)
    {
        foreach (var c in columns.Where(c => c.DataType is SqlDataTypeReference d && d.SqlDataTypeOption == SqlDataTypeOption.TinyInt))
            if (En.Tinyint.TryAdd(c.ColumnIdentifier.Value.ToLowerInvariant(), true))
                Exec($"INSERT INTO public.tsql_tinyint VALUES ({Sql.Lit(c.ColumnIdentifier.Value.ToLowerInvariant())}) ON CONFLICT DO NOTHING");
    }

    static TsqlError AlreadyExists(string name) => new(2714, 16, 3, $"There is already an object named '{name}' in the database.");

    void Ddl(TSqlStatement s, Frame f)
    {
        var tr = Tr(f);
        switch (s)
        {
            case CreateDatabaseStatement cd:
            {
                string db = cd.DatabaseName.Value.ToLowerInvariant();
                if (Scalar($"SELECT public.db_id({Sql.Lit(db)})") != null) throw new TsqlError(1801, 16, 3, $"Database '{db}' already exists. Choose a different database name.");
                Exec("CREATE SCHEMA " + Sql.Id(db));
                return;
            }
            case DropDatabaseStatement dd:
                foreach (var d in dd.Databases)
                {
                    string db = d.Value.ToLowerInvariant();
                    if (Scalar($"SELECT public.db_id({Sql.Lit(db)})") == null) { if (dd.IsIfExists) continue; throw new TsqlError(3701, 11, 1, $"Cannot drop the database '{db}', because it does not exist or you do not have permission."); }
                    Exec($"DROP SCHEMA {Sql.Id(db)} CASCADE; DELETE FROM public.tsql_modules WHERE db = {Sql.Lit(db)}");
                }
                return;
            case CreateTableStatement ct:
            {
                if (ct.Definition == null) throw new NotSupportedException("CREATE TABLE AS SELECT");
                var name = ct.SchemaObjectName;
                bool temp = name.BaseIdentifier.Value.StartsWith("#");
                string table = tr.Table(name), db = Sql.DbOf(name, f.Db);
                if (!temp && Exists(db, name.BaseIdentifier.Value)) throw AlreadyExists(name.BaseIdentifier.Value);
                var names = new List<string>();
                Exec(tr.CreateTable(table, ct.Definition, temp, names));
                if (temp) { if (f.Depth > 0) f.Temps.Add(table); return; }
                Catalog(db, name.BaseIdentifier.Value, "U", Sql.Text(ct));
                SaveNames(names);
                SaveTinyint(ct.Definition.ColumnDefinitions);
                return;
            }
            case CreateIndexStatement ci:
            {
                string cols = string.Join(", ", ci.Columns.Select(c => Sql.Id(c.Column.MultiPartIdentifier.Identifiers[^1].Value) + (c.SortOrder == SortOrder.Descending ? " DESC" : "")));
                string include = ci.IncludeColumns.Count > 0 ? " INCLUDE (" + string.Join(", ", ci.IncludeColumns.Select(c => Sql.Id(c.MultiPartIdentifier.Identifiers[^1].Value))) + ")" : "";
                Exec($"CREATE {(ci.Unique ? "UNIQUE " : "")}INDEX {Sql.Id(ci.OnName.BaseIdentifier.Value + "_" + ci.Name.Value)} ON {tr.Table(ci.OnName)} ({cols}){include}"
                    + (ci.FilterPredicate != null ? " WHERE " + tr.B(ci.FilterPredicate) : ""));
                return;
            }
            case DropIndexStatement di:
                foreach (var c in di.DropIndexClauses.OfType<DropIndexClause>())
                    Exec($"DROP INDEX {(di.IsIfExists ? "IF EXISTS " : "")}{Sql.Id(Sql.DbOf(c.Object, f.Db))}.{Sql.Id(c.Object.BaseIdentifier.Value + "_" + c.Index.Value)}");
                return;
            case AlterTableAddTableElementStatement at:
            {
                var names = new List<string>();
                var parts = at.Definition.ColumnDefinitions.Select(c => "ADD COLUMN " + tr.Column(c, names)).Concat(at.Definition.TableConstraints.Select(k => "ADD " + tr.Constraint(k)));
                Exec("ALTER TABLE " + tr.Table(at.SchemaObjectName) + " " + string.Join(", ", parts));
                SaveNames(names);
                SaveTinyint(at.Definition.ColumnDefinitions);
                return;
            }
            case AlterTableDropTableElementStatement ad:
                Exec("ALTER TABLE " + tr.Table(ad.SchemaObjectName) + " " + string.Join(", ", ad.AlterTableDropTableElements.Select(e =>
                    (e.TableElementType == TableElementType.Column ? "DROP COLUMN " : "DROP CONSTRAINT ") + (e.IsIfExists ? "IF EXISTS " : "") + Sql.Id(e.Name.Value))));
                return;
            case AlterTableAlterColumnStatement ac:
            {
                string col = Sql.Id(ac.ColumnIdentifier.Value), pg = Sql.PgType(ac.DataType);
                Exec($"ALTER TABLE {tr.Table(ac.SchemaObjectName)} ALTER COLUMN {col} TYPE {pg} USING {col}::{pg}");
                return;
            }
            case DropTableStatement dt:
                foreach (var o in dt.Objects)
                {
                    Exec("DROP TABLE " + (dt.IsIfExists ? "IF EXISTS " : "") + tr.Table(o));
                    if (!o.BaseIdentifier.Value.StartsWith("#")) Uncatalog(Sql.DbOf(o, f.Db), o.BaseIdentifier.Value);
                }
                return;
            case DropViewStatement dv:
                foreach (var o in dv.Objects) { Exec("DROP VIEW " + (dv.IsIfExists ? "IF EXISTS " : "") + tr.Table(o)); Uncatalog(Sql.DbOf(o, f.Db), o.BaseIdentifier.Value); }
                return;
            case DropProcedureStatement dp:
                foreach (var o in dp.Objects)
                {
                    string db = Sql.DbOf(o, f.Db);
                    if (!Exists(db, o.BaseIdentifier.Value)) { if (dp.IsIfExists) continue; throw new TsqlError(3701, 11, 5, $"Cannot drop the procedure '{o.BaseIdentifier.Value}', because it does not exist or you do not have permission."); }
                    Uncatalog(db, o.BaseIdentifier.Value);
                }
                return;
            case DropFunctionStatement df:
                foreach (var o in df.Objects)
                {
                    string db = Sql.DbOf(o, f.Db);
                    if (!Exists(db, o.BaseIdentifier.Value)) { if (df.IsIfExists) continue; throw new TsqlError(3701, 11, 5, $"Cannot drop the function '{o.BaseIdentifier.Value}', because it does not exist or you do not have permission."); }
                    DropFunctions(db, o.BaseIdentifier.Value);
                    Uncatalog(db, o.BaseIdentifier.Value);
                }
                return;
            case TruncateTableStatement tt: Exec("TRUNCATE TABLE " + tr.Table(tt.TableName) + " RESTART IDENTITY"); return;
            case ViewStatementBody v:
            {
                string db = Sql.DbOf(v.SchemaObjectName, f.Db), name = v.SchemaObjectName.BaseIdentifier.Value, table = tr.Table(v.SchemaObjectName);
                if (v is CreateViewStatement && Exists(db, name)) throw AlreadyExists(name);
                string cols = v.Columns.Count > 0 ? " (" + string.Join(", ", v.Columns.Select(c => Sql.Id(c.Value))) + ")" : "";
                string body = tr.Select(v.SelectStatement);
                string create = "CREATE OR REPLACE VIEW " + table + cols + " AS " + body;
                try
                {
                    if (TranCount > 0) Exec("SAVEPOINT tsql_view");
                    Exec(create);
                    if (TranCount > 0) Exec("RELEASE SAVEPOINT tsql_view");
                }
                catch (PostgresException e) when (e.SqlState is "42P16" or "42804")
                {
                    if (TranCount > 0) Exec("ROLLBACK TO SAVEPOINT tsql_view");
                    Exec("DROP VIEW " + table + "; " + create);
                }
                Catalog(db, name, "V", Sql.Text(v));
                SaveNames(tr.Names.Values.Concat(v.Columns.Select(c => c.Value)));
                return;
            }
            case ProcedureStatementBody p:
            {
                var n = p.ProcedureReference.Name;
                string db = Sql.DbOf(n, f.Db);
                if (p is CreateProcedureStatement && Exists(db, n.BaseIdentifier.Value)) throw AlreadyExists(n.BaseIdentifier.Value);
                Catalog(db, n.BaseIdentifier.Value, "P", Sql.Text(p));
                return;
            }
            case FunctionStatementBody fn: CreateFunction(fn, f); return;
            case BackupDatabaseStatement b: Backup(b, f); return;
        }
        throw new NotSupportedException($"The stand-in does not support {s.GetType().Name}.");
    }

    void DropFunctions(string db, string name)
    {
        Run($"SELECT p.oid::regprocedure::text FROM pg_proc p JOIN pg_namespace n ON n.oid = p.pronamespace WHERE n.nspname = {Sql.Lit(db)} AND p.proname = {Sql.Lit(name.ToLowerInvariant())}", null, out var rs);
        foreach (var r in rs.Rows) Exec("DROP FUNCTION " + r[0]);
    }

    void CreateFunction(FunctionStatementBody fn, Frame f)
    {
        string db = Sql.DbOf(fn.Name, f.Db), name = fn.Name.BaseIdentifier.Value;
        if (fn is CreateFunctionStatement && Exists(db, name)) throw AlreadyExists(name);
        var fs = new FuncScope(db, name.ToLowerInvariant(), DateFirst, null);
        var tr = new Sql(fs);
        string sig = string.Join(", ", fn.Parameters.Select(p => Sql.Id(p.VariableName.Value) + " " + Sql.PgType(p.DataType) + (p.Value != null ? " DEFAULT " + tr.E(p.Value) : "")));
        string ret, body, lang = "plpgsql", type;
        switch (fn.ReturnType)
        {
            case ScalarFunctionReturnType sr:
                ret = Sql.PgType(sr.DataType); type = "FN";
                body = new PlBuilder(fs, null, null).Build(fn.StatementList.Statements);
                break;
            case TableValuedFunctionReturnType tv:
            {
                var def = tv.DeclareTableVariableBody;
                string t = fs.TableVar(def.VariableName.Value);
                ret = "TABLE (" + string.Join(", ", def.Definition.ColumnDefinitions.Select(c => Sql.Id(c.ColumnIdentifier.Value) + " " + Sql.PgType(c.DataType))) + ")";
                type = "TF";
                body = new PlBuilder(fs, t, tr.CreateTable(t, def.Definition, true, null).Replace("CREATE TEMP TABLE", "CREATE TEMP TABLE IF NOT EXISTS") + "; DELETE FROM " + t + ";\n").Build(fn.StatementList.Statements);
                break;
            }
            case SelectFunctionReturnType st:
            {
                body = tr.Select(st.SelectStatement); lang = "sql"; type = "IF";
                var probe = fn.Parameters.ToDictionary(p => p.VariableName.Value, p => "CAST(NULL AS " + Sql.PgType(p.DataType) + ")", StringComparer.OrdinalIgnoreCase);
                string q = new Sql(new FuncScope(db, name.ToLowerInvariant(), DateFirst, probe)).Select(st.SelectStatement);
                string v = Sql.Id("__probe" + En.NextId());
                Exec($"CREATE TEMP VIEW {v} AS {q}");
                Run($"SELECT attname::text, format_type(atttypid, atttypmod) FROM pg_attribute WHERE attrelid = 'pg_temp.{v.Replace("'", "''")}'::regclass AND attnum > 0 ORDER BY attnum", null, out var rs);
                Exec("DROP VIEW " + v);
                ret = "TABLE (" + string.Join(", ", rs.Rows.Select(r => Sql.Id((string)r[0]) + " " + r[1])) + ")";
                break;
            }
            default: throw new NotSupportedException("this kind of function");
        }
        string qname = Sql.Id(db) + "." + Sql.Id(name);
        if (TranCount == 0) try { DropFunctions(db, name); } catch (PostgresException) { }
        Exec($"CREATE OR REPLACE FUNCTION {qname}({sig}) RETURNS {ret} LANGUAGE {lang} AS $tsql_fn$\n{body}\n$tsql_fn$");
        Catalog(db, name, type, Sql.Text(fn));
        if (fn.ReturnType is not ScalarFunctionReturnType) SaveNames(tr.Names.Values);
    }

    void Backup(BackupDatabaseStatement b, Frame f)
    {
        string db = (b.DatabaseName.Identifier?.Value ?? TypeInfo.Text(Eval(b.DatabaseName.ValueExpression, f))).ToLowerInvariant();
        if (Scalar($"SELECT public.db_id({Sql.Lit(db)})") == null) throw new TsqlError(911, 16, 11, $"Database '{db}' does not exist. Make sure that the name is entered correctly.");
        string path = TypeInfo.Text(Eval(b.Devices[0].PhysicalDevice, f));
        if (!Path.IsPathRooted(path)) path = Path.GetFullPath(Path.Combine(En.Settings.Folder, En.Settings.BackupDirectory, path));
        var cs = new NpgsqlConnectionStringBuilder(En.Settings.Postgres);
        var psi = new ProcessStartInfo(Path.Combine(En.Settings.PgBin, "pg_dump")) { RedirectStandardError = true, UseShellExecute = false };
        foreach (var a in new[] { "-h", cs.Host, "-p", cs.Port.ToString(), "-U", cs.Username, "-d", cs.Database, "-n", db, "-f", path }) psi.ArgumentList.Add(a);
        if (!string.IsNullOrEmpty(cs.Password)) psi.Environment["PGPASSWORD"] = cs.Password;
        using var p = Process.Start(psi);
        string err = p.StandardError.ReadToEnd();
        p.WaitForExit();
        if (p.ExitCode != 0) throw new TsqlError(3201, 16, 1, $"Cannot open backup device '{path}'. {err.Trim()}");
        long size = new FileInfo(path).Length;
        Out.Message(new TsqlError(4035, 10, 1, $"Processed {size / 8192 + 1} pages for database '{db}', file '{db}' on file 1."));
        Out.Message(new TsqlError(3014, 10, 1, $"BACKUP DATABASE successfully processed {size / 8192 + 1} pages."));
    }
}

/// <summary>Names inside a T-SQL function turned into a PostgreSQL function: variables are PL/pgSQL variables.</summary>
sealed class FuncScope : IScope
{
    readonly string fn; readonly Dictionary<string, string> probe;
    public string Db { get; }
    public int DateFirst { get; }
    public FuncScope(string db, string fn, int dateFirst, Dictionary<string, string> probe) { Db = db; this.fn = fn; DateFirst = dateFirst; this.probe = probe; }
    public string Var(string name) => probe != null && probe.TryGetValue(name, out var p) ? p : Sql.Id(name);
    public object Value(string name) => null;
    public string TableVar(string name) => Sql.Id(name + "_" + fn);
    public string ErrorFunction(string name) => "NULL";
    public string Global(string name) => name switch
    {
        "@@ROWCOUNT" => "\"__rowcount\"", "@@IDENTITY" => "public.tsql_identity()", "@@DATEFIRST" => DateFirst.ToString(), "@@SPID" => "pg_backend_pid()",
        "@@SERVERNAME" => "'SQLSTANDIN'", _ => "0"
    };
}

/// <summary>Writes the body of a T-SQL function as PL/pgSQL.</summary>
sealed class PlBuilder
{
    readonly FuncScope fs; readonly Sql tr; readonly string tvf, tvfCreate;
    readonly List<string> decls = new();
    public PlBuilder(FuncScope fs, string tvf, string tvfCreate) { this.fs = fs; tr = new Sql(fs); this.tvf = tvf; this.tvfCreate = tvfCreate; }

    public string Build(IList<TSqlStatement> list)
    {
        var o = new StringBuilder();
        Stmts(list, o);
        return "#variable_conflict use_column\nDECLARE \"__rowcount\" integer := 0; \"__r\" record;\n" + string.Join("\n", decls) + "\nBEGIN\n" + tvfCreate + o + "END";
    }

    void Stmts(IList<TSqlStatement> list, StringBuilder o) { foreach (var s in list) Stmt(s, o); }

    void Stmt(TSqlStatement s, StringBuilder o)
    {
        switch (s)
        {
            case BeginEndBlockStatement b: Stmts(b.StatementList.Statements, o); return;
            case DeclareVariableStatement d:
                foreach (var v in d.Declarations)
                {
                    decls.Add(Sql.Id(v.VariableName.Value) + " " + Sql.PgType(v.DataType) + ";");
                    if (v.Value != null) o.Append(Sql.Id(v.VariableName.Value) + " := " + tr.E(v.Value) + ";\n");
                }
                return;
            case DeclareTableVariableStatement dt:
            {
                string t = fs.TableVar(dt.Body.VariableName.Value);
                o.Append(tr.CreateTable(t, dt.Body.Definition, true, null).Replace("CREATE TEMP TABLE", "CREATE TEMP TABLE IF NOT EXISTS") + "; DELETE FROM " + t + ";\n");
                return;
            }
            case SetVariableStatement sv:
            {
                string v = Sql.Id(sv.Variable.Name), e = tr.E(sv.Expression);
                string op = sv.AssignmentKind switch { AssignmentKind.AddEquals => "+", AssignmentKind.SubtractEquals => "-", AssignmentKind.MultiplyEquals => "*", AssignmentKind.DivideEquals => "/", _ => null };
                o.Append(v + " := " + (op == null ? e : "(" + v + " " + op + " " + e + ")") + ";\n");
                return;
            }
            case SelectStatement sel:
            {
                var t = new Sql(fs);
                string q = t.Select(sel);
                if (t.Assigns.Count == 0) throw new NotSupportedException("a SELECT returning rows inside a function");
                o.Append("FOR \"__r\" IN " + q + " LOOP " + string.Concat(t.Assigns.Select((a, i) => Sql.Id(a.Variable.Name) + " := \"__r\".\"__c" + (i + 1) + "\"; ")) + "END LOOP;\n");
                return;
            }
            case InsertStatement ins: o.Append(new Sql(fs).Insert(ins, out _) + "; GET DIAGNOSTICS \"__rowcount\" = ROW_COUNT;\n"); return;
            case UpdateStatement up: o.Append(new Sql(fs).Update(up, out _) + "; GET DIAGNOSTICS \"__rowcount\" = ROW_COUNT;\n"); return;
            case DeleteStatement del: o.Append(new Sql(fs).Delete(del, out _) + "; GET DIAGNOSTICS \"__rowcount\" = ROW_COUNT;\n"); return;
            case IfStatement i:
                o.Append("IF " + tr.B(i.Predicate) + " THEN\n"); Stmt(i.ThenStatement, o);
                if (i.ElseStatement != null) { o.Append("ELSE\n"); Stmt(i.ElseStatement, o); }
                o.Append("END IF;\n");
                return;
            case WhileStatement w: o.Append("WHILE " + tr.B(w.Predicate) + " LOOP\n"); Stmt(w.Statement, o); o.Append("END LOOP;\n"); return;
            case BreakStatement: o.Append("EXIT;\n"); return;
            case ContinueStatement: o.Append("CONTINUE;\n"); return;
            case ReturnStatement r:
                o.Append(tvf != null ? "RETURN QUERY SELECT * FROM " + tvf + "; RETURN;\n" : "RETURN " + tr.E(r.Expression) + ";\n");
                return;
            case PredicateSetStatement or SetCommandStatement: return;
        }
        throw new NotSupportedException($"{s.GetType().Name} inside a function");
    }
}
