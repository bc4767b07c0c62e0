// Stand-in for classic ADO (the COM library ADODB): Connection, Recordset, Command,
// Parameter(s), Field(s) and the enums the code uses, working over System.Data.SqlClient.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;

namespace ADODB
{
    public enum ObjectStateEnum { adStateClosed = 0, adStateOpen = 1 }

    public enum ParameterDirectionEnum { adParamUnknown = 0, adParamInput = 1, adParamOutput = 2, adParamInputOutput = 3, adParamReturnValue = 4 }

    public enum DataTypeEnum
    {
        adCurrency = 6, adDate = 7, adBoolean = 11, adInteger = 3, adBigInt = 20,
        adDBTimeStamp = 135, adVarChar = 200, adLongVarChar = 201, adVarWChar = 202
    }

    [ProgId("ADODB.Connection")]
    public class Connection
    {
        // An open connection keeps its connection string; each statement takes a pooled SqlClient
        // connection for its run and gives it back, so a connection kept open for a whole session
        // (Session("conexiune")) holds none of the pool while idle.
        private string connectionString;
        public int ConnectionTimeout = 15;

        public ObjectStateEnum State
        {
            get { return connectionString != null ? ObjectStateEnum.adStateOpen : ObjectStateEnum.adStateClosed; }
        }

        // The "Provider=...;" part names the OLE DB provider and is set aside; the rest goes to SqlClient.
        public void Open(string ConnectionString = "", string UserID = "", string Password = "", int Options = -1)
        {
            var b = new SqlConnectionStringBuilder(Regex.Replace(ConnectionString ?? "", @"(^|;)\s*Provider\s*=[^;]*", "$1"));
            if (!string.IsNullOrEmpty(UserID)) b.UserID = UserID;
            if (!string.IsNullOrEmpty(Password)) b.Password = Password;
            b.ConnectTimeout = ConnectionTimeout;
            using (var sql = new SqlConnection(b.ConnectionString)) sql.Open();
            connectionString = b.ConnectionString;
        }

        public void Close()
        {
            connectionString = null;
        }

        internal SqlConnection Connect()
        {
            if (connectionString == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            var sql = new SqlConnection(connectionString);
            sql.Open();
            return sql;
        }
    }

    public class Field
    {
        private readonly Recordset rs;
        private readonly int ordinal;
        internal Field(Recordset rs, int ordinal) { this.rs = rs; this.ordinal = ordinal; }

        public string Name { get { return rs.Table.Columns[ordinal].ColumnName; } }

        public object Value
        {
            get
            {
                if (rs.BOF || rs.EOF) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.");
                return rs.Table.Rows[rs.Position][ordinal];
            }
        }
    }

    public class Fields
    {
        private readonly Recordset rs;
        internal Fields(Recordset rs) { this.rs = rs; }

        public int Count { get { return rs.Table.Columns.Count; } }

        public Field this[object Index]
        {
            get
            {
                int i = Index is string ? rs.Table.Columns.IndexOf((string)Index) : Convert.ToInt32(Index);
                if (i < 0 || i >= Count) throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
                return new Field(rs, i);
            }
        }
    }

    // A static cursor: the rows are read when the recordset opens.
    [ProgId("ADODB.Recordset")]
    public class Recordset
    {
        internal DataTable Table;
        internal int Position;

        public ObjectStateEnum State { get { return Table == null ? ObjectStateEnum.adStateClosed : ObjectStateEnum.adStateOpen; } }

        public void Open(object Source, object ActiveConnection, int CursorType = -1, int LockType = -1, int Options = -1)
        {
            if (Table != null) throw new InvalidOperationException("Operation is not allowed when the object is open.");
            var conn = (Connection)ActiveConnection;
            var table = new DataTable();
            using (var sql = conn.Connect())
            using (var cmd = new SqlCommand(Convert.ToString(Source), sql))
            using (var da = new SqlDataAdapter(cmd))
                da.Fill(table);
            Load(table);
        }

        // A statement that returns no result set leaves the recordset closed.
        internal void Load(DataTable table)
        {
            Table = table.Columns.Count == 0 ? null : table;
            Position = 0;
        }

        public void Close()
        {
            if (Table == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
            Table = null;
        }

        private DataTable Opened
        {
            get
            {
                if (Table == null) throw new InvalidOperationException("Operation is not allowed when the object is closed.");
                return Table;
            }
        }

        public bool BOF { get { return Opened.Rows.Count == 0 || Position < 0; } }
        public bool EOF { get { return Opened.Rows.Count == 0 || Position >= Table.Rows.Count; } }
        public int RecordCount { get { return Opened.Rows.Count; } }
        public Fields Fields { get { return new Fields(this); } }

        public void MoveFirst() { if (RecordCount > 0) Position = 0; }
        public void MoveNext()
        {
            if (EOF) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.");
            Position++;
        }
        public void Move(int NumRecords)
        {
            if (NumRecords != 0 && (NumRecords > 0 ? EOF : BOF)) throw new InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted.");
            Position = Math.Max(-1, Math.Min(Table.Rows.Count, Position + NumRecords));
        }
    }

    public class Parameter
    {
        public string Name;
        public DataTypeEnum Type;
        public ParameterDirectionEnum Direction;
        public int Size;
        public object Value;
    }

    public class Parameters
    {
        internal readonly List<Parameter> List = new List<Parameter>();

        public int Count { get { return List.Count; } }

        public void Append(Parameter Object) { List.Add(Object); }

        public Parameter this[object Index]
        {
            get
            {
                if (!(Index is string)) return List[Convert.ToInt32(Index)];
                var p = List.Find(x => string.Equals(x.Name, (string)Index, StringComparison.OrdinalIgnoreCase));
                if (p == null) throw new IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.");
                return p;
            }
        }
    }

    [ProgId("ADODB.Command")]
    public class Command
    {
        public object ActiveConnection;
        public string CommandText = "";
        public readonly Parameters Parameters = new Parameters();

        public Parameter CreateParameter(string Name = "", DataTypeEnum Type = 0, ParameterDirectionEnum Direction = ParameterDirectionEnum.adParamInput, int Size = 0, object Value = null)
        {
            return new Parameter { Name = Name, Type = Type, Direction = Direction, Size = Size, Value = Value is Missing ? null : Value };
        }

        private static SqlDbType SqlType(DataTypeEnum t)
        {
            switch (t)
            {
                case DataTypeEnum.adInteger: return SqlDbType.Int;
                case DataTypeEnum.adBigInt: return SqlDbType.BigInt;
                case DataTypeEnum.adBoolean: return SqlDbType.Bit;
                case DataTypeEnum.adCurrency: return SqlDbType.Money;
                case DataTypeEnum.adDate:
                case DataTypeEnum.adDBTimeStamp: return SqlDbType.DateTime;
                case DataTypeEnum.adVarWChar: return SqlDbType.NVarChar;
                default: return SqlDbType.VarChar;
            }
        }

        private static SqlParameter ToSql(Parameter p, string name)
        {
            var sp = new SqlParameter(name, SqlType(p.Type)) { Value = p.Value ?? DBNull.Value };
            if (p.Type == DataTypeEnum.adVarChar || p.Type == DataTypeEnum.adVarWChar || p.Type == DataTypeEnum.adLongVarChar)
                sp.Size = p.Size > 0 && p.Type != DataTypeEnum.adLongVarChar ? p.Size : -1;
            sp.Direction = p.Direction == ParameterDirectionEnum.adParamOutput || p.Direction == ParameterDirectionEnum.adParamReturnValue
                ? ParameterDirection.Output
                : p.Direction == ParameterDirectionEnum.adParamInputOutput ? ParameterDirection.InputOutput : ParameterDirection.Input;
            return sp;
        }

        // "{?=call proc(?,?)}" (ODBC call escape) binds the parameters by position: the first one takes
        // the return value when the text starts with "?=", the rest fill the "?" marks in order.
        // It runs as "EXEC @r = proc @p0, @p1 OUTPUT", so positions, not names, decide.
        public Recordset Execute()
        {
            var cmd = new SqlCommand();
            var bound = new List<KeyValuePair<Parameter, SqlParameter>>();
            var m = Regex.Match(CommandText, @"^\s*\{\s*(\?\s*=\s*)?call\s+([^\s(}]+)\s*(?:\((.*)\))?\s*\}\s*$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            if (m.Success)
            {
                int next = 0;
                var sql = new StringBuilder("EXEC ");
                if (m.Groups[1].Success)
                {
                    var sp = ToSql(Parameters[next++], "@p_ret");
                    bound.Add(new KeyValuePair<Parameter, SqlParameter>(Parameters[next - 1], sp));
                    sql.Append("@p_ret = ");
                }
                sql.Append(m.Groups[2].Value);
                string args = m.Groups[3].Value.Trim();
                if (args.Length > 0)
                {
                    var parts = args.Split(',');
                    for (int i = 0; i < parts.Length; i++)
                    {
                        sql.Append(i == 0 ? " " : ", ");
                        if (parts[i].Trim() != "?") { sql.Append(parts[i].Trim()); continue; }
                        var p = Parameters[next++];
                        var sp = ToSql(p, "@p" + i);
                        bound.Add(new KeyValuePair<Parameter, SqlParameter>(p, sp));
                        sql.Append(sp.ParameterName);
                        if (sp.Direction != ParameterDirection.Input) sql.Append(" OUTPUT");
                    }
                }
                cmd.CommandText = sql.ToString();
            }
            else
            {
                cmd.CommandText = CommandText;
                foreach (var p in Parameters.List)
                    bound.Add(new KeyValuePair<Parameter, SqlParameter>(p, ToSql(p, "@" + p.Name)));
            }
            foreach (var b in bound) cmd.Parameters.Add(b.Value);

            var table = new DataTable();
            using (cmd.Connection = ((Connection)ActiveConnection).Connect())
            using (cmd)
            using (var reader = cmd.ExecuteReader())
            {
                if (reader.FieldCount > 0) table.Load(reader);
                while (!reader.IsClosed && reader.NextResult()) { }
            }
            foreach (var b in bound)
                if (b.Value.Direction != ParameterDirection.Input) b.Key.Value = b.Value.Value;
            var rs = new Recordset();
            rs.Load(table);
            return rs;
        }
    }
}
