// Stand-in for Microsoft SQL Server (reached through TDS, handed to MariaDB): the TDS wire format.
// TdsWriter builds the tokens a server sends and cuts them into packets; TdsReader reads a client's
// request; ColType is the SQL Server type a column or output value is sent as; RpcParam is one
// parameter of an RPC request (stored procedure call, sp_executesql), decoded to a .NET value.
using System;
using System.Buffers.Binary;
using System.Globalization;
using System.IO;
using System.Numerics;
using System.Text;

namespace SqlServerStandIn
{
    sealed class TdsMessage
    {
        public byte Type, Status;
        public byte[] Data;
    }

    static class Tok
    {
        public const byte ColMetadata = 0x81, TabName = 0xA4, ColInfo = 0xA5, Error = 0xAA, Info = 0xAB,
            ReturnValue = 0xAC, LoginAck = 0xAD, Row = 0xD1, EnvChange = 0xE3,
            Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF, ReturnStatus = 0x79;
        public const int DoneMore = 0x1, DoneError = 0x2, DoneCount = 0x10, DoneAttn = 0x20;
        // The server's default collation, Korean_Wansung_CI_AS (code page 949): the client encodes
        // varchar/char/text parameters with it, so Korean text in them arrives intact.
        public static readonly byte[] Collation = { 0x12, 0x04, 0xD0, 0x00, 0x00 };
    }

    sealed class TdsReader
    {
        readonly byte[] b;
        int Pos;
        public TdsReader(byte[] data) { b = data; }
        public int Remaining => b.Length - Pos;
        public byte Peek() => b[Pos];
        public byte Byte() => b[Pos++];
        public int UShort() { int v = b[Pos] | b[Pos + 1] << 8; Pos += 2; return v; }
        public int Int() { int v = BinaryPrimitives.ReadInt32LittleEndian(b.AsSpan(Pos)); Pos += 4; return v; }
        public long Long() { long v = BinaryPrimitives.ReadInt64LittleEndian(b.AsSpan(Pos)); Pos += 8; return v; }
        public byte[] Bytes(int n) { var r = b.AsSpan(Pos, n).ToArray(); Pos += n; return r; }
        public string Unicode(int nbytes) { var s = Encoding.Unicode.GetString(b, Pos, nbytes); Pos += nbytes; return s; }
        public string BVarChar() => Unicode(Byte() * 2);

        // ALL_HEADERS (TDS 7.2+) leads SQL batch, RPC and transaction manager requests.
        public void SkipAllHeaders()
        {
            if (Remaining < 4) return;
            int total = BinaryPrimitives.ReadInt32LittleEndian(b.AsSpan(Pos));
            // The headers are passed over unread in this stub, so the transaction descriptor and
            // any notification request in them have no effect, whereas SQL Server acts on them.
            if (total >= 4 && total <= Remaining) Pos += total;
        }
    }

    sealed class TdsWriter
    {
        readonly Stream stream;
        byte[] buf = new byte[32768];
        int len;
        byte packetId = 1;
        public int PacketSize = 4096;
        public TdsWriter(Stream s) { stream = s; }

        public int Length => len;
        public void Truncate(int mark) { len = mark; }
        public void Remove(int at) { Buffer.BlockCopy(buf, at + 1, buf, at, len - at - 1); len--; }
        void Need(int n) { if (len + n > buf.Length) Array.Resize(ref buf, Math.Max(buf.Length * 2, len + n)); }
        public void Byte(int v) { Need(1); buf[len++] = (byte)v; }
        public void UShort(int v) { Need(2); buf[len++] = (byte)v; buf[len++] = (byte)(v >> 8); }
        public void Int(int v) { Need(4); BinaryPrimitives.WriteInt32LittleEndian(buf.AsSpan(len), v); len += 4; }
        public void Long(long v) { Need(8); BinaryPrimitives.WriteInt64LittleEndian(buf.AsSpan(len), v); len += 8; }
        public void Bytes(ReadOnlySpan<byte> v) { Need(v.Length); v.CopyTo(buf.AsSpan(len)); len += v.Length; }
        public void Chars(string s) { int n = s.Length * 2; Need(n); Encoding.Unicode.GetBytes(s, 0, s.Length, buf, len); len += n; }
        public void BVarChar(string s) { s ??= ""; if (s.Length > 255) s = s.Substring(0, 255); Byte(s.Length); Chars(s); }
        public void USVarChar(string s) { s ??= ""; if (s.Length > 65535) s = s.Substring(0, 65535); UShort(s.Length); Chars(s); }
        public void BVarByte(byte[] v) { Byte(v.Length); Bytes(v); }
        // Tokens with a USHORT length: write a placeholder, the body, then patch the length in.
        public int BeginLen() { UShort(0); return len; }
        public void EndLen(int start) { int n = len - start; buf[start - 2] = (byte)n; buf[start - 1] = (byte)(n >> 8); }

        public void FlushIfLarge() { if (len >= 8 * (PacketSize - 8)) Send(false); }
        public void EndMessage() => Send(true);

        void Send(bool eom)
        {
            int payload = PacketSize - 8, off = 0;
            while (len - off > payload) { Packet(off, payload, 0); off += payload; }
            if (eom) { Packet(off, len - off, 1); off = len; }
            Buffer.BlockCopy(buf, off, buf, 0, len - off);
            len -= off;
            if (eom) stream.Flush();
        }

        void Packet(int off, int n, byte status)
        {
            var h = new byte[8 + n];
            h[0] = 4; h[1] = status; h[2] = (byte)((n + 8) >> 8); h[3] = (byte)(n + 8);
            // The SPID bytes carry one fixed value on every packet in this stub, unlike SQL
            // Server, which puts the session's own id there.
            h[4] = 0; h[5] = 0x33; h[6] = packetId++; h[7] = 0;
            Buffer.BlockCopy(buf, off, h, 8, n);
            stream.Write(h, 0, h.Length);
        }

        // Sends a whole message of another type (the PRELOGIN answer) at once.
        public void RawMessage(byte[] payload)
        {
            Bytes(payload);
            Send(true);
        }
    }

    enum Kind { Int, Bit, Dec, Float, DateTime, NVarChar, VarBinary }

    // The SQL Server type a value goes out as: TYPE_INFO in COLMETADATA/RETURNVALUE, and the value bytes.
    sealed class ColType
    {
        public Kind Kind;
        public int Size;       // bytes for Int/Float; characters for NVarChar; bytes for VarBinary
        public bool Max;       // nvarchar(max)/varbinary(max), sent as PLP
        public byte Prec, Scale;
        // A NOT NULL int/bit/float/datetime column goes out as the fixed-length type (no length byte):
        // the client decodes non-nullable columns that way.
        public bool Fixed;
        static readonly DateTime Day0 = new DateTime(1900, 1, 1), MinSql = new DateTime(1753, 1, 1);

        public ColType(Kind k, int size = 0, bool max = false, byte prec = 0, byte scale = 0)
        { Kind = k; Size = size; Max = max; Prec = prec; Scale = scale; }

        public static ColType NVarChar(long chars) => chars > 0 && chars <= 4000 ? new ColType(Kind.NVarChar, (int)chars) : new ColType(Kind.NVarChar, max: true);
        public static ColType VarBinary(long bytes) => bytes > 0 && bytes <= 8000 ? new ColType(Kind.VarBinary, (int)bytes) : new ColType(Kind.VarBinary, max: true);
        static int DecLen(int p) => p <= 9 ? 5 : p <= 19 ? 9 : p <= 28 ? 13 : 17;

        public void WriteInfo(TdsWriter w)
        {
            if (Fixed) { w.Byte(FixedType()); return; }
            switch (Kind)
            {
                case Kind.Int: w.Byte(0x26); w.Byte(Size); break;
                case Kind.Bit: w.Byte(0x68); w.Byte(1); break;
                case Kind.Dec: w.Byte(0x6A); w.Byte(DecLen(Prec)); w.Byte(Prec); w.Byte(Scale); break;
                case Kind.Float: w.Byte(0x6D); w.Byte(Size); break;
                case Kind.DateTime: w.Byte(0x6F); w.Byte(8); break;
                case Kind.NVarChar: w.Byte(0xE7); w.UShort(Max ? 0xFFFF : Size * 2); w.Bytes(Tok.Collation); break;
                case Kind.VarBinary: w.Byte(0xA5); w.UShort(Max ? 0xFFFF : Size); break;
            }
        }

        int FixedType() => Kind switch
        {
            Kind.Int => Size switch { 1 => 0x30, 2 => 0x34, 4 => 0x38, _ => 0x7F },
            Kind.Bit => 0x32,
            Kind.Float => Size == 4 ? 0x3B : 0x3E,
            _ => 0x3D,
        };

        public void WriteValue(TdsWriter w, object v)
        {
            if (Fixed)
            {
                var mark = w.Length;
                WriteValue1(w, v ?? (Kind == Kind.DateTime ? new DateTime(1900, 1, 1) : 0));
                if (w.Length == mark + 1) { w.Truncate(mark); w.Bytes(new byte[Kind == Kind.Bit ? 1 : Kind == Kind.DateTime ? 8 : Size]); }
                else w.Remove(mark); // drop the length byte
                return;
            }
            WriteValue1(w, v);
        }

        void WriteValue1(TdsWriter w, object v)
        {
            if (v is DBNull) v = null;
            if (Kind == Kind.DateTime && v != null)
            {
                var dt = Convert.ToDateTime(v, CultureInfo.InvariantCulture);
                v = dt < MinSql ? null : dt;
            }
            if (v == null)
            {
                if (Kind == Kind.NVarChar || Kind == Kind.VarBinary) { if (Max) w.Long(-1); else w.UShort(0xFFFF); }
                else w.Byte(0);
                return;
            }
            switch (Kind)
            {
                case Kind.Int:
                    long l = ToLong(v);
                    w.Byte(Size);
                    if (Size == 1) w.Byte((byte)l); else if (Size == 2) w.UShort((short)l); else if (Size == 4) w.Int((int)l); else w.Long(l);
                    break;
                case Kind.Bit: w.Byte(1); w.Byte(v is bool b ? (b ? 1 : 0) : ToLong(v) != 0 ? 1 : 0); break;
                case Kind.Float:
                    w.Byte(Size);
                    if (Size == 4) w.Int(BitConverter.SingleToInt32Bits(Convert.ToSingle(v, CultureInfo.InvariantCulture)));
                    else w.Long(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v, CultureInfo.InvariantCulture)));
                    break;
                case Kind.Dec: WriteDecimal(w, Convert.ToDecimal(v is ulong u ? (decimal)u : v, CultureInfo.InvariantCulture)); break;
                case Kind.DateTime:
                    var t = (DateTime)v;
                    int days = (t.Date - Day0).Days;
                    long ticks = (long)Math.Round(t.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                    if (ticks >= 300L * 86400) { days++; ticks = 0; }
                    w.Byte(8); w.Int(days); w.Int((int)ticks);
                    break;
                case Kind.NVarChar:
                    string s = ToText(v);
                    if (Max) { w.Long(s.Length * 2L); if (s.Length > 0) { w.Int(s.Length * 2); w.Chars(s); } w.Int(0); }
                    else { if (s.Length > Size) s = s.Substring(0, Size); w.UShort(s.Length * 2); w.Chars(s); }
                    break;
                case Kind.VarBinary:
                    byte[] bytes = v as byte[] ?? Encoding.UTF8.GetBytes(ToText(v));
                    if (Max) { w.Long(bytes.Length); if (bytes.Length > 0) { w.Int(bytes.Length); w.Bytes(bytes); } w.Int(0); }
                    else { int n = Math.Min(bytes.Length, Size); w.UShort(n); w.Bytes(bytes.AsSpan(0, n)); }
                    break;
            }
        }

        void WriteDecimal(TdsWriter w, decimal d)
        {
            if (Scale <= 28) d = Math.Round(d, Scale, MidpointRounding.AwayFromZero);
            int[] bits = decimal.GetBits(d);
            int sc = (bits[3] >> 16) & 0xFF;
            var m = ((BigInteger)(uint)bits[2] << 64) | ((BigInteger)(uint)bits[1] << 32) | (uint)bits[0];
            if (sc < Scale) m *= BigInteger.Pow(10, Scale - sc); else if (sc > Scale) m /= BigInteger.Pow(10, sc - Scale);
            int n = DecLen(Prec);
            var mag = new byte[n - 1];
            var raw = m.ToByteArray(isUnsigned: true);
            Array.Copy(raw, mag, Math.Min(raw.Length, mag.Length));
            w.Byte(n); w.Byte(d < 0 ? 0 : 1); w.Bytes(mag);
        }

        public static long ToLong(object v) => v switch
        {
            bool b => b ? 1 : 0,
            ulong u => unchecked((long)u),
            byte[] a => a.Length == 0 ? 0 : (long)new BigInteger(a, isUnsigned: true, isBigEndian: true),
            string s => long.Parse(s.Trim(), CultureInfo.InvariantCulture),
            _ => Convert.ToInt64(v, CultureInfo.InvariantCulture),
        };

        public static string ToText(object v) => v switch
        {
            string s => s,
            byte[] b => Encoding.UTF8.GetString(b),
            DateTime d => d.ToString(d.TimeOfDay == TimeSpan.Zero ? "yyyy-MM-dd" : "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
            bool b => b ? "1" : "0",
            IFormattable f => f.ToString(null, CultureInfo.InvariantCulture),
            _ => v.ToString(),
        };
    }

    // One parameter of an RPC request: name, OUTPUT flag, the type the client declared, and its value.
    sealed class RpcParam
    {
        public string Name;   // as sent, with '@' (empty for positional parameters)
        public bool Output;
        public byte Type;
        public int MaxLen;
        public byte Prec, Scale;
        public object Value;  // null for NULL
        public string Bare => Name.TrimStart('@');

        public static RpcParam Read(TdsReader r)
        {
            var p = new RpcParam { Name = r.BVarChar(), Output = (r.Byte() & 1) != 0, Type = r.Byte() };
            bool plp = false;
            switch (p.Type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F:
                    p.MaxLen = r.Byte(); break;
                case 0x6A: case 0x6C:
                    p.MaxLen = r.Byte(); p.Prec = r.Byte(); p.Scale = r.Byte(); break;
                case 0xA5:
                    p.MaxLen = r.UShort(); plp = p.MaxLen == 0xFFFF; break;
                case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                    // The five collation bytes sent with a varchar or nvarchar parameter are
                    // discarded in this stub; SQL Server decodes varchar data by that collation,
                    // while Decode here always uses code page 949.
                    p.MaxLen = r.UShort(); plp = p.MaxLen == 0xFFFF; r.Bytes(5); break;
                case 0x22:
                    p.MaxLen = r.Int(); break;
                case 0x23: case 0x63:
                    p.MaxLen = r.Int(); r.Bytes(5); break;
                default:
                    // Parameter types outside these cases, such as uniqueidentifier, date or
                    // datetime2, throw here, whereas SQL Server accepts them.
                    throw new NotSupportedException($"parameter type 0x{p.Type:X2} is not supported by the stand-in");
            }
            byte[] data;
            if (plp) data = ReadPlp(r);
            else
            {
                int n;
                switch (p.Type)
                {
                    case 0xA5: case 0xA7: case 0xAF: case 0xE7: case 0xEF: n = r.UShort(); if (n == 0xFFFF) n = -1; break;
                    case 0x22: case 0x23: case 0x63: n = r.Int(); break;
                    default: n = r.Byte(); if (n == 0) n = -1; break;
                }
                data = n < 0 ? null : r.Bytes(n);
            }
            p.Value = data == null ? null : Decode(p, data);
            return p;
        }

        static byte[] ReadPlp(TdsReader r)
        {
            long total = r.Long();
            if (total == -1) return null;
            var ms = new MemoryStream();
            for (int n; (n = r.Int()) != 0;) ms.Write(r.Bytes(n));
            return ms.ToArray();
        }

        // The values of the types SqlClient sends (INTN, BITN, FLTN, MONEYN, DATETIMN, DECIMALN/NUMERICN,
        // the string types, IMAGE and VARBINARY).
        static object Decode(RpcParam p, byte[] d)
        {
            switch (p.Type)
            {
                case 0x68: return d[0] != 0;
                case 0x26: return d.Length == 1 ? d[0] : d.Length == 2 ? BitConverter.ToInt16(d) : d.Length == 4 ? BitConverter.ToInt32(d) : (object)BitConverter.ToInt64(d);
                case 0x6D: return d.Length == 4 ? BitConverter.ToSingle(d) : (object)BitConverter.ToDouble(d);
                // Only the 8-byte money layout is decoded here; SQL Server also accepts the 4-byte
                // smallmoney form of this type.
                case 0x6E: return (((long)BitConverter.ToInt32(d, 0) << 32) | BitConverter.ToUInt32(d, 4)) / 10000m;
                case 0x6F: return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(d)).AddTicks((long)Math.Round(BitConverter.ToUInt32(d, 4) * (TimeSpan.TicksPerSecond / 300.0)));
                case 0x6A: case 0x6C:
                    var m = new BigInteger(d.AsSpan(1), isUnsigned: true);
                    // A magnitude wider than 96 bits goes through double here and loses digits,
                    // whereas SQL Server keeps all 38 digits of a decimal value.
                    decimal v = m.GetBitLength() <= 96 ? new decimal((int)(uint)(m & uint.MaxValue), (int)(uint)((m >> 32) & uint.MaxValue), (int)(uint)(m >> 64), false, p.Scale)
                                                       : (decimal)((double)m / Math.Pow(10, p.Scale));
                    return d[0] == 0 ? -v : v;
                case 0xE7: case 0xEF: case 0x63: return Encoding.Unicode.GetString(d);
                // varchar, char, text: encoded in the code page of the server's collation (Korean_Wansung, 949)
                case 0xA7: case 0xAF: case 0x23: return Encoding.GetEncoding(949).GetString(d);
                default: return d; // image, varbinary
            }
        }

        // The type an OUTPUT value goes back as: the client's declared type, with strings as nvarchar(max).
        public ColType OutType()
        {
            switch (Type)
            {
                case 0x26: return new ColType(Kind.Int, MaxLen);
                case 0x68: return new ColType(Kind.Bit);
                case 0x6D: return new ColType(Kind.Float, MaxLen);
                // An OUTPUT money parameter goes back as decimal(19,4) in this stub, where SQL
                // Server returns it as money.
                case 0x6E: return new ColType(Kind.Dec, prec: 19, scale: 4);
                case 0x6A: case 0x6C: return new ColType(Kind.Dec, prec: Prec, scale: Scale);
                case 0x6F: return new ColType(Kind.DateTime);
                case 0x22: case 0xA5: return ColType.VarBinary(-1);
                default: return ColType.NVarChar(-1);
            }
        }
    }
}
