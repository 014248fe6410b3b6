// Stand-in for Microsoft SQL Server, written for this project's tests and start (not the real product).
// TDS 7.4 wire format: packet framing, the response tokens this stand-in sends, and RPC parameter decoding.
using System.Globalization;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

enum Kind { Bit, Int1, Int2, Int4, Int8, Float, Decimal, DateTime, NVarChar, VarBinary }

class Col
{
    public string Name; public Kind Kind; public byte Scale; public bool Plp;
    public Col(string name, Kind kind) { Name = name; Kind = kind; }
}

/// <summary>An error that is reported to the client as an ERROR token (SQL Server's number and wording).</summary>
class SqlErr : Exception
{
    public int Number; public byte Class;
    public SqlErr(int number, string msg, byte cls = 16) : base(msg) { Number = number; Class = cls; }
}

static class Tds
{
    public const byte Batch = 1, Rpc = 3, Reply = 4, Attention = 6, TxMgr = 14, Login7 = 16, PreLogin = 18;
    public const ushort DoneMore = 1, DoneError = 2, DoneCount = 0x10, DoneAttn = 0x20;
    public const byte TokDone = 0xFD, TokDoneProc = 0xFE, TokDoneInProc = 0xFF;
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS

    /// <summary>Reads one whole message (all packets up to end-of-message); null when the peer closed.</summary>
    public static (byte type, byte[] data)? Read(Stream s)
    {
        var body = new MemoryStream(); byte type = 0; var h = new byte[8];
        while (true)
        {
            if (!Fill(s, h, 8)) return null;
            type = h[0];
            int len = (h[2] << 8) | h[3];
            if (len < 8) return null;
            var p = new byte[len - 8];
            if (!Fill(s, p, p.Length)) return null;
            body.Write(p);
            if ((h[1] & 1) != 0) return (type, body.ToArray());
        }
    }

    static bool Fill(Stream s, byte[] b, int n)
    {
        int o = 0;
        while (o < n) { int r = s.Read(b, o, n - o); if (r <= 0) return false; o += r; }
        return true;
    }

    public static void Send(Stream s, byte type, byte[] data, int packetSize)
    {
        int max = Math.Max(512, packetSize) - 8, off = 0; byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            bool last = off + n >= data.Length;
            var h = new byte[] { type, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id++, 0 };
            s.Write(h); s.Write(data, off, n); off += n;
        } while (off < data.Length);
        s.Flush();
    }
}

/// <summary>Builds a token stream.</summary>
class TdsWriter
{
    public MemoryStream Ms = new();
    int lastDoneStatus = -1;
    public void B(byte b) => Ms.WriteByte(b);
    public void U16(int v) { B((byte)v); B((byte)(v >> 8)); }
    public void I32(int v) => Ms.Write(BitConverter.GetBytes(v));
    public void I64(long v) => Ms.Write(BitConverter.GetBytes(v));
    public void Bytes(byte[] b) => Ms.Write(b);
    public void BVar(string s) { s ??= ""; B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVar(string s) { s ??= ""; U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    public void Message(int number, string msg, byte cls, bool info = false, byte state = 1)
    {
        var t = new TdsWriter();
        t.I32(number); t.B(state); t.B(cls); t.UsVar(msg); t.BVar("SQLSTANDIN"); t.BVar(""); t.I32(1);
        B(info ? (byte)0xAB : (byte)0xAA); U16((int)t.Ms.Length); Bytes(t.Ms.ToArray());
    }
    public void Info(int number, string msg) => Message(number, msg, 0, true);

    public void Done(byte token, ushort status, ushort curCmd, long count)
    {
        B(token); lastDoneStatus = (int)Ms.Position; U16(status); U16(curCmd); I64(count);
    }
    /// <summary>Clears the "more" bit of the last DONE written (the end of a response).</summary>
    public void EndResponse()
    {
        if (lastDoneStatus < 0) Done(Tds.TokDone, 0, 0, 0);
        var buf = Ms.GetBuffer(); buf[lastDoneStatus] &= 0xFE;
    }
    public void EnvChange(byte type, string nv, string ov)
    {
        var t = new TdsWriter(); t.B(type); t.BVar(nv); t.BVar(ov);
        B(0xE3); U16((int)t.Ms.Length); Bytes(t.Ms.ToArray());
    }
    public void EnvChangeBytes(byte type, byte[] nv, byte[] ov)
    {
        B(0xE3); U16(3 + nv.Length + ov.Length); B(type);
        B((byte)nv.Length); Bytes(nv); B((byte)ov.Length); Bytes(ov);
    }
    public void ReturnStatus(int v) { B(0x79); I32(v); }

    public void ColMetadata(List<Col> cols)
    {
        B(0x81); U16(cols.Count);
        foreach (var c in cols)
        {
            // Every column is flagged nullable whatever the table defines, whereas SQL Server
            // reports each column's real nullability.
            I32(0); U16(1); // user type, flags: nullable
            switch (c.Kind)
            {
                case Kind.Bit: B(0x68); B(1); break;
                case Kind.Int1: B(0x26); B(1); break;
                case Kind.Int2: B(0x26); B(2); break;
                case Kind.Int4: B(0x26); B(4); break;
                case Kind.Int8: B(0x26); B(8); break;
                case Kind.Float: B(0x6D); B(8); break;
                // Decimal columns always report precision 38 with the column's scale, whereas SQL
                // Server sends the declared precision.
                case Kind.Decimal: B(0x6A); B(17); B(38); B(c.Scale); break;
                case Kind.DateTime: B(0x6F); B(8); break;
                case Kind.NVarChar: B(0xE7); U16(c.Plp ? 0xFFFF : 8000); Bytes(Tds.Collation); break;
                case Kind.VarBinary: B(0xA5); U16(c.Plp ? 0xFFFF : 8000); break;
            }
            BVar(c.Name);
        }
    }

    public void Row(List<Col> cols, object[] vals)
    {
        B(0xD1);
        for (int i = 0; i < cols.Count; i++)
        {
            var start = Ms.Position;
            try { Value(cols[i], vals[i]); }
            catch (Exception) { Ms.SetLength(start); Ms.Position = start; Value(cols[i], null); }
        }
    }

    void Value(Col c, object v)
    {
        bool isNull = v == null || v is DBNull;
        switch (c.Kind)
        {
            case Kind.Bit: if (isNull) B(0); else { long x = ToLong(v); B(1); B((byte)(x != 0 ? 1 : 0)); } break;
            case Kind.Int1: case Kind.Int2: case Kind.Int4: case Kind.Int8:
                {
                    int n = c.Kind == Kind.Int1 ? 1 : c.Kind == Kind.Int2 ? 2 : c.Kind == Kind.Int4 ? 4 : 8;
                    if (isNull) { B(0); break; }
                    long x = ToLong(v); B((byte)n); Ms.Write(BitConverter.GetBytes(x), 0, n); break;
                }
            case Kind.Float: if (isNull) B(0); else { B(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(v, CultureInfo.InvariantCulture))); } break;
            case Kind.Decimal:
                {
                    if (isNull) { B(0); break; }
                    decimal d = Math.Round(Convert.ToDecimal(v, CultureInfo.InvariantCulture), c.Scale);
                    var bi = BigInteger.Abs(new BigInteger(d * (decimal)Math.Pow(10, c.Scale)));
                    var mag = new byte[16]; var raw = bi.ToByteArray(); Array.Copy(raw, mag, Math.Min(16, raw.Length));
                    B(17); B((byte)(d < 0 ? 0 : 1)); Bytes(mag); break;
                }
            case Kind.DateTime:
                {
                    if (isNull) { B(0); break; }
                    var dt = v is DateTime t ? t : DateTime.Parse(v.ToString(), CultureInfo.InvariantCulture);
                    int days = (dt.Date - new DateTime(1900, 1, 1)).Days;
                    int ticks = (int)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3);
                    B(8); I32(days); I32(Math.Min(ticks, 25919999)); break;
                }
            case Kind.NVarChar: Var(c, isNull ? null : Encoding.Unicode.GetBytes(ToText(v))); break;
            case Kind.VarBinary: Var(c, isNull ? null : v is byte[] b ? b : Encoding.UTF8.GetBytes(ToText(v))); break;
        }
    }

    void Var(Col c, byte[] b)
    {
        if (!c.Plp) { if (b == null) U16(0xFFFF); else { U16(b.Length); Bytes(b); } return; }
        if (b == null) { I64(-1); return; }
        I64(b.Length);
        if (b.Length > 0) { I32(b.Length); Bytes(b); }
        I32(0);
    }

    public static long ToLong(object v) => v switch
    {
        bool b => b ? 1 : 0,
        double d => (long)d,
        string s => s.Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : s.Equals("false", StringComparison.OrdinalIgnoreCase) ? 0 : (long)decimal.Parse(s, CultureInfo.InvariantCulture),
        _ => Convert.ToInt64(v, CultureInfo.InvariantCulture)
    };
    public static string ToText(object v) => v switch
    {
        double d => d.ToString("R", CultureInfo.InvariantCulture),
        DateTime t => t.ToString("yyyy-MM-dd HH:mm:ss.fff"),
        byte[] b => Convert.ToHexString(b),
        _ => Convert.ToString(v, CultureInfo.InvariantCulture)
    };
}

/// <summary>Reads the parts of client messages: ALL_HEADERS, strings, RPC parameters.</summary>
class TdsReader
{
    readonly byte[] d; public int Pos;
    public TdsReader(byte[] data) { d = data; }
    public bool End => Pos >= d.Length;
    public byte B() => d[Pos++];
    public int U16() { int v = d[Pos] | (d[Pos + 1] << 8); Pos += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(d, Pos); Pos += 4; return v; }
    public long I64() { long v = BitConverter.ToInt64(d, Pos); Pos += 8; return v; }
    public byte[] Take(int n) { var b = new byte[n]; Array.Copy(d, Pos, b, 0, n); Pos += n; return b; }
    public string Chars(int n) { var s = Encoding.Unicode.GetString(d, Pos, n * 2); Pos += n * 2; return s; }
    public void SkipAllHeaders()
    {
        if (d.Length - Pos < 4) return;
        int total = BitConverter.ToInt32(d, Pos);
        if (total >= 4 && total <= d.Length - Pos) Pos += total;
    }

    /// <summary>Reads one RPC parameter: name, status, TYPE_INFO and value.</summary>
    public (string name, object value) Param()
    {
        string name = Chars(B()); B();
        byte t = B();
        switch (t)
        {
            case 0x1F: return (name, null);
            case 0x30: return (name, (long)B());
            case 0x32: return (name, B() != 0);
            case 0x34: return (name, (long)(short)U16());
            case 0x38: return (name, (long)I32());
            case 0x7F: return (name, I64());
            case 0x3B: return (name, (double)BitConverter.ToSingle(Take(4)));
            case 0x3E: return (name, BitConverter.ToDouble(Take(8)));
            case 0x3D: return (name, DateTime8(Take(8)));
            case 0x3C: return (name, Money(Take(8)));
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                {
                    B(); int n = B(); if (n == 0) return (name, null);
                    var b = Take(n);
                    return (name, t switch
                    {
                        0x26 => n == 1 ? b[0] : n == 2 ? BitConverter.ToInt16(b) : n == 4 ? BitConverter.ToInt32(b) : BitConverter.ToInt64(b),
                        0x68 => b[0] != 0,
                        0x6D => n == 4 ? BitConverter.ToSingle(b) : BitConverter.ToDouble(b),
                        0x6E => n == 4 ? BitConverter.ToInt32(b) / 10000m : Money(b),
                        0x6F => n == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2)) : DateTime8(b),
                        _ => new Guid(b).ToString()
                    });
                }
            case 0x6A: case 0x6C:
                {
                    B(); B(); int scale = B(); int n = B(); if (n == 0) return (name, null);
                    int sign = B(); var mag = Take(n - 1);
                    var bi = new BigInteger(mag.Concat(new byte[] { 0 }).ToArray());
                    decimal v = (decimal)bi / (decimal)Math.Pow(10, scale);
                    return (name, sign == 0 ? -v : v);
                }
            case 0x28: { int n = B(); if (n == 0) return (name, null); return (name, new DateTime(1, 1, 1).AddDays(Days3(Take(3)))); }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = B(); int n = B(); if (n == 0) return (name, null);
                    var b = Take(n); int tl = scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long units = 0; for (int i = tl - 1; i >= 0; i--) units = (units << 8) | b[i];
                    var time = TimeSpan.FromTicks(units * (long)Math.Pow(10, 7 - scale));
                    if (t == 0x29) return (name, time.ToString());
                    var dt = new DateTime(1, 1, 1).AddDays(Days3(b.Skip(tl).Take(3).ToArray())) + time;
                    if (t == 0x2B) dt = dt.AddMinutes(BitConverter.ToInt16(b, tl + 3));
                    return (name, dt);
                }
            case 0xA5: case 0xAD: case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                {
                    int max = U16(); bool text = t != 0xA5 && t != 0xAD;
                    if (text) Take(5);
                    byte[] b;
                    if (max == 0xFFFF)
                    {
                        long total = I64(); if (total == -1) return (name, null);
                        var ms = new MemoryStream(); int chunk;
                        while ((chunk = I32()) != 0) ms.Write(Take(chunk));
                        b = ms.ToArray();
                    }
                    else { int n = U16(); if (n == 0xFFFF) return (name, null); b = Take(n); }
                    if (!text) return (name, b);
                    return (name, t == 0xE7 || t == 0xEF ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b));
                }
            case 0x23: case 0x63:
                {
                    I32(); Take(5); int n = I32(); if (n == -1) return (name, null);
                    var b = Take(n);
                    return (name, t == 0x63 ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b));
                }
            // Parameter types not listed above, such as xml, image, sql_variant or table-valued
            // parameters, are refused with error 8016, whereas SQL Server accepts them.
            default: throw new SqlErr(8016, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Parameter \"{name}\": type 0x{t:X2} is not served by this stand-in.");
        }
    }

    static DateTime DateTime8(byte[] b) =>
        new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
    static decimal Money(byte[] b) => ((long)BitConverter.ToInt32(b) << 32 | BitConverter.ToUInt32(b, 4)) / 10000m;
    static int Days3(byte[] b) => b[0] | (b[1] << 8) | (b[2] << 16);
}
