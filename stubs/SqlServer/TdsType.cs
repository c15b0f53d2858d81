// Stands in for SQL Server's side of the TDS data types: reads the TYPE_INFO and values of RPC
// parameters a SqlClient sends, and writes the TYPE_INFO and values of result columns and
// output parameters (MS-TDS 2.2.5).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>
    /// Read fills Code, Len and Collation from an incoming TYPE_INFO, and ReadValue, Decode and
    /// WriteValue then use those fields to choose between the fixed, byte-prefixed, ushort-prefixed
    /// and PLP value layouts, while For builds the TYPE_INFO of an outgoing column from its CLR
    /// type.
    /// </summary>
    sealed class TdsType
    {
        public byte Code;
        public int Len;          // fixed length, byte length or (USHORT types) maximum length; 0xFFFF = PLP (max)
        public byte[] Collation;

        // SQL_Latin1_General_CP1_CI_AS
        public static readonly byte[] DefaultCollation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
        static readonly Dictionary<byte, int> Fixed = new Dictionary<byte, int> {
            { 0x1F, 0 }, { 0x30, 1 }, { 0x32, 1 }, { 0x34, 2 }, { 0x38, 4 }, { 0x7F, 8 }, { 0x3A, 4 },
            { 0x3B, 4 }, { 0x3D, 8 }, { 0x3E, 8 } };
        static readonly DateTime Epoch1900 = new DateTime(1900, 1, 1);

        bool UShortLen => Code == 0xA5 || Code == 0xAD || Code == 0xA7 || Code == 0xAF || Code == 0xE7 || Code == 0xEF;
        bool IsText => Code == 0xA7 || Code == 0xAF || Code == 0xE7 || Code == 0xEF;

        public static TdsType Read(BinaryReader r)
        {
            var t = new TdsType { Code = r.ReadByte() };
            if (Fixed.TryGetValue(t.Code, out t.Len)) return t;
            switch (t.Code)
            {
                case 0x26: case 0x68: case 0x6D: case 0x6F:
                    t.Len = r.ReadByte(); break;
                case 0xA5: case 0xAD: t.Len = r.ReadUInt16(); break;
                case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                    t.Len = r.ReadUInt16(); t.Collation = r.ReadBytes(5); break;
                // Any type code outside this switch throws here, whereas SQL Server also accepts
                // parameter types such as decimal, uniqueidentifier and datetime2.
                default: throw new NotSupportedException("TDS type 0x" + t.Code.ToString("X2") + " is not supported");
            }
            return t;
        }

        public void Write(BinaryWriter w)
        {
            w.Write(Code);
            if (Fixed.ContainsKey(Code)) return;
            if (UShortLen) { w.Write((ushort)Len); if (IsText) w.Write(Collation ?? DefaultCollation); return; }
            w.Write((byte)Len);
        }

        public object ReadValue(BinaryReader r)
        {
            int n;
            if (Fixed.ContainsKey(Code)) n = Len;
            else if (UShortLen && Len == 0xFFFF)
            {
                ulong total = r.ReadUInt64();
                if (total == ulong.MaxValue) return DBNull.Value;
                var ms = new MemoryStream();
                for (uint c; (c = r.ReadUInt32()) != 0;) ms.Write(r.ReadBytes((int)c), 0, (int)c);
                return Decode(ms.ToArray());
            }
            else if (UShortLen) { n = r.ReadUInt16(); if (n == 0xFFFF) return DBNull.Value; }
            else { n = r.ReadByte(); if (n == 0) return DBNull.Value; }
            return Code == 0x1F ? (object)DBNull.Value : Decode(r.ReadBytes(n));
        }

        object Decode(byte[] b)
        {
            switch (Code)
            {
                case 0x30: case 0x34: case 0x38: case 0x7F: case 0x26:
                    return b.Length == 1 ? b[0] : b.Length == 2 ? BitConverter.ToInt16(b, 0)
                         : b.Length == 4 ? (object)BitConverter.ToInt32(b, 0) : BitConverter.ToInt64(b, 0);
                case 0x32: case 0x68: return b[0] != 0;
                case 0x3B: case 0x3E: case 0x6D:
                    return b.Length == 4 ? (object)BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
                case 0x3A: case 0x3D: case 0x6F:
                    return b.Length == 4
                        ? Epoch1900.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        : Epoch1900.AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) / 0.3));
                case 0xE7: case 0xEF: return Encoding.Unicode.GetString(b);
                // In this stub, char and varchar bytes are always read as Latin-1 (code page
                // 28591), whatever collation was read with the type, while SQL Server decodes them
                // with the collation's code page, which is 1252 for the default collation.
                case 0xA7: case 0xAF: return Encoding.GetEncoding(28591).GetString(b);
                default: return b;
            }
        }

        // The type a result column of this CLR type is sent as; maxBytes is the longest value's size.
        public static TdsType For(Type t, int maxBytes)
        {
            if (t == typeof(bool)) return new TdsType { Code = 0x68, Len = 1 };
            if (t == typeof(byte) || t == typeof(sbyte) || t == typeof(short) || t == typeof(ushort) || t == typeof(int))
                return new TdsType { Code = 0x26, Len = 4 };
            if (t == typeof(uint) || t == typeof(long) || t == typeof(ulong)) return new TdsType { Code = 0x26, Len = 8 };
            if (t == typeof(float) || t == typeof(double) || t == typeof(decimal)) return new TdsType { Code = 0x6D, Len = 8 };
            if (t == typeof(DateTime)) return new TdsType { Code = 0x6F, Len = 8 };
            return new TdsType { Code = t == typeof(byte[]) ? (byte)0xA5 : (byte)0xE7, Len = maxBytes > 8000 ? 0xFFFF : 8000 };
        }

        public static byte[] TextBytes(object v) =>
            v is byte[] b ? b : Encoding.Unicode.GetBytes(v is DateTime d ? d.ToString("yyyy-MM-dd HH:mm:ss.fff") : Convert.ToString(v, CultureInfo.InvariantCulture));

        public void WriteValue(BinaryWriter w, object v)
        {
            bool isNull = v == null || v is DBNull;
            if (UShortLen && Len == 0xFFFF)
            {
                if (isNull) { w.Write(ulong.MaxValue); return; }
                var p = TextBytes(v);
                w.Write((ulong)p.Length);
                if (p.Length > 0) { w.Write((uint)p.Length); w.Write(p); }
                w.Write(0u);
                return;
            }
            if (UShortLen)
            {
                if (isNull) { w.Write((ushort)0xFFFF); return; }
                var p = Code == 0xA7 || Code == 0xAF ? Encoding.GetEncoding(28591).GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture)) : TextBytes(v);
                w.Write((ushort)p.Length); w.Write(p);
                return;
            }
            if (isNull) { w.Write((byte)0); return; }
            var ms = new MemoryStream();
            var o = new BinaryWriter(ms);
            switch (Code)
            {
                case 0x26:
                    if (Len == 1) o.Write(Convert.ToByte(v)); else if (Len == 2) o.Write(Convert.ToInt16(v));
                    else if (Len == 4) o.Write(Convert.ToInt32(v)); else o.Write(Convert.ToInt64(v));
                    break;
                case 0x68: o.Write(Convert.ToBoolean(v)); break;
                case 0x6D: if (Len == 4) o.Write(Convert.ToSingle(v)); else o.Write(Convert.ToDouble(v)); break;
                case 0x6F:
                    var d = Convert.ToDateTime(v);
                    o.Write((d.Date - Epoch1900).Days);
                    o.Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3));
                    break;
                default: throw new NotSupportedException("Returning TDS type 0x" + Code.ToString("X2") + " is not supported");
            }
            w.Write((byte)ms.Length); w.Write(ms.ToArray());
        }
    }
}
