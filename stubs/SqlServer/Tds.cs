// Stands in for SQL Server: the TDS (7.4) packets and tokens that System.Data.SqlClient reads and writes.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    enum Kind { Int, BigInt, SmallInt, TinyInt, Bit, Float, Real, Decimal, DateTime, NVarChar, NVarCharMax }

    class Column
    {
        public string Name = "";
        public Kind Kind;
        public int Precision = 18, Scale;
        public int MaxChars = 4000;
        public bool Nullable = true, Identity, Key, Updatable;
        public int TableNum;              // 1-based index into the result's table names; 0 for an expression
        public string BaseName;           // base column name when it differs from Name
    }

    class TdsStream
    {
        readonly NetworkStream stream;
        public int PacketSize = 4096;

        public TdsStream(NetworkStream s) { stream = s; }

        /// <summary>Reads one message (all packets up to end of message); returns its type, or -1 at end of stream.</summary>
        public int Read(out byte[] payload, out bool reset)
        {
            var ms = new MemoryStream();
            int type = -1;
            reset = false;
            var header = new byte[8];
            while (true)
            {
                if (!ReadFull(header, 8))
                {
                    payload = null;
                    return -1;
                }
                type = header[0];
                if ((header[1] & 0x08) != 0) reset = true;
                int length = (header[2] << 8) | header[3];
                var body = new byte[length - 8];
                if (!ReadFull(body, body.Length))
                {
                    payload = null;
                    return -1;
                }
                ms.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0) break;
            }
            payload = ms.ToArray();
            return type;
        }

        bool ReadFull(byte[] buf, int count)
        {
            int done = 0;
            while (done < count)
            {
                int n = stream.Read(buf, done, count - done);
                if (n <= 0) return false;
                done += n;
            }
            return true;
        }

        public void Send(byte type, byte[] payload)
        {
            int max = PacketSize - 8;
            int offset = 0;
            byte id = 1;
            do
            {
                int n = Math.Min(max, payload.Length - offset);
                bool last = offset + n >= payload.Length;
                var packet = new byte[n + 8];
                packet[0] = type;
                packet[1] = (byte)(last ? 1 : 0);
                packet[2] = (byte)((n + 8) >> 8);
                packet[3] = (byte)(n + 8);
                packet[6] = id++;
                Buffer.BlockCopy(payload, offset, packet, 8, n);
                stream.Write(packet, 0, packet.Length);
                offset += n;
            } while (offset < payload.Length);
            stream.Flush();
        }
    }

    /// <summary>Builds the token stream of one server response.</summary>
    class Tokens
    {
        public const ushort DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
        public const ushort CmdSelect = 0xC1, CmdInsert = 0xC3, CmdDelete = 0xC4, CmdUpdate = 0xC5;
        static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };   // SQL_Latin1_General_CP1_CI_AS
        readonly MemoryStream ms = new MemoryStream();
        readonly BinaryWriter w;

        public Tokens() { w = new BinaryWriter(ms, Encoding.Unicode); }

        public byte[] ToArray() { return ms.ToArray(); }
        public long Length { get { return ms.Length; } }

        void BVarChar(string s) { s = s ?? ""; w.Write((byte)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }
        void UsVarChar(string s) { s = s ?? ""; w.Write((ushort)s.Length); w.Write(Encoding.Unicode.GetBytes(s)); }

        byte[] Sub(Action<BinaryWriter> body)
        {
            var m = new MemoryStream();
            body(new BinaryWriter(m, Encoding.Unicode));
            return m.ToArray();
        }

        void WithLength(byte token, byte[] data) { w.Write(token); w.Write((ushort)data.Length); w.Write(data); }

        public void EnvChange(byte type, string newValue, string oldValue)
        {
            WithLength(0xE3, Sub(b =>
            {
                b.Write(type);
                b.Write((byte)newValue.Length); b.Write(Encoding.Unicode.GetBytes(newValue));
                b.Write((byte)oldValue.Length); b.Write(Encoding.Unicode.GetBytes(oldValue));
            }));
        }

        public void CollationChange()
        {
            WithLength(0xE3, Sub(b => { b.Write((byte)7); b.Write((byte)5); b.Write(Collation); b.Write((byte)0); }));
        }

        public void LoginAck()
        {
            WithLength(0xAD, Sub(b =>
            {
                b.Write((byte)1);
                b.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 });
                string name = "Microsoft SQL Server";
                b.Write((byte)name.Length); b.Write(Encoding.Unicode.GetBytes(name));
                b.Write(new byte[] { 10, 50, 0x06, 0x40 });
            }));
        }

        public void Error(int number, byte state, byte cls, string message)
        {
            WithLength(0xAA, Sub(b =>
            {
                b.Write(number); b.Write(state); b.Write(cls);
                b.Write((ushort)message.Length); b.Write(Encoding.Unicode.GetBytes(message));
                string server = "SQLEXPRESS";
                b.Write((byte)server.Length); b.Write(Encoding.Unicode.GetBytes(server));
                b.Write((byte)0);
                b.Write(1);
            }));
        }

        public void Done(byte token, ushort status, ushort curCmd, long count)
        {
            w.Write(token); w.Write(status); w.Write(curCmd); w.Write(count);
        }

        public void ReturnStatus(int value) { w.Write((byte)0x79); w.Write(value); }

        public void ColMetadata(List<Column> cols)
        {
            w.Write((byte)0x81);
            w.Write((ushort)cols.Count);
            foreach (Column c in cols)
            {
                w.Write(0u);
                ushort flags = (ushort)((c.Nullable ? 0x01 : 0) | (c.Updatable ? 0x08 : 0) | (c.Identity ? 0x10 : 0) | (c.TableNum == 0 ? 0x20 : 0));
                w.Write(flags);
                switch (c.Kind)
                {
                    case Kind.Int: w.Write((byte)0x26); w.Write((byte)4); break;
                    case Kind.BigInt: w.Write((byte)0x26); w.Write((byte)8); break;
                    case Kind.SmallInt: w.Write((byte)0x26); w.Write((byte)2); break;
                    case Kind.TinyInt: w.Write((byte)0x26); w.Write((byte)1); break;
                    case Kind.Bit: w.Write((byte)0x68); w.Write((byte)1); break;
                    case Kind.Float: w.Write((byte)0x6D); w.Write((byte)8); break;
                    case Kind.Real: w.Write((byte)0x6D); w.Write((byte)4); break;
                    case Kind.DateTime: w.Write((byte)0x6F); w.Write((byte)8); break;
                    case Kind.Decimal:
                        w.Write((byte)0x6C); w.Write((byte)DecimalLength(c.Precision)); w.Write((byte)c.Precision); w.Write((byte)c.Scale);
                        break;
                    case Kind.NVarChar: w.Write((byte)0xE7); w.Write((ushort)(c.MaxChars * 2)); w.Write(Collation); break;
                    case Kind.NVarCharMax: w.Write((byte)0xE7); w.Write((ushort)0xFFFF); w.Write(Collation); break;
                }
                BVarChar(c.Name);
            }
        }

        public void TabName(List<string> tables)
        {
            WithLength(0xA4, Sub(b =>
            {
                foreach (string t in tables)
                {
                    b.Write((byte)1);
                    b.Write((ushort)t.Length); b.Write(Encoding.Unicode.GetBytes(t));
                }
            }));
        }

        public void ColInfo(List<Column> cols)
        {
            WithLength(0xA5, Sub(b =>
            {
                for (int i = 0; i < cols.Count; i++)
                {
                    Column c = cols[i];
                    b.Write((byte)(i + 1));
                    b.Write((byte)c.TableNum);
                    byte status = (byte)((c.TableNum == 0 ? 0x04 : 0) | (c.Key ? 0x08 : 0) | (c.BaseName != null ? 0x20 : 0));
                    b.Write(status);
                    if (c.BaseName != null) { b.Write((byte)c.BaseName.Length); b.Write(Encoding.Unicode.GetBytes(c.BaseName)); }
                }
            }));
        }

        static int DecimalLength(int precision) { return precision <= 9 ? 5 : precision <= 19 ? 9 : precision <= 28 ? 13 : 17; }

        public void Row(List<Column> cols, object[] values)
        {
            w.Write((byte)0xD1);
            for (int i = 0; i < cols.Count; i++)
            {
                Column c = cols[i];
                object v = values[i];
                bool isNull = v == null || v is DBNull;
                switch (c.Kind)
                {
                    case Kind.Int: case Kind.BigInt: case Kind.SmallInt: case Kind.TinyInt:
                        {
                            int len = c.Kind == Kind.Int ? 4 : c.Kind == Kind.BigInt ? 8 : c.Kind == Kind.SmallInt ? 2 : 1;
                            if (isNull) { w.Write((byte)0); break; }
                            w.Write((byte)len);
                            long l = Convert.ToInt64(v);
                            if (len == 4) w.Write((int)l); else if (len == 8) w.Write(l); else if (len == 2) w.Write((short)l); else w.Write((byte)l);
                            break;
                        }
                    case Kind.Bit:
                        if (isNull) w.Write((byte)0); else { w.Write((byte)1); w.Write((byte)(Convert.ToBoolean(v) ? 1 : 0)); }
                        break;
                    case Kind.Float:
                        if (isNull) w.Write((byte)0); else { w.Write((byte)8); w.Write(Convert.ToDouble(v)); }
                        break;
                    case Kind.Real:
                        if (isNull) w.Write((byte)0); else { w.Write((byte)4); w.Write(Convert.ToSingle(v)); }
                        break;
                    case Kind.DateTime:
                        if (isNull) { w.Write((byte)0); break; }
                        {
                            DateTime d = Convert.ToDateTime(v);
                            int days = (int)(d.Date - new DateTime(1900, 1, 1)).TotalDays;
                            uint ticks = (uint)Math.Round((d - d.Date).Ticks * 300.0 / TimeSpan.TicksPerSecond);
                            if (ticks >= 24u * 3600 * 300) { days++; ticks = 0; }
                            w.Write((byte)8); w.Write(days); w.Write(ticks);
                        }
                        break;
                    case Kind.Decimal:
                        if (isNull) { w.Write((byte)0); break; }
                        {
                            decimal d = Math.Round(Convert.ToDecimal(v), c.Scale);
                            var scaled = System.Numerics.BigInteger.Abs(new System.Numerics.BigInteger(d * Pow10(c.Scale)));
                            int len = DecimalLength(c.Precision);
                            var bytes = new byte[len - 1];
                            byte[] raw = scaled.ToByteArray();
                            Buffer.BlockCopy(raw, 0, bytes, 0, Math.Min(raw.Length, bytes.Length));
                            w.Write((byte)len); w.Write((byte)(d < 0 ? 0 : 1)); w.Write(bytes);
                        }
                        break;
                    case Kind.NVarChar:
                        if (isNull) { w.Write((ushort)0xFFFF); break; }
                        {
                            byte[] s = Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                            w.Write((ushort)s.Length); w.Write(s);
                        }
                        break;
                    case Kind.NVarCharMax:
                        if (isNull) { w.Write(ulong.MaxValue); break; }
                        {
                            byte[] s = Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                            w.Write((ulong)s.Length);
                            if (s.Length > 0) { w.Write((uint)s.Length); w.Write(s); }
                            w.Write(0u);
                        }
                        break;
                }
            }
        }

        static decimal Pow10(int n) { decimal p = 1; for (int i = 0; i < n; i++) p *= 10; return p; }
    }

    /// <summary>Reads the values of an RPC request (TYPE_INFO then value).</summary>
    class RpcReader
    {
        readonly BinaryReader r;
        public RpcReader(byte[] data, int offset)
        {
            r = new BinaryReader(new MemoryStream(data, offset, data.Length - offset), Encoding.Unicode);
        }

        public bool More { get { return r.BaseStream.Position < r.BaseStream.Length; } }
        public byte PeekByte() { long p = r.BaseStream.Position; byte b = r.ReadByte(); r.BaseStream.Position = p; return b; }
        public byte ReadByte() { return r.ReadByte(); }
        public ushort ReadUShort() { return r.ReadUInt16(); }
        public string ReadChars(int n) { return Encoding.Unicode.GetString(r.ReadBytes(n * 2)); }

        /// <summary>Reads a TYPE_INFO and its value; returns the value (DBNull for NULL) and its SQL type name.</summary>
        public object ReadValue(out string type)
        {
            byte t = r.ReadByte();
            switch (t)
            {
                case 0x26: // INTN
                    {
                        r.ReadByte();
                        int len = r.ReadByte();
                        type = len == 8 ? "bigint" : len == 2 ? "smallint" : len == 1 ? "tinyint" : "int";
                        if (len == 0) return DBNull.Value;
                        if (len == 1) return (int)r.ReadByte();
                        if (len == 2) return (int)r.ReadInt16();
                        if (len == 4) return r.ReadInt32();
                        return r.ReadInt64();
                    }
                case 0x30: type = "tinyint"; return (int)r.ReadByte();
                case 0x34: type = "smallint"; return (int)r.ReadInt16();
                case 0x38: type = "int"; return r.ReadInt32();
                case 0x7F: type = "bigint"; return r.ReadInt64();
                case 0x32: type = "bit"; return r.ReadByte() != 0;
                case 0x3E: type = "float"; return r.ReadDouble();
                case 0x3B: type = "real"; return (double)r.ReadSingle();
                case 0x68: // BITN
                    {
                        r.ReadByte(); type = "bit";
                        int len = r.ReadByte();
                        return len == 0 ? (object)DBNull.Value : r.ReadByte() != 0;
                    }
                case 0x6D: // FLTN
                    {
                        r.ReadByte();
                        int len = r.ReadByte();
                        type = "float";
                        if (len == 0) return DBNull.Value;
                        return len == 4 ? (double)r.ReadSingle() : r.ReadDouble();
                    }
                case 0x6A: case 0x6C: // DECIMALN, NUMERICN
                    {
                        r.ReadByte(); r.ReadByte();
                        int scale = r.ReadByte();
                        type = "decimal";
                        int len = r.ReadByte();
                        if (len == 0) return DBNull.Value;
                        bool positive = r.ReadByte() == 1;
                        byte[] mag = r.ReadBytes(len - 1);
                        var bytes = new byte[mag.Length + 1];
                        Buffer.BlockCopy(mag, 0, bytes, 0, mag.Length);
                        decimal d = (decimal)new System.Numerics.BigInteger(bytes);
                        for (int i = 0; i < scale; i++) d /= 10;
                        return positive ? d : -d;
                    }
                case 0x6F: // DATETIMN
                    {
                        r.ReadByte();
                        int len = r.ReadByte();
                        type = "datetime";
                        if (len == 0) return DBNull.Value;
                        if (len == 4) { int days4 = r.ReadUInt16(); int mins = r.ReadUInt16(); return new DateTime(1900, 1, 1).AddDays(days4).AddMinutes(mins); }
                        int days = r.ReadInt32();
                        uint ticks = r.ReadUInt32();
                        return new DateTime(1900, 1, 1).AddDays(days).AddTicks((long)Math.Round(ticks * (double)TimeSpan.TicksPerSecond / 300));
                    }
                case 0x3D: // DATETIME
                    {
                        type = "datetime";
                        int days = r.ReadInt32();
                        uint ticks = r.ReadUInt32();
                        return new DateTime(1900, 1, 1).AddDays(days).AddTicks((long)Math.Round(ticks * (double)TimeSpan.TicksPerSecond / 300));
                    }
                case 0xE7: case 0xEF: case 0xA7: case 0xAF: // NVARCHAR, NCHAR, VARCHAR, CHAR
                    {
                        bool unicode = t == 0xE7 || t == 0xEF;
                        ushort max = r.ReadUInt16();
                        r.ReadBytes(5);
                        type = "nvarchar";
                        byte[] data;
                        if (max == 0xFFFF)
                        {
                            data = ReadPlp();
                            if (data == null) return DBNull.Value;
                        }
                        else
                        {
                            ushort len = r.ReadUInt16();
                            if (len == 0xFFFF) return DBNull.Value;
                            data = r.ReadBytes(len);
                        }
                        return unicode ? Encoding.Unicode.GetString(data) : Encoding.GetEncoding(1252).GetString(data);
                    }
                case 0x63: case 0x23: // NTEXT, TEXT
                    {
                        r.ReadInt32();
                        r.ReadBytes(5);
                        type = "nvarchar";
                        int len = r.ReadInt32();
                        if (len == -1) return DBNull.Value;
                        byte[] data = r.ReadBytes(len);
                        return t == 0x63 ? Encoding.Unicode.GetString(data) : Encoding.GetEncoding(1252).GetString(data);
                    }
                default:
                    throw new NotSupportedException("parameter type 0x" + t.ToString("X2"));
            }
        }

        byte[] ReadPlp()
        {
            ulong total = r.ReadUInt64();
            if (total == ulong.MaxValue) return null;
            var ms = new MemoryStream();
            while (true)
            {
                uint chunk = r.ReadUInt32();
                if (chunk == 0) break;
                ms.Write(r.ReadBytes((int)chunk), 0, (int)chunk);
            }
            return ms.ToArray();
        }
    }
}
