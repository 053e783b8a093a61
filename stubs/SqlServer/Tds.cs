// Stand-in for Microsoft SQL Server: TDS 7.4 packets, tokens and data types (what System.Data.SqlClient reads and sends).
using System.Buffers.Binary;
using System.Numerics;
using System.Text;

namespace SqlServer;

public static class TdsType
{
    public const byte IntN = 0x26, BitN = 0x68, FltN = 0x6D, MoneyN = 0x6E, DecimalN = 0x6A, NumericN = 0x6C, DateTimeN = 0x6F,
        DateN = 0x28, TimeN = 0x29, DateTime2N = 0x2A, DateTimeOffsetN = 0x2B, BigVarChar = 0xA7, BigChar = 0xAF,
        NVarChar = 0xE7, NChar = 0xEF, BigVarBinary = 0xA5, BigBinary = 0xAD, Guid = 0x24, Text = 0x23, NText = 0x63,
        Image = 0x22, Xml = 0xF1, Int1 = 0x30, Int2 = 0x34, Int4 = 0x38, Int8 = 0x7F, Bit = 0x32, Flt8 = 0x3E, Flt4 = 0x3B,
        DateTime = 0x3D, DateTime4 = 0x3A, Money = 0x3C, Money4 = 0x7A, Null = 0x1F, SsVariant = 0x62;

    // SQL_Latin1_General_CP1_CI_AS
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
}

// A result column as sent in COLMETADATA.
public sealed class Col
{
    public string Name;
    public byte Type;
    public int Len;            // IntN/FltN/Guid: value size; NVarChar/VarBinary: max bytes, 0xFFFF = MAX
    public byte Prec, Scale;
    public bool Nullable = true;
    public bool Plp => (Type == TdsType.NVarChar || Type == TdsType.BigVarBinary || Type == TdsType.BigVarChar) && Len == 0xFFFF;
}

// A parameter of an RPC request.
public sealed class RpcParam
{
    public string Name;
    public bool Output;
    public byte Type;
    public byte[] TypeInfo;    // the TYPE_INFO bytes as the client sent them (echoed for output values)
    public int Len;
    public byte Prec, Scale;
    public object Value;       // DBNull.Value for NULL
    public bool IsString => Type is TdsType.NVarChar or TdsType.NChar or TdsType.BigVarChar or TdsType.BigChar or TdsType.Text or TdsType.NText or TdsType.Xml;
}

public sealed class TdsWriter
{
    readonly MemoryStream ms = new();
    int lastDoneStatusPos = -1;
    long lastDoneEnd = -1;

    public long Length => ms.Length;
    public byte[] ToArray() => ms.ToArray();
    public void Clear() { ms.SetLength(0); lastDoneStatusPos = -1; lastDoneEnd = -1; }

    public void B(byte v) => ms.WriteByte(v);
    public void U16(int v) { Span<byte> b = stackalloc byte[2]; BinaryPrimitives.WriteUInt16LittleEndian(b, (ushort)v); ms.Write(b); }
    public void I32(int v) { Span<byte> b = stackalloc byte[4]; BinaryPrimitives.WriteInt32LittleEndian(b, v); ms.Write(b); }
    public void U32(uint v) { Span<byte> b = stackalloc byte[4]; BinaryPrimitives.WriteUInt32LittleEndian(b, v); ms.Write(b); }
    public void I64(long v) { Span<byte> b = stackalloc byte[8]; BinaryPrimitives.WriteInt64LittleEndian(b, v); ms.Write(b); }
    public void Bytes(byte[] v) => ms.Write(v);
    public void BVarChar(string s) { s ??= ""; B((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { s ??= ""; U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    // ---- tokens
    public void LoginAck()
    {
        // The same fixed version bytes and program name are sent whatever the client announced.
        var prog = "Microsoft SQL Server";
        B(0xAD);
        U16(1 + 4 + 1 + prog.Length * 2 + 4);
        B(1);
        Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
        BVarChar(prog);
        Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
    }

    public void EnvString(byte type, string nv, string ov)
    {
        B(0xE3);
        U16(1 + 1 + nv.Length * 2 + 1 + ov.Length * 2);
        B(type); BVarChar(nv); BVarChar(ov);
    }

    public void EnvBytes(byte type, byte[] nv, byte[] ov)
    {
        B(0xE3);
        U16(1 + 1 + nv.Length + 1 + ov.Length);
        B(type); B((byte)nv.Length); Bytes(nv); B((byte)ov.Length); Bytes(ov);
    }

    public const int DoneMore = 0x01, DoneError = 0x02, DoneInxact = 0x04, DoneCount = 0x10, DoneAttn = 0x20;
    public const byte Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;

    public void DoneToken(byte token, int status, int curCmd, long count)
    {
        B(token);
        lastDoneStatusPos = (int)ms.Length;
        U16(status); U16(curCmd); I64(count);
        lastDoneEnd = ms.Length;
    }

    // The last DONE of a response has no "more" bit.
    public void EndResponse(byte token)
    {
        // tokens after the last DONE (ENVCHANGE of a COMMIT, INFO of a PRINT): a DONE of their own
        if (lastDoneStatusPos < 0 || lastDoneEnd != ms.Length) { DoneToken(token, 0, 0, 0); return; }
        var buf = ms.GetBuffer();
        buf[lastDoneStatusPos] = (byte)(buf[lastDoneStatusPos] & ~DoneMore);
    }

    public void Error(int number, byte cls, string msg, string proc = "", int line = 1, bool info = false)
    {
        msg ??= "";
        B(info ? (byte)0xAB : (byte)0xAA);
        // The server name is always localhost and the state always 1, where SQL Server sends its
        // own instance name and the state the error was raised with.
        var server = "localhost";
        U16(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + proc.Length * 2 + 4);
        I32(number); B(1); B(cls);
        UsVarChar(msg); BVarChar(server); BVarChar(proc); I32(line);
    }

    public void ReturnStatus(int v) { B(0x79); I32(v); }

    public void ColMetadata(List<Col> cols)
    {
        B(0x81);
        U16(cols.Count);
        foreach (var c in cols)
        {
            U32(0);
            // Every column gets user type 0 and the same flags, whatever its Col.Nullable holds,
            // where SQL Server reports each column's own properties.
            U16(0x0001 | 0x0008);
            TypeInfo(c);
            BVarChar(c.Name);
        }
    }

    public void TypeInfo(Col c)
    {
        B(c.Type);
        switch (c.Type)
        {
            case TdsType.IntN: case TdsType.BitN: case TdsType.FltN: case TdsType.DateTimeN: case TdsType.Guid: case TdsType.MoneyN:
                B((byte)c.Len); break;
            case TdsType.DecimalN: case TdsType.NumericN:
                B(17); B(c.Prec); B(c.Scale); break;
            case TdsType.DateN: break;
            case TdsType.TimeN: case TdsType.DateTime2N: B(c.Scale); break;
            case TdsType.NVarChar: case TdsType.BigVarChar:
                U16(c.Len); Bytes(TdsType.Collation); break;
            case TdsType.BigVarBinary:
                U16(c.Len); break;
        }
    }

    public void Row(List<Col> cols, object[] values)
    {
        B(0xD1);
        for (int i = 0; i < cols.Count; i++) Value(cols[i], values[i]);
    }

    static readonly System.DateTime Base1900 = new(1900, 1, 1);

    public void Value(Col c, object v)
    {
        bool nul = v == null || v is DBNull;
        switch (c.Type)
        {
            case TdsType.IntN:
                if (nul) { B(0); return; }
                B((byte)c.Len);
                long l = Convert.ToInt64(v);
                switch (c.Len) { case 1: B((byte)l); break; case 2: U16((int)l); break; case 4: I32((int)l); break; default: I64(l); break; }
                return;
            case TdsType.BitN:
                if (nul) { B(0); return; }
                B(1); B(ToBool(v) ? (byte)1 : (byte)0); return;
            case TdsType.FltN:
                if (nul) { B(0); return; }
                if (c.Len == 4) { B(4); U32(BitConverter.SingleToUInt32Bits(Convert.ToSingle(v))); }
                else { B(8); I64(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v))); }
                return;
            case TdsType.MoneyN:
                if (nul) { B(0); return; }
                {
                    long m = (long)decimal.Round(Convert.ToDecimal(v) * 10000m);
                    if (c.Len == 4) { B(4); I32((int)m); }
                    else { B(8); I32((int)(m >> 32)); U32((uint)(m & 0xFFFFFFFF)); }
                }
                return;
            case TdsType.DecimalN: case TdsType.NumericN:
                if (nul) { B(0); return; }
                {
                    var d = Convert.ToDecimal(v);
                    // Decimals always take the 17-byte form whatever their precision, where SQL
                    // Server uses the shorter 5, 9 or 13 byte forms for small precisions.
                    B(17); B(d >= 0 ? (byte)1 : (byte)0);
                    var mag = Scaled(Math.Abs(d), c.Scale);
                    var bytes = mag.ToByteArray(isUnsigned: true, isBigEndian: false);
                    var o = new byte[16];
                    Array.Copy(bytes, o, Math.Min(16, bytes.Length));
                    Bytes(o);
                }
                return;
            case TdsType.DateTimeN:
                if (nul) { B(0); return; }
                {
                    var dt = ToDateTime(v);
                    // SQL Server's datetime cannot hold dates before 1753-01-01 and refuses them,
                    // but here they are raised to that day and sent.
                    if (dt < new System.DateTime(1753, 1, 1)) dt = new System.DateTime(1753, 1, 1);
                    int days = (int)(dt.Date - Base1900).TotalDays;
                    long ticks = (long)Math.Round((dt - dt.Date).Ticks * 300.0 / TimeSpan.TicksPerSecond);
                    if (ticks >= 25920000) { days++; ticks = 0; }
                    B(8); I32(days); U32((uint)ticks);
                }
                return;
            case TdsType.DateN:
                if (nul) { B(0); return; }
                {
                    var dt = ToDateTime(v);
                    int days = (int)(dt.Date - System.DateTime.MinValue).TotalDays;
                    B(3); B((byte)days); B((byte)(days >> 8)); B((byte)(days >> 16));
                }
                return;
            case TdsType.TimeN:
                if (nul) { B(0); return; }
                {
                    var ts = v is TimeSpan t ? t : ToDateTime(v).TimeOfDay;
                    long ticks = ts.Ticks;   // scale 7 = 100ns
                    B(5);
                    for (int i = 0; i < 5; i++) B((byte)(ticks >> (8 * i)));
                }
                return;
            case TdsType.Guid:
                if (nul) { B(0); return; }
                B(16); Bytes(v is Guid g ? g.ToByteArray() : Guid.Parse(v.ToString()).ToByteArray()); return;
            case TdsType.NVarChar:
            case TdsType.BigVarChar:
                {
                    byte[] data = nul ? null : (c.Type == TdsType.NVarChar ? Encoding.Unicode : Encoding.Latin1).GetBytes(ToText(v));
                    VarData(c, data);
                    return;
                }
            case TdsType.BigVarBinary:
                {
                    byte[] data = nul ? null : v is byte[] bb ? bb : v is Guid gg ? gg.ToByteArray() : Encoding.UTF8.GetBytes(v.ToString());
                    VarData(c, data);
                    return;
                }
        }
        throw new InvalidOperationException("type " + c.Type);
    }

    void VarData(Col c, byte[] data)
    {
        if (c.Plp)
        {
            if (data == null) { I64(-1); return; }
            I64(data.Length);
            if (data.Length > 0) { U32((uint)data.Length); Bytes(data); }
            U32(0);
            return;
        }
        if (data == null) { U16(0xFFFF); return; }
        U16(data.Length); Bytes(data);
    }

    static BigInteger Scaled(decimal d, int scale)
    {
        int[] bits = decimal.GetBits(d);
        var mant = new BigInteger((uint)bits[0]) | (new BigInteger((uint)bits[1]) << 32) | (new BigInteger((uint)bits[2]) << 64);
        int s = (bits[3] >> 16) & 0xFF;
        if (s < scale) mant *= BigInteger.Pow(10, scale - s);
        else if (s > scale)
        {
            var div = BigInteger.Pow(10, s - scale);
            var q = BigInteger.DivRem(mant, div, out var rem);
            if (rem * 2 >= div) q += 1;
            mant = q;
        }
        return mant;
    }

    static bool ToBool(object v) => v switch
    {
        bool b => b,
        ulong u => u != 0,
        string s => s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase),
        _ => Convert.ToInt64(v) != 0
    };

    /// <summary>
    /// A MariaDB date that is not a valid DateTime, such as a zero date, becomes 1753-01-01. Any
    /// other non-date value is parsed from its text in the invariant culture.
    /// </summary>
    static System.DateTime ToDateTime(object v) => v switch
    {
        System.DateTime d => d,
        DateOnly d => d.ToDateTime(TimeOnly.MinValue),
        DateTimeOffset o => o.DateTime,
        MySqlConnector.MySqlDateTime m => m.IsValidDateTime ? m.GetDateTime() : new System.DateTime(1753, 1, 1),
        _ => System.DateTime.Parse(v.ToString(), System.Globalization.CultureInfo.InvariantCulture)
    };

    static string ToText(object v) => v switch
    {
        string s => s,
        byte[] b => Encoding.UTF8.GetString(b),
        System.DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture),
        IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture),
        _ => v.ToString()
    };

    // Writes the response as packets of the negotiated size.
    public static void Send(Stream s, byte[] payload, int packetSize, byte type = 0x04)
    {
        int max = packetSize - 8;
        int off = 0;
        byte id = 1;
        do
        {
            int n = Math.Min(max, payload.Length - off);
            bool last = off + n >= payload.Length;
            // The header's SPID and window bytes stay zero, where SQL Server puts the session id
            // there.
            var hdr = new byte[8];
            hdr[0] = type;
            hdr[1] = (byte)(last ? 1 : 0);
            BinaryPrimitives.WriteUInt16BigEndian(hdr.AsSpan(2), (ushort)(n + 8));
            hdr[6] = id++;
            s.Write(hdr);
            s.Write(payload, off, n);
            off += n;
        } while (off < payload.Length);
        s.Flush();
    }
}

// Reads values out of a request message.
public sealed class TdsReader
{
    readonly byte[] b;
    public int Pos;
    public TdsReader(byte[] data, int pos = 0) { b = data; Pos = pos; }
    public bool End => Pos >= b.Length;
    public byte B() => b[Pos++];
    public ushort U16() { var v = BinaryPrimitives.ReadUInt16LittleEndian(b.AsSpan(Pos)); Pos += 2; return v; }
    public int I32() { var v = BinaryPrimitives.ReadInt32LittleEndian(b.AsSpan(Pos)); Pos += 4; return v; }
    public uint U32() { var v = BinaryPrimitives.ReadUInt32LittleEndian(b.AsSpan(Pos)); Pos += 4; return v; }
    public long I64() { var v = BinaryPrimitives.ReadInt64LittleEndian(b.AsSpan(Pos)); Pos += 8; return v; }
    public byte[] Bytes(int n) { var r = b.AsSpan(Pos, n).ToArray(); Pos += n; return r; }
    public string Unicode(int chars) { var s = Encoding.Unicode.GetString(b, Pos, chars * 2); Pos += chars * 2; return s; }
    public string BVarChar() => Unicode(B());
    public string UsVarChar() => Unicode(U16());

    public void SkipAllHeaders()
    {
        if (b.Length - Pos < 4) return;
        int total = BinaryPrimitives.ReadInt32LittleEndian(b.AsSpan(Pos));
        if (total >= 4 && total <= b.Length - Pos) Pos += total;
    }

    // An RPC parameter: name, status, TYPE_INFO and value.
    public RpcParam Param()
    {
        var p = new RpcParam { Name = BVarChar() };
        byte status = B();
        p.Output = (status & 1) != 0;
        int tiStart = Pos;
        p.Type = B();
        switch (p.Type)
        {
            case TdsType.IntN: case TdsType.BitN: case TdsType.FltN: case TdsType.MoneyN: case TdsType.DateTimeN: case TdsType.Guid:
                p.Len = B(); break;
            case TdsType.DecimalN: case TdsType.NumericN:
                p.Len = B(); p.Prec = B(); p.Scale = B(); break;
            case TdsType.DateN: break;
            case TdsType.TimeN: case TdsType.DateTime2N: case TdsType.DateTimeOffsetN:
                p.Scale = B(); break;
            case TdsType.BigVarChar: case TdsType.BigChar: case TdsType.NVarChar: case TdsType.NChar:
                p.Len = U16(); Pos += 5; break;
            case TdsType.BigVarBinary: case TdsType.BigBinary:
                p.Len = U16(); break;
            case TdsType.Text: case TdsType.NText:
                p.Len = I32(); Pos += 5; break;
            case TdsType.Image:
                p.Len = I32(); break;
            case TdsType.Xml:
                if (B() != 0) { BVarChar(); BVarChar(); UsVarChar(); }
                p.Len = 0xFFFF; break;
            case TdsType.Int1: p.Len = 1; break;
            case TdsType.Bit: p.Len = 1; break;
            case TdsType.Int2: p.Len = 2; break;
            case TdsType.Int4: case TdsType.Flt4: case TdsType.DateTime4: case TdsType.Money4: p.Len = 4; break;
            case TdsType.Int8: case TdsType.Flt8: case TdsType.DateTime: case TdsType.Money: p.Len = 8; break;
            default: throw new NotSupportedException($"parameter type 0x{p.Type:X2}");
        }
        p.TypeInfo = b.AsSpan(tiStart, Pos - tiStart).ToArray();
        p.Value = Value(p);
        return p;
    }

    object Value(RpcParam p)
    {
        switch (p.Type)
        {
            case TdsType.Int1: return B();
            case TdsType.Bit: return B() != 0;
            case TdsType.Int2: return (short)U16();
            case TdsType.Int4: return I32();
            case TdsType.Int8: return I64();
            case TdsType.Flt4: return BitConverter.Int32BitsToSingle(I32());
            case TdsType.Flt8: return BitConverter.Int64BitsToDouble(I64());
            case TdsType.Money4: return I32() / 10000m;
            case TdsType.Money: { long hi = I32(); long lo = U32(); return ((hi << 32) | lo) / 10000m; }
            case TdsType.DateTime: return DateTime8();
            case TdsType.DateTime4: { int d = U16(); int m = U16(); return new DateTime(1900, 1, 1).AddDays(d).AddMinutes(m); }
        }
        switch (p.Type)
        {
            case TdsType.IntN:
                {
                    int n = B();
                    return n switch { 0 => DBNull.Value, 1 => (object)B(), 2 => (short)U16(), 4 => I32(), _ => I64() };
                }
            case TdsType.BitN: { int n = B(); return n == 0 ? DBNull.Value : B() != 0; }
            case TdsType.FltN:
                {
                    int n = B();
                    return n switch { 0 => DBNull.Value, 4 => (object)BitConverter.Int32BitsToSingle(I32()), _ => BitConverter.Int64BitsToDouble(I64()) };
                }
            case TdsType.MoneyN:
                {
                    int n = B();
                    if (n == 0) return DBNull.Value;
                    if (n == 4) return I32() / 10000m;
                    long hi = I32(); long lo = U32();
                    return ((hi << 32) | lo) / 10000m;
                }
            case TdsType.DecimalN: case TdsType.NumericN:
                {
                    int n = B();
                    if (n == 0) return DBNull.Value;
                    bool pos = B() == 1;
                    var mag = new BigInteger(Bytes(n - 1), isUnsigned: true, isBigEndian: false);
                    var d = (decimal)mag / (decimal)Math.Pow(10, p.Scale);
                    if (p.Scale > 0) d = decimal.Round((decimal)mag / Pow10(p.Scale), p.Scale);
                    return pos ? d : -d;
                }
            case TdsType.DateTimeN:
                {
                    int n = B();
                    if (n == 0) return DBNull.Value;
                    if (n == 4) { int d = U16(); int m = U16(); return new DateTime(1900, 1, 1).AddDays(d).AddMinutes(m); }
                    return DateTime8();
                }
            case TdsType.DateN:
                {
                    int n = B();
                    if (n == 0) return DBNull.Value;
                    int days = B() | (B() << 8) | (B() << 16);
                    return DateTime.MinValue.AddDays(days);
                }
            case TdsType.TimeN: case TdsType.DateTime2N: case TdsType.DateTimeOffsetN:
                {
                    int n = B();
                    if (n == 0) return DBNull.Value;
                    int tlen = p.Scale <= 2 ? 3 : p.Scale <= 4 ? 4 : 5;
                    long t = 0;
                    for (int i = 0; i < tlen; i++) t |= (long)B() << (8 * i);
                    var ts = new TimeSpan(t * (long)Math.Pow(10, 7 - p.Scale));
                    if (p.Type == TdsType.TimeN) return ts;
                    int days = B() | (B() << 8) | (B() << 16);
                    var dt = DateTime.MinValue.AddDays(days).Add(ts);
                    // A datetimeoffset parameter comes back as a plain DateTime, with the offset
                    // minutes added to the sent time, so the offset itself is not kept.
                    if (p.Type == TdsType.DateTimeOffsetN) { short off = (short)U16(); return dt.AddMinutes(off); }
                    return dt;
                }
            case TdsType.Guid: { int n = B(); return n == 0 ? DBNull.Value : new Guid(Bytes(16)); }
            case TdsType.BigVarChar: case TdsType.BigChar: case TdsType.NVarChar: case TdsType.NChar: case TdsType.Xml:
                {
                    byte[] data = p.Len == 0xFFFF ? Plp() : VarLen16();
                    if (data == null) return DBNull.Value;
                    bool uni = p.Type is TdsType.NVarChar or TdsType.NChar or TdsType.Xml;
                    return (uni ? Encoding.Unicode : Encoding.Latin1).GetString(data);
                }
            case TdsType.BigVarBinary: case TdsType.BigBinary:
                {
                    byte[] data = p.Len == 0xFFFF ? Plp() : VarLen16();
                    return data == null ? DBNull.Value : data;
                }
            case TdsType.Text: case TdsType.NText: case TdsType.Image:
                {
                    int n = I32();
                    if (n == -1) return DBNull.Value;
                    var data = Bytes(n);
                    if (p.Type == TdsType.Image) return data;
                    return (p.Type == TdsType.NText ? Encoding.Unicode : Encoding.Latin1).GetString(data);
                }
        }
        throw new NotSupportedException($"parameter type 0x{p.Type:X2}");
    }

    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }

    DateTime DateTime8()
    {
        int days = I32();
        uint ticks = U32();
        return new DateTime(1900, 1, 1).AddDays(days).AddTicks((long)Math.Round(ticks * (TimeSpan.TicksPerSecond / 300.0)));
    }

    byte[] VarLen16()
    {
        int n = U16();
        return n == 0xFFFF ? null : Bytes(n);
    }

    byte[] Plp()
    {
        ulong total = (ulong)I64();
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        while (true)
        {
            int n = I32();
            if (n == 0) break;
            ms.Write(b, Pos, n);
            Pos += n;
        }
        return ms.ToArray();
    }
}
