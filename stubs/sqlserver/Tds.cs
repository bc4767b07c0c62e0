// Stands in for Microsoft SQL Server's network side: the TDS 7.4 protocol over TCP as
// System.Data.SqlClient speaks it (pre-login without encryption, Login7, SQL batches, RPC calls,
// transaction manager requests, attention, connection reset).
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

/// <summary>TYPE_INFO of one column or parameter, with the reading and writing of its values.</summary>
sealed class TypeInfo
{
    public byte Type; public int Len; public byte Prec, Scale; public byte[] Coll;
    public static readonly byte[] Collation = { 0x18, 0x04, 0xD0, 0x00, 0x00 }; // Romanian_CI_AS (code page 1250)
    static readonly DateTime Base1900 = new DateTime(1900, 1, 1), Base1 = new DateTime(1, 1, 1);
    bool VarLen => Type is 0xE7 or 0xEF or 0xA7 or 0xAF or 0xA5 or 0xAD;
    bool Plp => (VarLen && Len == 0xFFFF) || Type == 0xF1;
    bool Unicode => Type is 0xE7 or 0xEF or 0x63;
    static int FixedSize(byte t) => t switch { 0x30 => 1, 0x32 => 1, 0x34 => 2, 0x38 => 4, 0x7F => 8, 0x3B => 4, 0x3E => 8, 0x3D => 8, 0x3A => 4, 0x3C => 8, 0x7A => 4, 0x1F => 0, _ => -1 };
    static int TimeLen(int scale) => scale <= 2 ? 3 : scale <= 4 ? 4 : 5;

    public static Encoding AnsiEncoding(byte[] coll)
    {
        int lcid = coll == null ? 0x409 : (coll[0] | coll[1] << 8 | (coll[2] & 0x0F) << 16);
        return Encoding.GetEncoding(lcid switch { 0x418 or 0x405 or 0x40E or 0x415 or 0x41A or 0x41B or 0x424 => 1250, 0x419 or 0x402 => 1251, _ => 1252 });
    }

    public static TypeInfo Read(BinaryReader r)
    {
        var t = new TypeInfo { Type = r.ReadByte() };
        if (FixedSize(t.Type) >= 0) { t.Len = FixedSize(t.Type); return t; }
        switch (t.Type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24: t.Len = r.ReadByte(); break;
            case 0x6A: case 0x6C: t.Len = r.ReadByte(); t.Prec = r.ReadByte(); t.Scale = r.ReadByte(); break;
            case 0x28: break;
            case 0x29: case 0x2A: case 0x2B: t.Scale = r.ReadByte(); break;
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: t.Len = r.ReadUInt16(); t.Coll = r.ReadBytes(5); break;
            case 0xA5: case 0xAD: t.Len = r.ReadUInt16(); break;
            case 0x23: case 0x63: t.Len = r.ReadInt32(); t.Coll = r.ReadBytes(5); break;
            case 0x22: case 0x62: t.Len = r.ReadInt32(); break;
            case 0xF1: if (r.ReadByte() == 1) { BVarChar(r); BVarChar(r); r.ReadBytes(r.ReadUInt16() * 2); } break;
            default: throw new NotSupportedException($"TDS type 0x{t.Type:X2} is not supported");
        }
        return t;
    }

    public void Write(BinaryWriter w)
    {
        w.Write(Type);
        switch (Type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24: w.Write((byte)Len); break;
            case 0x6A: case 0x6C: w.Write((byte)Len); w.Write(Prec); w.Write(Scale); break;
            case 0x29: case 0x2A: case 0x2B: w.Write(Scale); break;
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: w.Write((ushort)Len); w.Write(Coll ?? Collation); break;
            case 0xA5: case 0xAD: w.Write((ushort)Len); break;
            case 0x23: case 0x63: w.Write(Len); w.Write(Coll ?? Collation); break;
            case 0x22: case 0x62: w.Write(Len); break;
            case 0xF1: w.Write((byte)0); break;
        }
    }

    public static string BVarChar(BinaryReader r) => Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));

    /// <summary>The SQL type text of this TYPE_INFO, for declaring an RPC parameter.</summary>
    public string SqlType => Type switch
    {
        0x30 => "tinyint", 0x34 => "smallint", 0x38 => "int", 0x7F => "bigint", 0x32 or 0x68 => "bit",
        0x26 => Len switch { 1 => "tinyint", 2 => "smallint", 8 => "bigint", _ => "int" },
        0x3B => "real", 0x3E => "float", 0x6D => Len == 4 ? "real" : "float",
        0x6A or 0x6C => $"decimal({Prec},{Scale})", 0x3C or 0x7A or 0x6E => "money",
        0x3D or 0x3A or 0x6F or 0x2A or 0x2B => "datetime", 0x28 => "date", 0x29 => "time", 0x24 => "uniqueidentifier",
        0xA5 or 0xAD or 0x22 => "varbinary(max)", 0x62 => "sql_variant", _ => "nvarchar(max)"
    };

    public object ReadValue(BinaryReader r)
    {
        int fixedSize = FixedSize(Type);
        if (fixedSize >= 0) return fixedSize == 0 ? null : Decode(r.ReadBytes(fixedSize), Type);
        if (Plp) return ReadPlp(r);
        int len;
        switch (Type)
        {
            case 0xE7: case 0xEF: case 0xA7: case 0xAF: case 0xA5: case 0xAD:
                len = r.ReadUInt16(); if (len == 0xFFFF) return null; break;
            case 0x23: case 0x63: case 0x22:
                len = r.ReadInt32(); if (len == -1) return null; break;
            case 0x62:
                len = r.ReadInt32(); if (len == 0) return null;
                byte bt = r.ReadByte(); var props = r.ReadBytes(r.ReadByte()); var data = r.ReadBytes(len - 2 - props.Length);
                return new TypeInfo { Type = bt, Coll = props.Length >= 7 ? props[..5] : null, Scale = props.Length > 1 ? props[1] : (props.Length == 1 ? props[0] : (byte)0) }.Decode(data);
            default: len = r.ReadByte(); if (len == 0) return null; break;
        }
        return Decode(r.ReadBytes(len));
    }

    object ReadPlp(BinaryReader r)
    {
        ulong total = r.ReadUInt64();
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        for (uint n; (n = r.ReadUInt32()) != 0;) ms.Write(r.ReadBytes((int)n));
        return Decode(ms.ToArray());
    }

    object Decode(byte[] b) => Decode(b, Type);

    object Decode(byte[] b, byte type)
    {
        switch (type)
        {
            case 0x30: return b[0];
            case 0x32: case 0x68: return b[0] != 0;
            case 0x34: return BitConverter.ToInt16(b);
            case 0x38: return BitConverter.ToInt32(b);
            case 0x7F: return BitConverter.ToInt64(b);
            case 0x26: return b.Length switch { 1 => b[0], 2 => BitConverter.ToInt16(b), 4 => BitConverter.ToInt32(b), _ => (object)BitConverter.ToInt64(b) };
            case 0x3B: return BitConverter.ToSingle(b);
            case 0x3E: return BitConverter.ToDouble(b);
            case 0x6D: return b.Length == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
            case 0x3C: case 0x7A: case 0x6E:
                return b.Length == 4 ? BitConverter.ToInt32(b) / 10000m : ((long)BitConverter.ToInt32(b, 0) << 32 | BitConverter.ToUInt32(b, 4)) / 10000m;
            case 0x3D: case 0x3A: case 0x6F:
                if (b.Length == 4) return Base1900.AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2));
                return Base1900.AddDays(BitConverter.ToInt32(b)).AddTicks((long)Math.Round(BitConverter.ToUInt32(b, 4) * 100000m / 3m));
            case 0x6A: case 0x6C:
            {
                var mag = new BigInteger(b.AsSpan(1), isUnsigned: true);
                var d = (decimal)mag / (decimal)BigInteger.Pow(10, Scale);
                return b[0] == 1 ? d : -d;
            }
            case 0x24: return new Guid(b);
            case 0x28: return Base1.AddDays(b[0] | b[1] << 8 | b[2] << 16);
            case 0x29: return TimeSpan.FromTicks(TimeTicks(b, 0, b.Length));
            case 0x2A: case 0x2B:
            {
                int tl = TimeLen(Scale);
                var dt = Base1.AddDays(b[tl] | b[tl + 1] << 8 | b[tl + 2] << 16).AddTicks(TimeTicks(b, 0, tl));
                return type == 0x2B ? dt.AddMinutes(BitConverter.ToInt16(b, tl + 3)) : dt;
            }
            case 0xE7: case 0xEF: case 0x63: case 0xF1: return Encoding.Unicode.GetString(b);
            case 0xA7: case 0xAF: case 0x23: return AnsiEncoding(Coll).GetString(b);
            default: return b;
        }
    }

    long TimeTicks(byte[] b, int at, int len)
    {
        long v = 0;
        for (int i = len - 1; i >= 0; i--) v = v << 8 | b[at + i];
        for (int s = Scale; s < 7; s++) v *= 10;
        return v;
    }

    /// <summary>The TYPE_INFO a result column of this .NET type takes.</summary>
    public static TypeInfo ForColumn(Type t, List<object[]> rows, int col)
    {
        if (t == typeof(int)) return new TypeInfo { Type = 0x26, Len = 4 };
        if (t == typeof(long)) return new TypeInfo { Type = 0x26, Len = 8 };
        if (t == typeof(short)) return new TypeInfo { Type = 0x26, Len = 2 };
        if (t == typeof(byte)) return new TypeInfo { Type = 0x26, Len = 1 };
        if (t == typeof(bool)) return new TypeInfo { Type = 0x68, Len = 1 };
        if (t == typeof(double)) return new TypeInfo { Type = 0x6D, Len = 8 };
        if (t == typeof(float)) return new TypeInfo { Type = 0x6D, Len = 4 };
        if (t == typeof(DateTime)) return new TypeInfo { Type = 0x6F, Len = 8 };
        if (t == typeof(Guid)) return new TypeInfo { Type = 0x24, Len = 16 };
        if (t == typeof(decimal))
        {
            int scale = 0, digits = 1;
            foreach (var r in rows)
                if (r[col] is decimal d) { scale = Math.Max(scale, d.Scale); digits = Math.Max(digits, Math.Truncate(Math.Abs(d)).ToString().Length); }
            scale = Math.Min(scale, 38 - digits);
            return new TypeInfo { Type = 0x6A, Len = 17, Prec = 38, Scale = (byte)scale };
        }
        bool big = false;
        if (t == typeof(byte[]))
        {
            foreach (var r in rows) if (r[col] is byte[] b && b.Length > 8000) big = true;
            return new TypeInfo { Type = 0xA5, Len = big ? 0xFFFF : 8000 };
        }
        foreach (var r in rows) if (r[col] != null && Text(r[col]).Length > 4000) big = true;
        return new TypeInfo { Type = 0xE7, Len = big ? 0xFFFF : 8000, Coll = Collation };
    }

    public static string Text(object v) => v switch
    {
        string s => s, bool b => b ? "1" : "0", DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff"),
        IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture), _ => v.ToString()
    };

    public void WriteValue(BinaryWriter w, object v)
    {
        if (v is DBNull) v = null;
        int fixedSize = FixedSize(Type);
        if (fixedSize >= 0 || Type is 0x26 or 0x68 or 0x6D or 0x6E or 0x6F or 0x24 or 0x28 or 0x29 or 0x2A or 0x2B or 0x6A or 0x6C)
        {
            byte[] b = v == null ? null : Encode(v);
            if (fixedSize < 0) { if (b == null) { w.Write((byte)0); return; } w.Write((byte)b.Length); }
            else if (b == null) throw new InvalidOperationException("NULL in a fixed-length type");
            w.Write(b);
            return;
        }
        byte[] data = v == null ? null : Unicode ? Encoding.Unicode.GetBytes(Text(v))
            : Type is 0xA7 or 0xAF or 0x23 ? AnsiEncoding(Coll).GetBytes(Text(v)) : v as byte[] ?? Encoding.UTF8.GetBytes(Text(v));
        if (Plp)
        {
            if (data == null) { w.Write(ulong.MaxValue); return; }
            w.Write((ulong)data.Length);
            if (data.Length > 0) { w.Write(data.Length); w.Write(data); }
            w.Write(0);
        }
        else if (Type is 0x23 or 0x63 or 0x22)
        {
            if (data == null) { w.Write(-1); return; }
            w.Write(data.Length); w.Write(data);
        }
        else
        {
            if (data == null) { w.Write((ushort)0xFFFF); return; }
            if (data.Length > Len && Len > 0) data = data[..(Len - (Unicode && Len % 2 == 1 ? 1 : 0))];
            w.Write((ushort)data.Length); w.Write(data);
        }
    }

    byte[] Encode(object v)
    {
        var inv = System.Globalization.CultureInfo.InvariantCulture;
        switch (Type)
        {
            case 0x30: return new[] { Convert.ToByte(v, inv) };
            case 0x32: case 0x68: return new[] { (byte)(Convert.ToBoolean(v is string s0 ? (s0 == "1" || s0.Equals("true", StringComparison.OrdinalIgnoreCase)) : v, inv) ? 1 : 0) };
            case 0x34: return BitConverter.GetBytes(Convert.ToInt16(v, inv));
            case 0x38: return BitConverter.GetBytes(Convert.ToInt32(v, inv));
            case 0x7F: return BitConverter.GetBytes(Convert.ToInt64(v, inv));
            case 0x26: return Len switch
            {
                1 => new[] { Convert.ToByte(v, inv) }, 2 => BitConverter.GetBytes(Convert.ToInt16(v, inv)),
                4 => BitConverter.GetBytes(Convert.ToInt32(v, inv)), _ => BitConverter.GetBytes(Convert.ToInt64(v, inv))
            };
            case 0x3B: return BitConverter.GetBytes(Convert.ToSingle(v, inv));
            case 0x3E: return BitConverter.GetBytes(Convert.ToDouble(v, inv));
            case 0x6D: return Len == 4 ? BitConverter.GetBytes(Convert.ToSingle(v, inv)) : BitConverter.GetBytes(Convert.ToDouble(v, inv));
            case 0x3C: case 0x7A: case 0x6E:
            {
                long m = (long)Math.Round(Convert.ToDecimal(v, inv) * 10000m);
                if (Len == 4 || Type == 0x7A) return BitConverter.GetBytes((int)m);
                return BitConverter.GetBytes((int)(m >> 32)).Concat(BitConverter.GetBytes((uint)m)).ToArray();
            }
            case 0x3D: case 0x3A: case 0x6F:
            {
                var d = ToDate(v);
                if (Len == 4) return BitConverter.GetBytes((ushort)(d - Base1900).Days).Concat(BitConverter.GetBytes((ushort)d.TimeOfDay.TotalMinutes)).ToArray();
                int days = (int)Math.Floor((d - Base1900).TotalDays);
                uint ticks = (uint)Math.Round((d - Base1900.AddDays(days)).Ticks * 3m / 100000m);
                return BitConverter.GetBytes(days).Concat(BitConverter.GetBytes(ticks)).ToArray();
            }
            case 0x6A: case 0x6C:
            {
                decimal d = Math.Round(Convert.ToDecimal(v, inv), Scale, MidpointRounding.AwayFromZero);
                var mag = BigInteger.Parse(Math.Abs(d).ToString("F" + Scale, inv).Replace(".", ""));
                int n = Prec <= 9 ? 4 : Prec <= 19 ? 8 : Prec <= 28 ? 12 : 16;
                var bytes = new byte[n + 1];
                bytes[0] = (byte)(d >= 0 ? 1 : 0);
                mag.ToByteArray(isUnsigned: true).CopyTo(bytes, 1);
                return bytes;
            }
            case 0x24: return (v is Guid g ? g : Guid.Parse(Text(v))).ToByteArray();
            case 0x28: { int days = (ToDate(v).Date - Base1).Days; return new[] { (byte)days, (byte)(days >> 8), (byte)(days >> 16) }; }
            case 0x29: return TimeBytes(v is TimeSpan ts ? ts.Ticks : ToDate(v).TimeOfDay.Ticks);
            case 0x2A: case 0x2B:
            {
                var d = ToDate(v); int days = (d.Date - Base1).Days;
                var b = TimeBytes(d.TimeOfDay.Ticks).Concat(new[] { (byte)days, (byte)(days >> 8), (byte)(days >> 16) });
                return (Type == 0x2B ? b.Concat(new byte[2]) : b).ToArray();
            }
        }
        throw new NotSupportedException($"TDS type 0x{Type:X2}");
    }

    byte[] TimeBytes(long ticks)
    {
        for (int s = Scale; s < 7; s++) ticks /= 10;
        var b = new byte[TimeLen(Scale)];
        for (int i = 0; i < b.Length; i++) { b[i] = (byte)ticks; ticks >>= 8; }
        return b;
    }

    static DateTime ToDate(object v) => v is DateTime d ? d : v is DateTimeOffset o ? o.DateTime : DateTime.Parse(Text(v), System.Globalization.CultureInfo.InvariantCulture);
}

/// <summary>Writes the token stream of one response and sends it as TDS packets.</summary>
sealed class TdsOutput : Output
{
    readonly MemoryStream ms = new();
    readonly BinaryWriter w;
    int lastDone = -1;
    long tranId;
    public TdsOutput() { w = new BinaryWriter(ms, Encoding.Unicode); }

    void BVarChar(string s) { s ??= ""; w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }
    void UsVarChar(string s) { s ??= ""; w.Write((ushort)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

    public void Env(byte type, string nv, string ov)
    {
        var b = new MemoryStream(); var bw = new BinaryWriter(b);
        bw.Write(type);
        foreach (var s in new[] { nv, ov }) { bw.Write((byte)s.Length); bw.Write(Encoding.Unicode.GetBytes(s)); }
        w.Write((byte)0xE3); w.Write((ushort)b.Length); w.Write(b.ToArray());
    }

    public void EnvBytes(byte type, byte[] nv, byte[] ov)
    {
        w.Write((byte)0xE3); w.Write((ushort)(3 + nv.Length + ov.Length)); w.Write(type);
        w.Write((byte)nv.Length); w.Write(nv); w.Write((byte)ov.Length); w.Write(ov);
    }

    public override void Message(TsqlError e)
    {
        var b = new MemoryStream(); var bw = new BinaryWriter(b, Encoding.Unicode);
        bw.Write(e.Number); bw.Write((byte)e.State); bw.Write((byte)e.Severity);
        var msg = e.Message.Length > 4000 ? e.Message[..4000] : e.Message;
        bw.Write((ushort)msg.Length); bw.Write(Encoding.Unicode.GetBytes(msg));
        foreach (var s in new[] { "SQLSTANDIN", e.Procedure ?? "" }) { bw.Write((byte)Math.Min(s.Length, 128)); bw.Write(Encoding.Unicode.GetBytes(s.Length > 128 ? s[..128] : s)); }
        bw.Write(e.Line);
        w.Write((byte)(e.Severity > 10 ? 0xAA : 0xAB)); w.Write((ushort)b.Length); w.Write(b.ToArray());
    }

    public void LoginAck(uint tdsVersion)
    {
        var b = new MemoryStream(); var bw = new BinaryWriter(b);
        bw.Write((byte)1); bw.Write(BitConverter.GetBytes(tdsVersion).Reverse().ToArray());
        const string prog = "Microsoft SQL Server";
        bw.Write((byte)prog.Length); bw.Write(Encoding.Unicode.GetBytes(prog));
        bw.Write(new byte[] { 15, 0, 0x07, 0xD0 });
        w.Write((byte)0xAD); w.Write((ushort)b.Length); w.Write(b.ToArray());
    }

    public override void Rows(ResultSet rs)
    {
        var types = new TypeInfo[rs.Names.Count];
        w.Write((byte)0x81); w.Write((ushort)types.Length);
        for (int i = 0; i < types.Length; i++)
        {
            types[i] = TypeInfo.ForColumn(rs.Types[i], rs.Rows, i);
            w.Write(0); w.Write((ushort)0x0009); types[i].Write(w); BVarChar(rs.Names[i]);
        }
        foreach (var row in rs.Rows)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < types.Length; i++) types[i].WriteValue(w, row[i]);
        }
    }

    public override void Done(int kind, bool count, long rows, ushort curCmd, bool error)
    {
        lastDone = (int)ms.Position;
        w.Write((byte)(kind == 0 ? 0xFD : kind == 1 ? 0xFF : 0xFE));
        w.Write((ushort)(0x01 | (count ? 0x10 : 0) | (error ? 0x02 : 0))); w.Write(curCmd); w.Write(rows);
    }

    public override void ReturnStatus(int v) { w.Write((byte)0x79); w.Write(v); }

    public void ReturnValue(int ordinal, string name, TypeInfo t, object v)
    {
        w.Write((byte)0xAC); w.Write((ushort)ordinal); BVarChar(name); w.Write((byte)1); w.Write(0); w.Write((ushort)0x0009);
        t.Write(w); t.WriteValue(w, v);
    }

    public override void Tran(int type)
    {
        if (type == 8) EnvBytes(8, BitConverter.GetBytes(++tranId), Array.Empty<byte>());
        else EnvBytes((byte)type, Array.Empty<byte>(), BitConverter.GetBytes(tranId));
    }

    public override void Database(string newDb, string oldDb)
    {
        Env(1, newDb, oldDb);
        Message(new TsqlError(5701, 10, 2, $"Changed database context to '{newDb}'."));
    }

    /// <summary>Ends the response (the last DONE loses its MORE bit) and sends it.</summary>
    public void Send(Stream s, int packetSize, bool attention = false)
    {
        if (lastDone < 0 || attention) Done(0, false, 0, 0, false);
        w.Flush();
        var data = ms.ToArray();
        data[lastDone + 1] &= 0xFE;
        if (attention) data[lastDone + 1] |= 0x20;
        Packets(s, 4, data, packetSize);
        ms.SetLength(0); lastDone = -1;
    }

    public static void Packets(Stream s, byte type, byte[] data, int packetSize)
    {
        int max = packetSize - 8, at = 0; byte id = 1;
        var buf = new MemoryStream();
        do
        {
            int n = Math.Min(max, data.Length - at);
            bool last = at + n >= data.Length;
            int len = n + 8;
            buf.Write(new byte[] { type, (byte)(last ? 1 : 0), (byte)(len >> 8), (byte)len, 0, 0, id++, 0 });
            buf.Write(data, at, n);
            at += n;
        } while (at < data.Length);
        s.Write(buf.GetBuffer(), 0, (int)buf.Length);
        s.Flush();
    }
}

/// <summary>One client connection: reads TDS messages and hands the requests to its Session.</summary>
sealed class TdsConnection
{
    readonly Stream s;
    readonly Engine engine;
    int packetSize = 4096;
    Session session;
    readonly TdsOutput o = new();

    public TdsConnection(Stream stream, Engine engine) { s = stream; this.engine = engine; }

    bool ReadMessage(out byte type, out byte status, out byte[] data)
    {
        var ms = new MemoryStream(); type = 0; status = 0; data = null;
        var h = new byte[8];
        bool first = true;
        while (true)
        {
            if (!ReadFull(h, 8)) return false;
            if (first) { type = h[0]; status = h[1]; first = false; }
            int len = h[2] << 8 | h[3];
            var body = new byte[len - 8];
            if (!ReadFull(body, body.Length)) return false;
            ms.Write(body);
            if ((h[1] & 1) != 0) break;
        }
        data = ms.ToArray();
        return true;
    }

    bool ReadFull(byte[] b, int n)
    {
        for (int at = 0; at < n;)
        {
            int k = s.Read(b, at, n - at);
            if (k <= 0) return false;
            at += k;
        }
        return true;
    }

    public void Run()
    {
        // A reader thread takes the messages off the socket, so that an attention (cancel) can stop
        // the request being run.
        var queue = new System.Collections.Concurrent.BlockingCollection<(byte, byte, byte[])>();
        new Thread(() =>
        {
            try
            {
                while (ReadMessage(out byte type, out byte status, out byte[] data))
                {
                    if (type == 6) session?.Cancel();
                    queue.Add((type, status, data));
                }
            }
            catch (Exception) { }
            queue.CompleteAdding();
        }) { IsBackground = true }.Start();
        try
        {
            foreach (var (type, status, data) in queue.GetConsumingEnumerable())
            {
                if (session != null) session.Cancelled = false;
                if ((status & 0x18) != 0 && session != null) { session.Reset((status & 0x10) != 0); o.EnvBytes(18, Array.Empty<byte>(), Array.Empty<byte>()); }
                var r = new BinaryReader(new MemoryStream(data), Encoding.Unicode);
                switch (type)
                {
                    case 18: PreLogin(); break;
                    case 16: Login(data); break;
                    case 1: SkipHeaders(r); session.Batch(Encoding.Unicode.GetString(data, (int)r.BaseStream.Position, data.Length - (int)r.BaseStream.Position)); o.Send(s, packetSize); break;
                    case 3: SkipHeaders(r); Rpc(r); o.Send(s, packetSize); break;
                    case 14: SkipHeaders(r); TransactionRequest(r); o.Send(s, packetSize); break;
                    case 6: o.Send(s, packetSize, attention: true); break;
                    default: throw new NotSupportedException($"TDS message type {type}");
                }
            }
        }
        catch (IOException) { }
        catch (Exception ex) { Console.Error.WriteLine(ex); }
        finally { session?.Dispose(); s.Dispose(); }
    }

    static void SkipHeaders(BinaryReader r)
    {
        int total = r.ReadInt32();
        r.BaseStream.Position = total;
    }

    void PreLogin()
    {
        // VERSION, ENCRYPTION (not supported), INSTOPT, THREADID, MARS
        var opts = new (byte token, byte[] data)[] { (0, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, Array.Empty<byte>()), (4, new byte[] { 0 }) };
        var ms = new MemoryStream();
        int offset = opts.Length * 5 + 1;
        foreach (var (token, d) in opts) { ms.Write(new byte[] { token, (byte)(offset >> 8), (byte)offset, (byte)(d.Length >> 8), (byte)d.Length }); offset += d.Length; }
        ms.WriteByte(0xFF);
        foreach (var (_, d) in opts) ms.Write(d);
        TdsOutput.Packets(s, 4, ms.ToArray(), packetSize);
    }

    void Login(byte[] d)
    {
        uint tds = BitConverter.ToUInt32(d, 4);
        int requested = BitConverter.ToInt32(d, 8);
        string Str(int at) => Encoding.Unicode.GetString(d, BitConverter.ToUInt16(d, at), BitConverter.ToUInt16(d, at + 2) * 2);
        string db = Str(68);
        session = engine.Open(o);
        try { session.Login(db); }
        catch (TsqlError e)
        {
            o.Message(e); o.Message(new TsqlError(18456, 14, 1, $"Login failed for user '{Str(40)}'."));
            o.Send(s, packetSize); throw new IOException("login failed");
        }
        o.Env(1, session.Db, "master");
        o.Message(new TsqlError(5701, 10, 2, $"Changed database context to '{session.Db}'."));
        o.EnvBytes(7, TypeInfo.Collation, Array.Empty<byte>());
        o.Env(2, "us_english", "");
        int size = requested is >= 512 and <= 32767 ? requested : 4096;
        o.Env(4, size.ToString(), "4096");
        o.LoginAck(Math.Min(tds, 0x74000004u) >= 0x72000000 ? Math.Min(tds, 0x74000004u) : 0x74000004u);
        o.Done(0, false, 0, 0, false);
        o.Send(s, packetSize);
        packetSize = size;
    }

    static readonly string[] ProcIds = { null, "sp_cursor", "sp_cursoropen", "sp_cursorprepare", "sp_cursorexecute", "sp_cursorprepexec", "sp_cursorunprepare", "sp_cursorfetch", "sp_cursoroption", "sp_cursorclose", "sp_executesql", "sp_prepare", "sp_execute", "sp_prepexec", "sp_prepexecrpc", "sp_unprepare" };

    void Rpc(BinaryReader r)
    {
        var len = r.BaseStream.Length;
        while (r.BaseStream.Position < len)
        {
            ushort nl = r.ReadUInt16();
            string name = nl == 0xFFFF ? ProcIds[r.ReadUInt16()] : Encoding.Unicode.GetString(r.ReadBytes(nl * 2));
            r.ReadUInt16();
            var ps = new List<RpcParam>();
            while (r.BaseStream.Position < len)
            {
                var pos = r.BaseStream.Position;
                byte next = r.ReadByte();
                if (next is 0xFF or 0x80 or 0xFE) break;
                r.BaseStream.Position = pos;
                // A parameter name matches with its trailing blanks left out, as SQL Server compares names.
                var p = new RpcParam { Name = TypeInfo.BVarChar(r).TrimEnd(' ') };
                byte flags = r.ReadByte();
                p.Output = (flags & 1) != 0;
                p.Type = TypeInfo.Read(r);
                p.Value = p.Type.ReadValue(r);
                ps.Add(p);
            }
            session.Rpc(name, ps);
            for (int i = 0; i < ps.Count; i++)
                if (ps[i].Output) o.ReturnValue(i, ps[i].Name, ps[i].Type, ps[i].Value);
            o.Done(2, false, 0, 0, false);
        }
    }

    void TransactionRequest(BinaryReader r)
    {
        ushort kind = r.ReadUInt16();
        switch (kind)
        {
            case 5: session.TmBegin(r.ReadByte()); break;
            case 7: TypeInfo.BVarChar(r); session.TmEnd(true); break;
            case 8: TypeInfo.BVarChar(r); session.TmEnd(false); break;
            case 9: break;
            default: o.Message(new TsqlError(8509, 16, 1, "Distributed transactions are not supported.")); break;
        }
        o.Done(0, false, 0, 0, false);
    }
}

sealed class RpcParam { public string Name; public bool Output; public TypeInfo Type; public object Value; }
