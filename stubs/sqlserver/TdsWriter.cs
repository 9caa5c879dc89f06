// SQL Server's stand-in (not SQL Server): writes TDS tokens (metadata, rows, return values,
// errors, DONE) into one reply, then sends it as type 0x04 packets of the negotiated size.
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// Gathers one whole reply in memory from token writes in the order they are called. Send then
/// splits that reply into packets and marks only the last one as the end of the message.
/// </summary>
public sealed class TdsWriter
{
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    readonly MemoryStream buf = new MemoryStream();

    public void Byte(byte b) => buf.WriteByte(b);
    public void Bytes(byte[] b) => buf.Write(b, 0, b.Length);
    public void UShort(int v) { Byte((byte)v); Byte((byte)(v >> 8)); }
    public void Int(int v) => Bytes(BitConverter.GetBytes(v));
    public void Long(long v) => Bytes(BitConverter.GetBytes(v));
    public void BVarChar(string s) { Byte((byte)s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { UShort(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }

    public void EnvChange(byte type, byte[] newValue, byte[] oldValue)
    {
        Byte(0xE3);
        UShort(3 + newValue.Length + oldValue.Length);
        Byte(type);
        Byte((byte)newValue.Length); Bytes(newValue);
        Byte((byte)oldValue.Length); Bytes(oldValue);
    }

    public void EnvChange(byte type, string newValue, string oldValue)
    {
        Byte(0xE3);
        UShort(3 + 2 * (newValue.Length + oldValue.Length));
        Byte(type);
        BVarChar(newValue);
        BVarChar(oldValue);
    }

    public void LoginAck()
    {
        const string name = "SQL Server stand-in";
        Byte(0xAD);
        UShort(1 + 4 + 1 + 2 * name.Length + 4);
        Byte(1);
        Bytes(new byte[] { 0x74, 0x00, 0x00, 0x04 });
        BVarChar(name);
        Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
    }

    public void Collation5() => Bytes(Collation);

    public void Done(byte token, int status, long? rowCount)
    {
        Byte(token);
        UShort(status | (rowCount.HasValue ? 0x10 : 0));
        UShort(0xC1);
        Long(rowCount ?? 0);
    }

    public void Error(int number, string message, string proc = "")
    {
        var body = new TdsWriter();
        body.Int(number);
        body.Byte(1);
        body.Byte(16);
        body.UsVarChar(message);
        body.BVarChar("standin");
        body.BVarChar(proc);
        body.Int(1);
        byte[] b = body.ToArray();
        Byte(0xAA);
        UShort(b.Length);
        Bytes(b);
    }

    /// <summary>TYPE_INFO for a column or return value that carries values of this CLR type.</summary>
    public void TypeInfo(SqlKind kind, int scale)
    {
        switch (kind)
        {
            case SqlKind.Int: Byte(0x26); Byte(4); break;
            case SqlKind.BigInt: Byte(0x26); Byte(8); break;
            case SqlKind.Bit: Byte(0x68); Byte(1); break;
            case SqlKind.Float: Byte(0x6D); Byte(8); break;
            case SqlKind.DateTime: Byte(0x6F); Byte(8); break;
            case SqlKind.Decimal: Byte(0x6A); Byte(17); Byte(38); Byte((byte)scale); break;
            case SqlKind.Binary: Byte(0xA5); UShort(0xFFFF); break;
            default: Byte(0xE7); UShort(0xFFFF); Collation5(); break;
        }
    }

    public void Value(SqlKind kind, int scale, object v)
    {
        bool isNull = v == null || v is DBNull;
        switch (kind)
        {
            case SqlKind.Int:
                if (isNull) Byte(0); else { Byte(4); Int(Convert.ToInt32(v)); }
                break;
            case SqlKind.BigInt:
                if (isNull) Byte(0); else { Byte(8); Long(Convert.ToInt64(v)); }
                break;
            case SqlKind.Bit:
                if (isNull) Byte(0); else { Byte(1); Byte(Convert.ToBoolean(v) ? (byte)1 : (byte)0); }
                break;
            case SqlKind.Float:
                if (isNull) Byte(0); else { Byte(8); Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); }
                break;
            case SqlKind.DateTime:
                if (isNull) { Byte(0); break; }
                DateTime d = Convert.ToDateTime(v);
                TimeSpan since = d - new DateTime(1900, 1, 1);
                Byte(8);
                Int((int)Math.Floor(since.TotalDays));
                Int((int)Math.Round((d - d.Date).Ticks / (TimeSpan.TicksPerSecond / 300.0)));
                break;
            case SqlKind.Decimal:
                if (isNull) { Byte(0); break; }
                Byte(17);
                decimal m = Math.Round(Convert.ToDecimal(v), scale);
                Byte(m < 0 ? (byte)0 : (byte)1);
                int[] bits = decimal.GetBits(m);
                var scaled = new BigInteger((uint)bits[0]) | new BigInteger((uint)bits[1]) << 32 | new BigInteger((uint)bits[2]) << 64;
                scaled *= BigInteger.Pow(10, scale - ((bits[3] >> 16) & 0xFF));
                byte[] mag = new byte[16];
                byte[] raw = scaled.ToByteArray();
                Array.Copy(raw, mag, Math.Min(raw.Length, 16));
                Bytes(mag);
                break;
            case SqlKind.Binary:
                Plp(isNull ? null : (byte[])v);
                break;
            default:
                Plp(isNull ? null : Encoding.Unicode.GetBytes(Text(v)));
                break;
        }
    }

    static string Text(object v) => v switch
    {
        DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff"),
        IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture),
        _ => v.ToString(),
    };

    void Plp(byte[] data)
    {
        if (data == null) { Long(-1); return; }
        Long(data.Length);
        if (data.Length > 0) { Int(data.Length); Bytes(data); }
        Int(0);
    }

    public byte[] ToArray() => buf.ToArray();

    public void Send(Stream stream, int packetSize)
    {
        byte[] data = ToArray();
        int max = packetSize - 8, offset = 0;
        byte id = 1;
        do
        {
            int len = Math.Min(max, data.Length - offset);
            bool last = offset + len >= data.Length;
            byte[] packet = new byte[len + 8];
            packet[0] = 0x04;
            packet[1] = (byte)(last ? 1 : 0);
            packet[2] = (byte)((len + 8) >> 8);
            packet[3] = (byte)(len + 8);
            packet[6] = id++;
            Array.Copy(data, offset, packet, 8, len);
            stream.Write(packet, 0, packet.Length);
            offset += len;
        } while (offset < data.Length);
        stream.Flush();
    }
}

public enum SqlKind { Int, BigInt, Bit, Float, DateTime, Decimal, Binary, Text }
