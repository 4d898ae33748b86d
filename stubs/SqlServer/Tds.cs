// Stand-in for Microsoft SQL Server: the TDS 7.4 layer. Reads request packets and the values the
// client sends, and writes the response tokens (login, column metadata, rows, DONE, ERROR).
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>One request from the client: packet type, reset-connection flag and payload.</summary>
    class TdsMessage
    {
        public byte Type;
        public bool Reset;
        public byte[] Data;

        public static TdsMessage Read(Stream s)
        {
            var header = new byte[8];
            var data = new MemoryStream();
            var m = new TdsMessage();
            do
            {
                if (!ReadFull(s, header)) return null;
                m.Type = header[0];
                m.Reset |= (header[1] & 0x08) != 0;
                var body = new byte[((header[2] << 8) | header[3]) - 8];
                if (!ReadFull(s, body)) return null;
                data.Write(body, 0, body.Length);
            } while ((header[1] & 0x01) == 0);
            m.Data = data.ToArray();
            return m;
        }

        static bool ReadFull(Stream s, byte[] b)
        {
            for (int n = 0, r; n < b.Length; n += r)
                if ((r = s.Read(b, n, b.Length - n)) <= 0) return false;
            return true;
        }
    }

    /// <summary>Reads little-endian values from a request payload.</summary>
    class TdsReader
    {
        readonly byte[] b;
        public int Pos;
        public TdsReader(byte[] data, int pos = 0) { b = data; Pos = pos; }
        public bool End => Pos >= b.Length;
        public byte Byte() => b[Pos++];
        public ushort UShort() { Pos += 2; return BitConverter.ToUInt16(b, Pos - 2); }
        public int Int() { Pos += 4; return BitConverter.ToInt32(b, Pos - 4); }
        public long Long() { Pos += 8; return BitConverter.ToInt64(b, Pos - 8); }
        public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(b, Pos, r, 0, n); Pos += n; return r; }
        public string Unicode(int chars) { Pos += chars * 2; return Encoding.Unicode.GetString(b, Pos - chars * 2, chars * 2); }
        public string BVarChar() => Unicode(Byte());
        public string UsVarChar() => Unicode(UShort());
        public void SkipAllHeaders() => Pos += BitConverter.ToInt32(b, Pos);

        /// <summary>Reads one RPC parameter (name, status, TYPE_INFO, value).</summary>
        public KeyValuePair<string, object> Parameter()
        {
            string name = BVarChar();
            Byte(); // status flags
            byte type = Byte();
            int scale = 0;
            bool plp = false;
            switch (type)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                    Byte(); break;
                case 0x6A: case 0x6C:
                    Byte(); Byte(); scale = Byte(); break;
                case 0x28: break;
                case 0x2A: scale = Byte(); break;
                case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                    plp = UShort() == 0xFFFF; Bytes(5); break;
                case 0xA5: case 0xAD:
                    plp = UShort() == 0xFFFF; break;
                case 0x23: case 0x63: // text, ntext: long statements of sp_executesql come as ntext
                    Int(); Bytes(5); break;
                case 0x22:
                    Int(); break;
                default:
                    throw new SqlError(8016, "The stand-in does not take parameters of TDS type 0x" + type.ToString("X2") + ".");
            }
            return new KeyValuePair<string, object>(name, Value(type, plp, scale));
        }

        object Value(byte type, bool plp, int scale)
        {
            if (plp) return PlpValue(type);
            if (type == 0x22 || type == 0x23 || type == 0x63)
            {
                int n = Int();
                return n < 0 ? DBNull.Value : Decode(type, Bytes(n));
            }
            if (type >= 0xA5)
            {
                int n = UShort();
                if (n == 0xFFFF) return DBNull.Value;
                return Decode(type, Bytes(n));
            }
            int len = Byte();
            if (len == 0) return DBNull.Value;
            int start = Pos;
            Pos += len;
            switch (type)
            {
                case 0x26:
                    return len == 1 ? b[start] : len == 2 ? BitConverter.ToInt16(b, start)
                        : len == 4 ? BitConverter.ToInt32(b, start) : (object)BitConverter.ToInt64(b, start);
                case 0x68: return b[start] != 0;
                case 0x6D: return len == 4 ? BitConverter.ToSingle(b, start) : (object)BitConverter.ToDouble(b, start);
                case 0x6E:
                    return len == 4 ? BitConverter.ToInt32(b, start) / 10000m
                        : (((long)BitConverter.ToInt32(b, start) << 32) | BitConverter.ToUInt32(b, start + 4)) / 10000m;
                case 0x6F:
                    if (len == 4) return Tds.Epoch.AddDays(BitConverter.ToUInt16(b, start)).AddMinutes(BitConverter.ToUInt16(b, start + 2));
                    return Tds.Epoch.AddDays(BitConverter.ToInt32(b, start)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, start + 4) / 0.3));
                case 0x24: { var g = new byte[16]; Array.Copy(b, start, g, 0, 16); return new Guid(g); }
                case 0x6A: case 0x6C:
                    {
                        var bits = new int[4];
                        for (int i = 0; i < (len - 1) / 4; i++) bits[i] = BitConverter.ToInt32(b, start + 1 + 4 * i);
                        return new SqlDecimal(38, (byte)scale, b[start] == 1, bits).Value;
                    }
                case 0x28: return DateTime.MinValue.AddDays(b[start] | b[start + 1] << 8 | b[start + 2] << 16);
                default: // 0x2A datetime2: time in 10^-scale seconds, then 3 bytes of days
                    {
                        long t = 0;
                        for (int i = len - 4; i >= 0; i--) t = (t << 8) | b[start + i];
                        int days = b[start + len - 3] | b[start + len - 2] << 8 | b[start + len - 1] << 16;
                        return DateTime.MinValue.AddDays(days).AddTicks(t * (long)Math.Pow(10, 7 - scale));
                    }
            }
        }

        object PlpValue(byte type)
        {
            if ((ulong)Long() == ulong.MaxValue) return DBNull.Value;
            var data = new MemoryStream();
            for (int n; (n = Int()) != 0;) data.Write(Bytes(n), 0, n);
            return Decode(type, data.ToArray());
        }

        static object Decode(byte type, byte[] v) =>
            type == 0xA5 || type == 0xAD || type == 0x22 ? v : (object)(type == 0xE7 || type == 0xEF || type == 0x63 ? Encoding.Unicode : Tds.Ansi).GetString(v);
    }

    static class Tds
    {
        public static readonly DateTime Epoch = new DateTime(1900, 1, 1);
        public static readonly Encoding Ansi = Encoding.GetEncoding(1252);
        // SQL_Latin1_General_CP1_CI_AS: LCID 0x0409 with the ignore-case/kana/width flags, sort id 52.
        public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        public const byte Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
        public const ushort More = 0x01, Error = 0x02, Count = 0x10, Attention = 0x20;
    }

    /// <summary>The TDS type a result column is sent as. Size is in characters or bytes, -1 for (max).</summary>
    enum ColumnKind { Int, Bit, Float, Money, Decimal, DateTime, Guid, VarChar, NVarChar, VarBinary }

    class Column
    {
        public string Name;
        public ColumnKind Kind;
        public int Size;
        public byte Precision, Scale;
    }

    /// <summary>Builds a response out of tokens and sends it in packets of the agreed size.</summary>
    class TdsWriter
    {
        readonly MemoryStream buf = new MemoryStream();
        readonly BinaryWriter w;
        public TdsWriter() { w = new BinaryWriter(buf, Encoding.Unicode); }

        public void Byte(byte v) => w.Write(v);
        public void UShort(int v) => w.Write((ushort)v);
        public void Int(int v) => w.Write(v);
        public void Bytes(byte[] v) => w.Write(v);
        public void BVarChar(string s) { w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }
        public void UsVarChar(string s) { w.Write((ushort)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

        public void Send(Stream s, int packetSize)
        {
            var data = buf.ToArray();
            int chunk = packetSize - 8, id = 1, pos = 0;
            do
            {
                int n = Math.Min(chunk, data.Length - pos), len = n + 8;
                bool last = pos + n >= data.Length;
                var header = new byte[] { 0x04, (byte)(last ? 1 : 0), (byte)(len >> 8), (byte)len, 0, 0, (byte)id++, 0 };
                s.Write(header, 0, 8);
                s.Write(data, pos, n);
                pos += n;
            } while (pos < data.Length);
            s.Flush();
        }

        /// <summary>ENVCHANGE with text values (database, language, packet size).</summary>
        public void EnvChange(byte type, string newValue, string oldValue)
        {
            Byte(0xE3);
            UShort(3 + 2 * (newValue.Length + oldValue.Length));
            Byte(type);
            BVarChar(newValue);
            BVarChar(oldValue);
        }

        /// <summary>ENVCHANGE with binary values (collation, transaction begin/commit/rollback).</summary>
        public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
        {
            Byte(0xE3);
            UShort(3 + newValue.Length + oldValue.Length);
            Byte(type);
            Byte((byte)newValue.Length); Bytes(newValue);
            Byte((byte)oldValue.Length); Bytes(oldValue);
        }

        public void LoginAck()
        {
            const string prog = "SQL Server stand-in";
            Byte(0xAD);
            UShort(10 + 2 * prog.Length);
            Byte(1);
            Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 }); // TDS 7.4
            BVarChar(prog);
            Bytes(new byte[] { 11, 0, 0x08, 0x34 }); // reports version 11.0.2100
        }

        public void Done(byte token, ushort status, ushort command, long count)
        {
            Byte(token);
            UShort(status);
            UShort(command);
            w.Write(count);
        }

        public void ReturnStatus(int value) { Byte(0x79); Int(value); }

        public void Error(SqlError e)
        {
            const string server = "127.0.0.1";
            Byte(0xAA);
            UShort(4 + 1 + 1 + 2 + 2 * e.Message.Length + 1 + 2 * server.Length + 1 + 2 * e.Procedure.Length + 4);
            Int(e.Number);
            Byte(1);
            Byte(e.Class);
            UsVarChar(e.Message);
            BVarChar(server);
            BVarChar(e.Procedure);
            Int(1);
        }

        public void ColMetadata(IList<Column> cols)
        {
            Byte(0x81);
            UShort(cols.Count);
            foreach (var c in cols)
            {
                Int(0);       // user type
                UShort(0x09); // nullable, updatable
                switch (c.Kind)
                {
                    case ColumnKind.Int: Byte(0x26); Byte((byte)c.Size); break;
                    case ColumnKind.Bit: Byte(0x68); Byte(1); break;
                    case ColumnKind.Float: Byte(0x6D); Byte((byte)c.Size); break;
                    case ColumnKind.Money: Byte(0x6E); Byte(8); break;
                    case ColumnKind.Decimal: Byte(0x6A); Byte(17); Byte(c.Precision); Byte(c.Scale); break;
                    case ColumnKind.DateTime: Byte(0x6F); Byte(8); break;
                    case ColumnKind.Guid: Byte(0x24); Byte(16); break;
                    case ColumnKind.VarChar: Byte(0xA7); UShort(c.Size < 0 ? 0xFFFF : c.Size); Bytes(Tds.Collation); break;
                    case ColumnKind.NVarChar: Byte(0xE7); UShort(c.Size < 0 ? 0xFFFF : 2 * c.Size); Bytes(Tds.Collation); break;
                    case ColumnKind.VarBinary: Byte(0xA5); UShort(c.Size < 0 ? 0xFFFF : c.Size); break;
                }
                BVarChar(c.Name);
            }
        }

        /// <summary>One ROW token. Values are already converted to the column's .NET type or DBNull.</summary>
        public void Row(IList<Column> cols, object[] values)
        {
            Byte(0xD1);
            for (int i = 0; i < cols.Count; i++)
            {
                Column c = cols[i];
                object v = values[i];
                bool isNull = v == null || v is DBNull;
                switch (c.Kind)
                {
                    case ColumnKind.VarChar:
                    case ColumnKind.NVarChar:
                    case ColumnKind.VarBinary:
                        byte[] data = isNull ? null : v as byte[] ?? (c.Kind == ColumnKind.NVarChar ? Encoding.Unicode : Tds.Ansi).GetBytes((string)v);
                        if (c.Size < 0) Plp(data);
                        else if (data == null) UShort(0xFFFF);
                        else { UShort(data.Length); Bytes(data); }
                        continue;
                }
                if (isNull) { Byte(0); continue; }
                switch (c.Kind)
                {
                    case ColumnKind.Int:
                        long n = (long)v;
                        Byte((byte)c.Size);
                        for (int k = 0; k < c.Size; k++) Byte((byte)(n >> (8 * k)));
                        break;
                    case ColumnKind.Bit: Byte(1); Byte((byte)((bool)v ? 1 : 0)); break;
                    case ColumnKind.Float:
                        Byte((byte)c.Size);
                        if (c.Size == 4) w.Write((float)(double)v); else w.Write((double)v);
                        break;
                    case ColumnKind.Money:
                        long m = (long)Math.Round((decimal)v * 10000m);
                        Byte(8); Int((int)(m >> 32)); w.Write((uint)m);
                        break;
                    case ColumnKind.Decimal:
                        var d = SqlDecimal.ConvertToPrecScale(new SqlDecimal((decimal)v), c.Precision, c.Scale);
                        Byte(17); Byte((byte)(d.IsPositive ? 1 : 0));
                        foreach (int part in d.Data) Int(part);
                        break;
                    case ColumnKind.DateTime:
                        var t = (DateTime)v;
                        Byte(8); Int((t.Date - Tds.Epoch).Days); w.Write((uint)Math.Round(t.TimeOfDay.TotalMilliseconds * 0.3));
                        break;
                    case ColumnKind.Guid: Byte(16); Bytes(((Guid)v).ToByteArray()); break;
                }
            }
        }

        void Plp(byte[] data)
        {
            if (data == null) { w.Write(ulong.MaxValue); return; }
            w.Write((ulong)data.Length);
            if (data.Length > 0) { Int(data.Length); Bytes(data); }
            Int(0);
        }
    }

    /// <summary>An error the client receives as an ERROR token, and so as a SqlException.</summary>
    class SqlError : Exception
    {
        public readonly int Number;
        public readonly byte Class;
        public string Procedure = "";
        public SqlError(int number, string message, byte severity = 16) : base(message) { Number = number; Class = severity; }
    }
}
