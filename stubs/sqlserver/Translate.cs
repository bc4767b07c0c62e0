// Part of the SQL Server stand-in: translates T-SQL statements and expressions (ScriptDom's AST)
// into PostgreSQL SQL. Each SQL Server database is a PostgreSQL schema; dbo maps within it.
using System.Text;
using Microsoft.SqlServer.TransactSql.ScriptDom;

namespace SqlServerStandIn;

/// <summary>What a translation needs from where the statement runs: variables, globals, database.</summary>
interface IScope
{
    string Db { get; }
    string Var(string name);
    object Value(string name);
    string Global(string name);
    string TableVar(string name);
    string ErrorFunction(string name);
    int DateFirst { get; }
}

sealed class Sql
{
    readonly IScope sc;
    /// <summary>Spelling of the output column names as the statement writes them, by lower-case name.</summary>
    public readonly Dictionary<string, string> Names = new();
    /// <summary>The variables a SELECT @v = ... assigns, in column order.</summary>
    public readonly List<SelectSetVariable> Assigns = new();
    readonly HashSet<string> ctes = new(StringComparer.OrdinalIgnoreCase);
    int depth;
    public Sql(IScope scope) { sc = scope; }

    public static string Id(string s) => "\"" + s.ToLowerInvariant().Replace("\"", "\"\"") + "\"";
    public static string Lit(string s) => "'" + s.Replace("'", "''") + "'";
    static NotSupportedException No(TSqlFragment f) => new($"The stand-in does not support {f.GetType().Name}: {Text(f)}");
    public static string Text(TSqlFragment f)
    {
        if (f?.ScriptTokenStream == null || f.FirstTokenIndex < 0) return f?.GetType().Name;
        var sb = new StringBuilder();
        for (int i = f.FirstTokenIndex; i <= f.LastTokenIndex; i++) sb.Append(f.ScriptTokenStream[i].Text);
        return sb.ToString();
    }

    // ---------------------------------------------------------------- names and types
    public string Table(SchemaObjectName n)
    {
        string b = n.BaseIdentifier.Value, db = n.DatabaseIdentifier?.Value;
        if (b.StartsWith("#")) return Id(b);
        if (db == null && n.SchemaIdentifier == null && ctes.Contains(b)) return Id(b);
        if (db != null && db.Equals("tempdb", StringComparison.OrdinalIgnoreCase)) return Id(b);
        return Id(db ?? sc.Db) + "." + Id(b);
    }

    public static string DbOf(SchemaObjectName n, string current) => (n.DatabaseIdentifier?.Value ?? current).ToLowerInvariant();

    public static string PgType(DataTypeReference d)
    {
        if (d is SqlDataTypeReference s)
        {
            var p = s.Parameters;
            string P(int i) => p.Count > i ? p[i].Value : null;
            switch (s.SqlDataTypeOption)
            {
                case SqlDataTypeOption.BigInt: return "bigint";
                case SqlDataTypeOption.Int: return "integer";
                case SqlDataTypeOption.SmallInt: case SqlDataTypeOption.TinyInt: return "smallint";
                case SqlDataTypeOption.Bit: return "boolean";
                case SqlDataTypeOption.Decimal: case SqlDataTypeOption.Numeric: return $"numeric({P(0) ?? "18"},{P(1) ?? "0"})";
                case SqlDataTypeOption.Money: return "numeric(19,4)";
                case SqlDataTypeOption.SmallMoney: return "numeric(10,4)";
                case SqlDataTypeOption.Float: return P(0) != null && int.Parse(P(0)) <= 24 ? "real" : "double precision";
                case SqlDataTypeOption.Real: return "real";
                case SqlDataTypeOption.DateTime: case SqlDataTypeOption.SmallDateTime: case SqlDataTypeOption.DateTimeOffset: return "timestamp(3)";
                case SqlDataTypeOption.DateTime2: return "timestamp";
                case SqlDataTypeOption.Date: return "date";
                case SqlDataTypeOption.Time: return "time";
                case SqlDataTypeOption.Binary: case SqlDataTypeOption.VarBinary: case SqlDataTypeOption.Image:
                case SqlDataTypeOption.Timestamp: case SqlDataTypeOption.Rowversion: return "bytea";
                case SqlDataTypeOption.UniqueIdentifier: return "uuid";
                default: return "citext";
            }
        }
        return d.Name.BaseIdentifier.Value.ToLowerInvariant() switch { "sysname" => "citext", _ => "text" };
    }

    static bool IsStringType(DataTypeReference d) => PgType(d) is "citext" or "text";

    // ---------------------------------------------------------------- expressions
    public string E(ScalarExpression e)
    {
        switch (e)
        {
            case null: return "NULL";
            case IntegerLiteral i: return i.Value;
            case NumericLiteral n: return n.Value;
            case RealLiteral r: return "(" + r.Value + "::float8)";
            case MoneyLiteral m: return "(" + m.Value.TrimStart('$') + "::numeric)";
            case StringLiteral s: return Lit(s.Value);
            case IdentifierLiteral il: return Lit(il.Value);
            case NullLiteral: return "NULL";
            case BinaryLiteral b: return "'\\x" + b.Value[2..] + "'::bytea";
            case DefaultLiteral: return "DEFAULT";
            case VariableReference v: return sc.Var(v.Name);
            case GlobalVariableExpression g: return sc.Global(g.Name.ToUpperInvariant());
            case ColumnReferenceExpression c: return Col(c);
            case ParenthesisExpression p: return "(" + E(p.Expression) + ")";
            case UnaryExpression u:
                return u.UnaryExpressionType switch { UnaryExpressionType.Negative => "(-" + E(u.Expression) + ")", UnaryExpressionType.BitwiseNot => "(~" + E(u.Expression) + ")", _ => E(u.Expression) };
            case BinaryExpression b:
            {
                string op = b.BinaryExpressionType switch
                {
                    BinaryExpressionType.Add => "+", BinaryExpressionType.Subtract => "-", BinaryExpressionType.Multiply => "*",
                    BinaryExpressionType.Divide => "/", BinaryExpressionType.Modulo => "%", BinaryExpressionType.BitwiseAnd => "&",
                    BinaryExpressionType.BitwiseOr => "|", BinaryExpressionType.BitwiseXor => "#", _ => "||"
                };
                return "(" + E(b.FirstExpression) + " " + op + " " + E(b.SecondExpression) + ")";
            }
            case FunctionCall f: return Func(f);
            case LeftFunctionCall l: return "left(" + E(l.Parameters[0]) + "::text, " + E(l.Parameters[1]) + ")";
            case RightFunctionCall r: return "right(" + E(r.Parameters[0]) + "::text, " + E(r.Parameters[1]) + ")";
            case CastCall c: return Cast(c.DataType, c.Parameter, null);
            case ConvertCall c: return Cast(c.DataType, c.Parameter, c.Style);
            case TryCastCall c: return Cast(c.DataType, c.Parameter, null);
            case TryConvertCall c: return Cast(c.DataType, c.Parameter, c.Style);
            case ScalarSubquery q: return "(" + Q(q.QueryExpression) + ")";
            case SearchedCaseExpression c:
            {
                bool n = Numeric(c.WhenClauses.Select(w => w.ThenExpression).Append(c.ElseExpression));
                return "CASE" + string.Concat(c.WhenClauses.Select(w => " WHEN " + B(w.WhenExpression) + " THEN " + Result(w.ThenExpression, n)))
                    + (c.ElseExpression != null ? " ELSE " + Result(c.ElseExpression, n) : "") + " END";
            }
            case SimpleCaseExpression c:
            {
                bool n = Numeric(c.WhenClauses.Select(w => w.ThenExpression).Append(c.ElseExpression));
                return "CASE " + E(c.InputExpression) + string.Concat(c.WhenClauses.Select(w => " WHEN " + E(w.WhenExpression) + " THEN " + Result(w.ThenExpression, n)))
                    + (c.ElseExpression != null ? " ELSE " + Result(c.ElseExpression, n) : "") + " END";
            }
            case CoalesceExpression c: return "coalesce(" + string.Join(", ", c.Expressions.Select(E)) + ")";
            case NullIfExpression n: return "nullif(" + E(n.FirstExpression) + ", " + E(n.SecondExpression) + ")";
            case IIfCall i: return "CASE WHEN " + B(i.Predicate) + " THEN " + E(i.ThenExpression) + " ELSE " + E(i.ElseExpression) + " END";
            case ParameterlessCall p: return p.ParameterlessCallType == ParameterlessCallType.CurrentTimestamp ? "public.getdate()" : "'dbo'";
        }
        throw No(e);
    }

    // A CASE with a number among its results gives a number: a bit column among them converts to int.
    static bool Numeric(IEnumerable<ScalarExpression> results) => results.Any(r => r is IntegerLiteral || r is NumericLiteral);
    string Result(ScalarExpression e, bool numeric) => numeric && e is ColumnReferenceExpression ? "public.bitnum(" + E(e) + ")" : E(e);

    string Col(ColumnReferenceExpression c)
    {
        if (c.ColumnType == ColumnType.Wildcard) return c.MultiPartIdentifier == null ? "*" : Qual(c.MultiPartIdentifier.Identifiers) + ".*";
        var ids = c.MultiPartIdentifier.Identifiers;
        if (ids.Count == 1) return Id(ids[0].Value);
        return Qual(ids.Take(ids.Count - 1).ToList()) + "." + Id(ids[^1].Value);
    }

    /// <summary>A table qualifier: alias, table, schema.table or db.schema.table.</summary>
    string Qual(IList<Identifier> ids)
    {
        if (ids.Count == 1) return Id(ids[0].Value);
        string t = ids[^1].Value;
        if (t.StartsWith("#")) return Id(t);
        string db = ids.Count >= 3 ? ids[^3].Value : sc.Db;
        return Id(db) + "." + Id(t);
    }

    string Cast(DataTypeReference d, ScalarExpression x, ScalarExpression style)
    {
        string pg = PgType(d);
        if (x is NullLiteral) return "NULL::" + pg;
        string v = E(x), st = style == null ? "NULL" : E(style);
        if (v == "NULL") return "NULL::" + pg;
        switch (pg)
        {
            case "citext": case "text":
            {
                var len = (d as SqlDataTypeReference)?.Parameters.FirstOrDefault();
                string s = "public.tostr(" + v + ", " + st + ")";
                return len != null && len.LiteralType == LiteralType.Integer ? "left(" + s + ", " + len.Value + ")" : s;
            }
            case "timestamp(3)": case "timestamp": return "public.todate(" + v + ", " + st + ")";
            case "date": return "public.todate(" + v + ", " + st + ")::date";
            case "integer": case "bigint": case "smallint": return x is IntegerLiteral ? "(" + v + "::" + pg + ")" : "public.toint(" + v + ")::" + pg;
            case "boolean": return "(" + v + ")::boolean";
            case "double precision": case "real": return "public.tofloat(" + v + ")::" + pg;
            case "bytea": return x is StringLiteral ? "convert_to(" + v + ", 'UTF8')" : "(" + v + ")::bytea";
            default: return "(" + v + ")::" + pg;
        }
    }

    // A number where a datetime is expected counts days from 1900-01-01 (DATEDIFF(d, 0, x)).
    string DateArg(ScalarExpression x) => x is IntegerLiteral ? "(timestamp '1900-01-01' + " + E(x) + " * interval '1 day')" : E(x);

    static string PartName(ScalarExpression e) => e is ColumnReferenceExpression c ? Lit(c.MultiPartIdentifier.Identifiers[^1].Value) : e is Literal l ? Lit(l.Value) : null;

    string Func(FunctionCall f)
    {
        string name = f.FunctionName.Value.ToUpperInvariant();
        var a = f.Parameters;
        string Args(int from = 0) => string.Join(", ", a.Skip(from).Select(E));
        if (f.CallTarget != null)
        {
            if (f.CallTarget is MultiPartIdentifierCallTarget t)
            {
                var ids = t.MultiPartIdentifier.Identifiers;
                string db = ids.Count >= 2 ? ids[^2].Value : sc.Db;
                return Id(db) + "." + Id(f.FunctionName.Value) + "(" + string.Join(", ", a.Where(x => x is not DefaultLiteral).Select(E)) + ")";
            }
            throw No(f);
        }
        string over = f.OverClause == null ? "" : " OVER (" + (f.OverClause.Partitions.Count > 0 ? "PARTITION BY " + string.Join(", ", f.OverClause.Partitions.Select(E)) + " " : "")
            + (f.OverClause.OrderByClause != null ? Order(f.OverClause.OrderByClause) : "") + ")";
        string distinct = f.UniqueRowFilter == UniqueRowFilter.Distinct ? "DISTINCT " : "";
        switch (name)
        {
            // Two untyped texts (literals, text or NULL variables) are typed text, as SQL Server types them varchar.
            case "ISNULL": return "public.isnull(" + (Untyped(a[0]) && Untyped(a[1]) ? "(" + E(a[0]) + ")::text, " + E(a[1]) : Args()) + ")";
            case "GETDATE": case "SYSDATETIME": case "CURRENT_TIMESTAMP": return "public.getdate()";
            case "GETUTCDATE": case "SYSUTCDATETIME": return "(statement_timestamp() AT TIME ZONE 'UTC')::timestamp(3)";
            case "DATEADD": return "public.dateadd(" + PartName(a[0]) + ", " + E(a[1]) + ", " + DateArg(a[2]) + ")";
            case "DATEDIFF": return "public.datediff(" + PartName(a[0]) + ", " + DateArg(a[1]) + ", " + DateArg(a[2]) + ")";
            case "DATEPART": return "public.datepart(" + PartName(a[0]) + ", " + E(a[1]) + ", " + sc.DateFirst + ")";
            case "DATENAME": return "public.datename(" + PartName(a[0]) + ", " + E(a[1]) + ")";
            case "YEAR": case "MONTH": case "DAY": return "public.datepart('" + name.ToLowerInvariant() + "', " + E(a[0]) + ")";
            case "EOMONTH": return "public.eomonth(" + Args() + ")";
            case "DATEFROMPARTS": return "make_date(" + Args() + ")";
            case "LEN": return "public.len(" + E(a[0]) + "::text)";
            case "DATALENGTH": return "octet_length(" + E(a[0]) + ")";
            case "CHARINDEX": return "public.charindex(" + E(a[0]) + "::text, " + E(a[1]) + "::text" + (a.Count > 2 ? ", " + E(a[2]) : "") + ")";
            case "PATINDEX": return "public.patindex(" + E(a[0]) + "::text, " + E(a[1]) + "::text)";
            case "SUBSTRING": return "substring(" + E(a[0]) + "::text, " + E(a[1]) + ", " + E(a[2]) + ")";
            case "REPLACE": return "replace(" + E(a[0]) + "::citext, " + E(a[1]) + "::citext, " + E(a[2]) + "::citext)";
            case "UPPER": case "LOWER": case "LTRIM": case "RTRIM": case "REVERSE": case "TRIM":
                return name.ToLowerInvariant() + "(" + E(a[0]) + "::text)";
            case "SPACE": return "repeat(' ', " + E(a[0]) + ")";
            case "REPLICATE": return "repeat(" + E(a[0]) + "::text, " + E(a[1]) + ")";
            case "STUFF": return "overlay(" + E(a[0]) + "::text placing coalesce(" + E(a[3]) + "::text, '') from " + E(a[1]) + " for " + E(a[2]) + ")";
            case "CHAR": case "NCHAR": return "chr(" + E(a[0]) + ")";
            case "UNICODE": return "ascii(" + E(a[0]) + ")";
            case "QUOTENAME": return "('[' || " + E(a[0]) + " || ']')";
            case "STR": return "lpad(round(" + E(a[0]) + "::numeric, " + (a.Count > 2 ? E(a[2]) : "0") + ")::text, " + (a.Count > 1 ? E(a[1]) : "10") + ")";
            case "CONCAT": return "concat(" + string.Join(", ", a.Select(x => "public.tostr(" + E(x) + ", NULL)")) + ")";
            case "ROUND":
                return a.Count > 2 ? "CASE WHEN " + E(a[2]) + " <> 0 THEN trunc(" + E(a[0]) + "::numeric, " + E(a[1]) + ") ELSE round(" + E(a[0]) + "::numeric, " + E(a[1]) + ") END"
                    : "round(" + E(a[0]) + "::numeric, " + E(a[1]) + ")";
            case "CEILING": return "ceiling(" + E(a[0]) + ")";
            case "SQUARE": return "power(" + E(a[0]) + ", 2)";
            case "LOG": return "ln(" + E(a[0]) + ")";
            case "LOG10": return "log(" + E(a[0]) + ")";
            case "NEWID": return "gen_random_uuid()";
            case "ISNUMERIC": return "public.isnumeric(" + E(a[0]) + "::text)";
            case "ISDATE": return "public.isdate(" + E(a[0]) + "::text)";
            case "COUNT": return "count(" + distinct + (a.Count == 0 ? "*" : Args()) + ")" + over + (over == "" ? "::integer" : "");
            case "COUNT_BIG": return "count(" + distinct + Args() + ")" + over;
            case "SUM": return "public.tsum(" + distinct + Args() + ")" + over;
            case "AVG": case "MIN": case "MAX": return name.ToLowerInvariant() + "(" + distinct + Args() + ")" + over;
            case "STDEV": return "stddev(" + Args() + ")";
            case "STRING_AGG":
                return "string_agg(" + E(a[0]) + "::text, " + E(a[1]) + (f.WithinGroupClause != null ? " " + Order(f.WithinGroupClause.OrderByClause) : "") + ")";
            case "DB_NAME": return a.Count == 0 ? Lit(sc.Db) : "(SELECT nspname::text FROM pg_namespace WHERE oid = " + E(a[0]) + ")";
            case "DB_ID": return a.Count == 0 ? "public.db_id(" + Lit(sc.Db) + ")" : "public.db_id(" + E(a[0]) + ")";
            case "OBJECT_ID": return "public.object_id(" + E(a[0]) + ", " + (a.Count > 1 ? E(a[1]) : "NULL") + ", " + Lit(sc.Db) + ")";
            case "OBJECT_NAME": return "public.object_name(" + E(a[0]) + ")";
            case "SCOPE_IDENTITY": return sc.Global("@@IDENTITY");
            case "IDENT_CURRENT": return "public.ident_current(" + E(a[0]) + ", " + Lit(sc.Db) + ")";
            case "SUSER_SNAME": case "SUSER_NAME": case "USER_NAME": case "CURRENT_USER": case "SYSTEM_USER": return "'dbo'";
            case "HOST_NAME": return "'localhost'";
            case "APP_NAME": return "'SqlClient'";
            case "ERROR_MESSAGE": case "ERROR_NUMBER": case "ERROR_SEVERITY": case "ERROR_STATE": case "ERROR_LINE": case "ERROR_PROCEDURE":
                return sc.ErrorFunction(name);
            case "ROW_NUMBER": case "RANK": case "DENSE_RANK": case "NTILE": case "LAG": case "LEAD": case "FIRST_VALUE": case "LAST_VALUE":
                return name.ToLowerInvariant() + "(" + Args() + ")" + over;
            case "ABS": case "FLOOR": case "POWER": case "SQRT": case "SIGN": case "EXP": case "PI": case "ASCII": case "NULLIF": case "COALESCE":
                return name.ToLowerInvariant() + "(" + Args() + ")";
        }
        return Id(f.FunctionName.Value) + "(" + distinct + Args() + ")" + over;
    }

    // ---------------------------------------------------------------- predicates
    public string B(BooleanExpression b)
    {
        switch (b)
        {
            case BooleanBinaryExpression x: return "(" + B(x.FirstExpression) + (x.BinaryExpressionType == BooleanBinaryExpressionType.And ? " AND " : " OR ") + B(x.SecondExpression) + ")";
            case BooleanNotExpression n: return "(NOT " + B(n.Expression) + ")";
            case BooleanParenthesisExpression p: return "(" + B(p.Expression) + ")";
            case BooleanIsNullExpression n: return "(" + E(n.Expression) + (n.IsNot ? " IS NOT NULL)" : " IS NULL)");
            case BooleanComparisonExpression c:
            {
                // two strings that are not columns still compare case-insensitively
                string a = E(c.FirstExpression), b2 = E(c.SecondExpression);
                if (IsText(c.FirstExpression) && IsText(c.SecondExpression)) { a += "::citext"; b2 += "::citext"; }
                return "(" + a + " " + CompareOp(c.ComparisonType) + " " + b2 + ")";
            }
            case BooleanTernaryExpression t:
                return "(" + E(t.FirstExpression) + (t.TernaryExpressionType == BooleanTernaryExpressionType.NotBetween ? " NOT" : "") + " BETWEEN " + E(t.SecondExpression) + " AND " + E(t.ThirdExpression) + ")";
            case InPredicate i:
                return "(" + E(i.Expression) + (i.NotDefined ? " NOT IN (" : " IN (") + (i.Subquery != null ? Q(i.Subquery.QueryExpression) : string.Join(", ", i.Values.Select(E))) + "))";
            case ExistsPredicate x: return "EXISTS (" + Q(x.Subquery.QueryExpression) + ")";
            case SubqueryComparisonPredicate s:
                return "(" + E(s.Expression) + " " + CompareOp(s.ComparisonType) + (s.SubqueryComparisonPredicateType == SubqueryComparisonPredicateType.All ? " ALL (" : " ANY (") + Q(s.Subquery.QueryExpression) + "))";
            case DistinctPredicate d: return "(" + E(d.FirstExpression) + (d.IsNot ? " IS NOT DISTINCT FROM " : " IS DISTINCT FROM ") + E(d.SecondExpression) + ")";
            case LikePredicate l:
            {
                string not = l.NotDefined ? " NOT" : "";
                object pat = l.SecondExpression is StringLiteral s ? s.Value : l.SecondExpression is VariableReference v ? sc.Value(v.Name) : null;
                if (pat is string p && p.Contains('[') && l.EscapeExpression == null)
                    return "(" + not + " (" + E(l.FirstExpression) + ")::text ~* public.likeregex(" + E(l.SecondExpression) + "))";
                return "((" + E(l.FirstExpression) + ")::text" + not + " ILIKE (" + E(l.SecondExpression) + ")::text ESCAPE " + (l.EscapeExpression != null ? E(l.EscapeExpression) : "''") + ")";
            }
        }
        throw No(b);
    }

    bool IsText(ScalarExpression e) => e is StringLiteral || (e is VariableReference v && sc.Value(v.Name) is string);
    bool Untyped(ScalarExpression e) => IsText(e) || e is NullLiteral || (e is VariableReference v && sc.Var(v.Name) == "NULL");

    static string CompareOp(BooleanComparisonType t) => t switch
    {
        BooleanComparisonType.Equals => "=", BooleanComparisonType.GreaterThan => ">", BooleanComparisonType.LessThan => "<",
        BooleanComparisonType.GreaterThanOrEqualTo => ">=", BooleanComparisonType.LessThanOrEqualTo => "<=",
        BooleanComparisonType.NotLessThan => ">=", BooleanComparisonType.NotGreaterThan => "<=", _ => "<>"
    };

    // ---------------------------------------------------------------- queries
    public string Order(OrderByClause o) => "ORDER BY " + string.Join(", ", o.OrderByElements.Select(x =>
        E(x.Expression) + (x.SortOrder == SortOrder.Descending ? " DESC NULLS LAST" : " ASC NULLS FIRST")));

    public string With(WithCtesAndXmlNamespaces w)
    {
        if (w == null || w.CommonTableExpressions.Count == 0) return "";
        foreach (var c in w.CommonTableExpressions) ctes.Add(c.ExpressionName.Value);
        return "WITH RECURSIVE " + string.Join(", ", w.CommonTableExpressions.Select(c =>
            Id(c.ExpressionName.Value) + (c.Columns.Count > 0 ? "(" + string.Join(", ", c.Columns.Select(x => Id(x.Value))) + ")" : "") + " AS (" + Sub(c.QueryExpression) + ")")) + " ";
    }

    string Sub(QueryExpression q) { depth++; try { return Q(q); } finally { depth--; } }

    public string Q(QueryExpression q)
    {
        string tail = "";
        if (q.OrderByClause != null) tail += " " + Order(q.OrderByClause);
        if (q.OffsetClause != null) tail += " OFFSET " + E(q.OffsetClause.OffsetExpression) + " ROWS" + (q.OffsetClause.FetchExpression != null ? " FETCH NEXT " + E(q.OffsetClause.FetchExpression) + " ROWS ONLY" : "");
        switch (q)
        {
            case QueryParenthesisExpression p: return "(" + Q(p.QueryExpression) + ")" + tail;
            case BinaryQueryExpression b:
            {
                string op = b.BinaryQueryExpressionType switch { BinaryQueryExpressionType.Union => "UNION", BinaryQueryExpressionType.Except => "EXCEPT", _ => "INTERSECT" };
                string first = Q(b.FirstQueryExpression);
                depth++;
                try { return "(" + first + ") " + op + (b.All ? " ALL" : "") + " (" + Q(b.SecondQueryExpression) + ")" + tail; }
                finally { depth--; }
            }
            case QuerySpecification s:
            {
                if (s.ForClause is XmlForClause) return XmlPath(s);
                var sb = new StringBuilder("SELECT ");
                if (s.UniqueRowFilter == UniqueRowFilter.Distinct) sb.Append("DISTINCT ");
                int top = depth;
                depth++;
                try
                {
                    sb.Append(string.Join(", ", s.SelectElements.Select(x => Element(x, top == 0))));
                    if (s.FromClause != null) sb.Append(" FROM ").Append(string.Join(", ", s.FromClause.TableReferences.Select(T)));
                    if (s.WhereClause != null) sb.Append(" WHERE ").Append(B(s.WhereClause.SearchCondition));
                    if (s.GroupByClause != null)
                        sb.Append(" GROUP BY ").Append(string.Join(", ", s.GroupByClause.GroupingSpecifications.Select(g => g is ExpressionGroupingSpecification eg ? E(eg.Expression) : throw No(g))));
                    if (s.HavingClause != null) sb.Append(" HAVING ").Append(B(s.HavingClause.SearchCondition));
                }
                finally { depth--; }
                sb.Append(tail);
                if (s.TopRowFilter != null && !(s.TopRowFilter.Percent && s.TopRowFilter.Expression is IntegerLiteral { Value: "100" }))
                    sb.Append(s.TopRowFilter.Percent ? "" : " LIMIT " + E(s.TopRowFilter.Expression));
                return sb.ToString();
            }
        }
        throw No(q);
    }

    /// <summary>(SELECT expr FROM ... FOR XML PATH('')) joins the rows' values into one string.</summary>
    string XmlPath(QuerySpecification s)
    {
        depth++;
        try
        {
            var parts = s.SelectElements.Select(x => x is SelectScalarExpression se ? "coalesce(public.tostr(" + E(se.Expression) + ", NULL), '')" : throw No(x));
            var sb = new StringBuilder("SELECT string_agg(" + string.Join(" || ", parts) + ", ''" + (s.OrderByClause != null ? " " + Order(s.OrderByClause) : "") + ")");
            if (s.FromClause != null) sb.Append(" FROM ").Append(string.Join(", ", s.FromClause.TableReferences.Select(T)));
            if (s.WhereClause != null) sb.Append(" WHERE ").Append(B(s.WhereClause.SearchCondition));
            return sb.ToString();
        }
        finally { depth--; }
    }

    string Element(SelectElement x, bool top)
    {
        switch (x)
        {
            case SelectSetVariable sv when top: Assigns.Add(sv); return E(sv.Expression) + " AS \"__c" + Assigns.Count + "\"";
            case SelectStarExpression st: return st.Qualifier == null ? "*" : Qual(st.Qualifier.Identifiers) + ".*";
            case SelectScalarExpression se:
            {
                string alias = se.ColumnName?.Value ?? (se.Expression as ColumnReferenceExpression)?.MultiPartIdentifier?.Identifiers[^1].Value;
                if (top && alias != null) Names.TryAdd(alias.ToLowerInvariant(), alias);
                string e = E(se.Expression);
                if (alias != null) return e + " AS " + Id(alias);
                return top ? e + " AS \"?column?\"" : e;
            }
        }
        throw No(x);
    }

    static readonly HashSet<string> Hints = new(StringComparer.OrdinalIgnoreCase) { "nolock", "readpast", "readuncommitted", "updlock", "rowlock", "holdlock", "tablock", "tablockx", "paglock", "xlock" };

    public string T(TableReference t)
    {
        switch (t)
        {
            case NamedTableReference n:
            {
                string alias = n.Alias != null && !Hints.Contains(n.Alias.Value) ? " AS " + Id(n.Alias.Value) : "";
                string sys = SysTable(n.SchemaObject);
                if (sys != null) return sys + (alias != "" ? alias : " AS " + Id(n.SchemaObject.BaseIdentifier.Value));
                return Table(n.SchemaObject) + alias;
            }
            case QualifiedJoin j:
            {
                string kind = j.QualifiedJoinType switch { QualifiedJoinType.LeftOuter => " LEFT JOIN ", QualifiedJoinType.RightOuter => " RIGHT JOIN ", QualifiedJoinType.FullOuter => " FULL JOIN ", _ => " JOIN " };
                return T(j.FirstTableReference) + kind + T(j.SecondTableReference) + " ON " + B(j.SearchCondition);
            }
            case UnqualifiedJoin u:
                return u.UnqualifiedJoinType switch
                {
                    UnqualifiedJoinType.CrossJoin => T(u.FirstTableReference) + " CROSS JOIN " + T(u.SecondTableReference),
                    UnqualifiedJoinType.CrossApply => T(u.FirstTableReference) + " CROSS JOIN LATERAL " + T(u.SecondTableReference),
                    _ => T(u.FirstTableReference) + " LEFT JOIN LATERAL " + T(u.SecondTableReference) + " ON true"
                };
            case JoinParenthesisTableReference p: return "(" + T(p.Join) + ")";
            case QueryDerivedTable d: return "(" + Sub(d.QueryExpression) + ")" + AliasCols(d.Alias, d.Columns);
            case InlineDerivedTable v:
                return "(VALUES " + string.Join(", ", v.RowValues.Select(r => "(" + string.Join(", ", r.ColumnValues.Select(E)) + ")")) + ")" + AliasCols(v.Alias, v.Columns);
            case SchemaObjectFunctionTableReference f:
                return Id(Sql.DbOf(f.SchemaObject, sc.Db)) + "." + Id(f.SchemaObject.BaseIdentifier.Value) + "(" + string.Join(", ", f.Parameters.Where(x => x is not DefaultLiteral).Select(E)) + ")"
                    + AliasCols(f.Alias ?? f.SchemaObject.BaseIdentifier, f.Columns);
            case VariableTableReference v: return sc.TableVar(v.Variable.Name) + (v.Alias != null ? " AS " + Id(v.Alias.Value) : "");
            case FullTextTableReference ft when ft.FullTextFunctionType == FullTextFunctionType.Contains && ft.Columns.Count == 1:
                return "public.containstable(" + Lit(Table(ft.TableName)) + "::regclass, " + Lit(ft.Columns[0].MultiPartIdentifier.Identifiers[^1].Value) + ", " + E(ft.SearchCondition) + ")"
                    + AliasCols(ft.Alias, null);
        }
        throw No(t);
    }

    static string AliasCols(Identifier alias, IList<Identifier> cols) =>
        (alias != null ? " AS " + Id(alias.Value) : " AS \"_t\"") + (cols != null && cols.Count > 0 ? "(" + string.Join(", ", cols.Select(c => Id(c.Value))) + ")" : "");

    string SysTable(SchemaObjectName n)
    {
        string schema = n.SchemaIdentifier?.Value?.ToLowerInvariant(), b = n.BaseIdentifier.Value.ToLowerInvariant();
        string db = Lit(DbOf(n, sc.Db));
        if (schema == "sys" || (schema is null or "dbo" && b is "sysobjects" or "syscolumns"))
            return b switch
            {
                "objects" or "all_objects" or "sysobjects" => "public.sys_objects(" + db + ")",
                "tables" => "(SELECT * FROM public.sys_objects(" + db + ") WHERE type = 'U')",
                "views" => "(SELECT * FROM public.sys_objects(" + db + ") WHERE type = 'V')",
                "procedures" => "(SELECT * FROM public.sys_objects(" + db + ") WHERE type = 'P')",
                "columns" or "syscolumns" => "public.sys_columns(" + db + ")",
                _ => null
            };
        if (schema == "information_schema")
            return b switch
            {
                "tables" => "(SELECT " + db + "::citext AS table_catalog, 'dbo'::citext AS table_schema, name AS table_name, (CASE type WHEN 'U' THEN 'BASE TABLE' ELSE 'VIEW' END)::citext AS table_type FROM public.sys_objects(" + db + ") WHERE type IN ('U', 'V'))",
                "routines" => "(SELECT " + db + "::citext AS routine_catalog, 'dbo'::citext AS routine_schema, name AS routine_name, (CASE type WHEN 'P' THEN 'PROCEDURE' ELSE 'FUNCTION' END)::citext AS routine_type FROM public.sys_objects(" + db + ") WHERE type IN ('P', 'FN', 'IF', 'TF'))",
                "columns" => "(SELECT " + db + "::citext AS table_catalog, 'dbo'::citext AS table_schema, o.name AS table_name, c.name AS column_name, c.column_id AS ordinal_position FROM public.sys_columns(" + db + ") c JOIN public.sys_objects(" + db + ") o ON o.object_id = c.object_id)",
                _ => null
            };
        return null;
    }

    // ---------------------------------------------------------------- statements
    public string Select(SelectStatement s) => With(s.WithCtesAndXmlNamespaces) + Q(s.QueryExpression);

    public string Target(TableReference t) => t switch
    {
        NamedTableReference n => Table(n.SchemaObject),
        VariableTableReference v => sc.TableVar(v.Variable.Name),
        _ => throw No(t)
    };

    string Returning(OutputClause o)
    {
        if (o == null) return "";
        return " RETURNING " + string.Join(", ", o.SelectColumns.Select(x =>
        {
            if (x is SelectStarExpression) return "*";
            var se = (SelectScalarExpression)x;
            string e = se.Expression is ColumnReferenceExpression c && c.MultiPartIdentifier.Identifiers.Count == 2 ? Id(c.MultiPartIdentifier.Identifiers[1].Value) : E(se.Expression);
            string alias = se.ColumnName?.Value ?? (se.Expression as ColumnReferenceExpression)?.MultiPartIdentifier.Identifiers[^1].Value;
            if (alias != null) Names.TryAdd(alias.ToLowerInvariant(), alias);
            return alias != null ? e + " AS " + Id(alias) : e;
        }));
    }

    public string Insert(InsertStatement s, out string table)
    {
        var i = s.InsertSpecification;
        table = Target(i.Target);
        var sb = new StringBuilder(With(s.WithCtesAndXmlNamespaces) + "INSERT INTO " + table);
        if (i.Columns.Count > 0) sb.Append(" (" + string.Join(", ", i.Columns.Select(c => Id(c.MultiPartIdentifier.Identifiers[^1].Value))) + ")");
        switch (i.InsertSource)
        {
            case ValuesInsertSource v when v.IsDefaultValues: sb.Append(" DEFAULT VALUES"); break;
            case ValuesInsertSource v: sb.Append(" VALUES " + string.Join(", ", v.RowValues.Select(r => "(" + string.Join(", ", r.ColumnValues.Select(E)) + ")"))); break;
            case SelectInsertSource q: depth++; sb.Append(" " + Q(q.Select)); depth--; break;
            default: return null;
        }
        return sb + Returning(i.OutputClause);
    }

    /// <summary>The table an UPDATE/DELETE ... FROM names as its target, found among the FROM clause's tables.</summary>
    static NamedTableReference FindTarget(TableReference t, string name)
    {
        switch (t)
        {
            case NamedTableReference n when (n.Alias?.Value ?? n.SchemaObject.BaseIdentifier.Value).Equals(name, StringComparison.OrdinalIgnoreCase): return n;
            case JoinTableReference j: return FindTarget(j.FirstTableReference, name) ?? FindTarget(j.SecondTableReference, name);
            case JoinParenthesisTableReference p: return FindTarget(p.Join, name);
        }
        return null;
    }

    (string table, string from, string join) DmlFrom(TableReference target, FromClause from)
    {
        string table = Target(target);
        if (from == null) return (table, null, null);
        string name = target is NamedTableReference n ? n.SchemaObject.BaseIdentifier.Value : null;
        NamedTableReference found = null;
        if (name != null) foreach (var r in from.TableReferences) found ??= FindTarget(r, name);
        string fromSql = string.Join(", ", from.TableReferences.Select(T));
        if (found == null) return (table, fromSql, null);
        string alias = Id(found.Alias?.Value ?? found.SchemaObject.BaseIdentifier.Value);
        return (Table(found.SchemaObject) + " AS \"__t\"", fromSql, "\"__t\".ctid = " + alias + ".ctid");
    }

    public string Update(UpdateStatement s, out string table)
    {
        var u = s.UpdateSpecification;
        var (t, from, join) = DmlFrom(u.Target, u.FromClause);
        table = t;
        var sets = u.SetClauses.Select(c =>
        {
            if (c is not AssignmentSetClause a || a.Column == null) throw No(c);
            string col = Id(a.Column.MultiPartIdentifier.Identifiers[^1].Value), v = E(a.NewValue);
            string op = a.AssignmentKind switch { AssignmentKind.AddEquals => "+", AssignmentKind.SubtractEquals => "-", AssignmentKind.MultiplyEquals => "*", AssignmentKind.DivideEquals => "/", _ => null };
            return col + " = " + (op == null ? v : Col(a.Column) + " " + op + " " + v);
        });
        var sb = new StringBuilder(With(s.WithCtesAndXmlNamespaces) + "UPDATE " + t + " SET " + string.Join(", ", sets));
        if (from != null) sb.Append(" FROM " + from);
        var conds = new[] { join, u.WhereClause != null ? B(u.WhereClause.SearchCondition) : null }.Where(x => x != null).ToList();
        if (conds.Count > 0) sb.Append(" WHERE " + string.Join(" AND ", conds));
        return sb + Returning(u.OutputClause);
    }

    public string Delete(DeleteStatement s, out string table)
    {
        var d = s.DeleteSpecification;
        var (t, from, join) = DmlFrom(d.Target, d.FromClause);
        table = t;
        var sb = new StringBuilder(With(s.WithCtesAndXmlNamespaces) + "DELETE FROM " + t);
        if (from != null) sb.Append(" USING " + from);
        var conds = new[] { join, d.WhereClause != null ? B(d.WhereClause.SearchCondition) : null }.Where(x => x != null).ToList();
        if (conds.Count > 0) sb.Append(" WHERE " + string.Join(" AND ", conds));
        return sb + Returning(d.OutputClause);
    }

    // ---------------------------------------------------------------- DDL
    public string Column(ColumnDefinition c, List<string> names)
    {
        names?.Add(c.ColumnIdentifier.Value);
        if (c.ComputedColumnExpression != null)
            return Id(c.ColumnIdentifier.Value) + " text GENERATED ALWAYS AS (" + E(c.ComputedColumnExpression) + ") STORED";
        var sb = new StringBuilder(Id(c.ColumnIdentifier.Value) + " " + PgType(c.DataType));
        if (c.IdentityOptions != null)
            sb.Append(" GENERATED BY DEFAULT AS IDENTITY" + (c.IdentityOptions.IdentitySeed != null ? " (START WITH " + E(c.IdentityOptions.IdentitySeed) + " INCREMENT BY " + E(c.IdentityOptions.IdentityIncrement) + ")" : ""));
        if (c.DefaultConstraint != null) sb.Append(" DEFAULT " + E(c.DefaultConstraint.Expression));
        foreach (var k in c.Constraints) sb.Append(" " + Constraint(k, c.ColumnIdentifier.Value));
        return sb.ToString();
    }

    public string Constraint(ConstraintDefinition k, string column = null)
    {
        string name = k.ConstraintIdentifier != null ? "CONSTRAINT " + Id(k.ConstraintIdentifier.Value) + " " : "";
        switch (k)
        {
            case NullableConstraintDefinition n: return n.Nullable ? "NULL" : "NOT NULL";
            case UniqueConstraintDefinition u:
                return name + (u.IsPrimaryKey ? "PRIMARY KEY" : "UNIQUE") + (u.Columns.Count > 0 ? " (" + string.Join(", ", u.Columns.Select(c => Id(c.Column.MultiPartIdentifier.Identifiers[^1].Value))) + ")" : "");
            case ForeignKeyConstraintDefinition f:
                return name + (f.Columns.Count > 0 && column == null ? "FOREIGN KEY (" + string.Join(", ", f.Columns.Select(c => Id(c.Value))) + ") " : "")
                    + "REFERENCES " + Table(f.ReferenceTableName) + (f.ReferencedTableColumns.Count > 0 ? " (" + string.Join(", ", f.ReferencedTableColumns.Select(c => Id(c.Value))) + ")" : "")
                    + (f.DeleteAction == DeleteUpdateAction.Cascade ? " ON DELETE CASCADE" : f.DeleteAction == DeleteUpdateAction.SetNull ? " ON DELETE SET NULL" : "")
                    + (f.UpdateAction == DeleteUpdateAction.Cascade ? " ON UPDATE CASCADE" : "");
            case CheckConstraintDefinition c: return name + "CHECK (" + B(c.CheckCondition) + ")";
            case DefaultConstraintDefinition d: return "DEFAULT " + E(d.Expression);
        }
        throw No(k);
    }

    public string CreateTable(string table, TableDefinition d, bool temp, List<string> names)
    {
        var parts = d.ColumnDefinitions.Select(c => Column(c, names)).Concat(d.TableConstraints.Select(k => Constraint(k)));
        return "CREATE " + (temp ? "TEMP " : "") + "TABLE " + table + " (" + string.Join(", ", parts) + ")";
    }
}
