// SQL Server's stand-in (not SQL Server): one client connection. Reads TDS messages (PRELOGIN,
// LOGIN7, SQL batch, RPC, transaction manager, attention) and answers each through Backend.
using System.Numerics;
using System.Text;

namespace SqlServerStandIn;

/// <summary>
/// Handles one client in a strict request and reply loop. Each message is gathered whole from its
/// packets and dispatched by type. Each one is then answered with a single reply built in a fresh
/// TdsWriter and sent in packets of the size agreed at login. The Backend exists only once a login
/// succeeds, and it serves every later request on the connection.
/// </summary>
public sealed class TdsSession : IDisposable
{
    readonly Stream stream;
    readonly int mariaPort;
    int packetSize = 4096;
    Backend backend;

    public TdsSession(Stream stream, int mariaPort)
    {
        this.stream = stream;
        this.mariaPort = mariaPort;
    }

    public void Dispose() => backend?.Dispose();

    public void Run()
    {
        while (true)
        {
            (byte type, byte status, byte[] payload) = ReadMessage();
            // A reset-connection flag only rolls back an open transaction here, whereas SQL Server
            // resets the whole session state before running the request.
            if ((status & 0x18) != 0) backend?.Reset();
            var w = new TdsWriter();
            switch (type)
            {
                case 0x12: PreLogin(w); break;
                case 0x10: Login(payload, w); break;
                case 0x01: backend.Batch(Encoding.Unicode.GetString(payload[SkipHeaders(payload)..]), w); break;
                case 0x03: Rpc(payload, w); break;
                case 0x0E: Transaction(payload, w); break;
                // An attention is only acknowledged here and cancels nothing, since each earlier
                // request has already been answered in full. SQL Server stops the running command.
                case 0x06: w.Done(0xFD, 0x20, null); break;
                default: w.Error(40000, $"Request type 0x{type:X2} is not supported by the stand-in."); w.Done(0xFD, 0x02, null); break;
            }
            w.Send(stream, packetSize);
        }
    }

    (byte, byte, byte[]) ReadMessage()
    {
        var body = new MemoryStream();
        byte type = 0, firstStatus = 0;
        bool first = true;
        while (true)
        {
            byte[] header = ReadExactly(8);
            int length = header[2] << 8 | header[3];
            if (first) { type = header[0]; firstStatus = header[1]; first = false; }
            byte[] data = ReadExactly(length - 8);
            body.Write(data, 0, data.Length);
            if ((header[1] & 0x01) != 0) return (type, firstStatus, body.ToArray());
        }
    }

    byte[] ReadExactly(int n)
    {
        byte[] b = new byte[n];
        stream.ReadExactly(b, 0, n);
        return b;
    }

    static int SkipHeaders(byte[] payload) => BitConverter.ToInt32(payload, 0);

    static void PreLogin(TdsWriter w)
    {
        byte[] options = { 0x00, 0, 26, 0, 6, 0x01, 0, 32, 0, 1, 0x02, 0, 33, 0, 1, 0x03, 0, 34, 0, 4, 0x04, 0, 38, 0, 1, 0xFF };
        w.Bytes(options);
        w.Bytes(new byte[] { 15, 0, 0x07, 0xD0, 0, 0 });
        w.Byte(0x02); // encryption not supported: the login goes in clear
        w.Byte(0x00);
        w.Int(0);
        w.Byte(0x00);
    }

    void Login(byte[] p, TdsWriter w)
    {
        string Field(int at, bool password = false)
        {
            int offset = BitConverter.ToUInt16(p, at), chars = BitConverter.ToUInt16(p, at + 2);
            byte[] b = new byte[chars * 2];
            Array.Copy(p, offset, b, 0, b.Length);
            if (password)
                for (int i = 0; i < b.Length; i++) { int x = b[i] ^ 0xA5; b[i] = (byte)((x << 4 | x >> 4) & 0xFF); }
            return Encoding.Unicode.GetString(b);
        }
        int asked = BitConverter.ToInt32(p, 8);
        string user = Field(40), password = Field(44, true), database = Field(68);
        try
        {
            backend = new Backend(mariaPort, user, password, database);
        }
        catch (Exception e)
        {
            w.Error(18456, $"Login failed for user '{user}'. {e.Message}");
            w.Done(0xFD, 0x02, null);
            return;
        }
        if (asked >= 512 && asked <= 32767) packetSize = asked;
        w.EnvChange(1, backend.Database, "master");
        w.EnvChange(7, new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }, Array.Empty<byte>());
        w.EnvChange(4, packetSize.ToString(), "4096");
        w.LoginAck();
        w.Done(0xFD, 0, null);
    }

    void Transaction(byte[] p, TdsWriter w)
    {
        int pos = SkipHeaders(p);
        int request = BitConverter.ToUInt16(p, pos);
        try
        {
            // Only begin, commit and rollback are served here, and any other request, such as a
            // savepoint, gives an error. A begin ignores the isolation level and transaction name
            // that the request carries, whereas SQL Server applies both.
            switch (request)
            {
                case 5:
                    long id = backend.Begin();
                    w.EnvChange(8, BitConverter.GetBytes(id), Array.Empty<byte>());
                    break;
                case 7:
                    w.EnvChange(9, Array.Empty<byte>(), BitConverter.GetBytes(backend.End(true)));
                    break;
                case 8:
                    w.EnvChange(10, Array.Empty<byte>(), BitConverter.GetBytes(backend.End(false)));
                    break;
                default:
                    throw new NotSupportedException($"Transaction request {request} is not supported by the stand-in.");
            }
            w.Done(0xFD, 0, null);
        }
        catch (Exception e)
        {
            w.Error(Backend.ErrorNumber(e), e.Message);
            w.Done(0xFD, 0x02, null);
        }
    }

    void Rpc(byte[] p, TdsWriter w)
    {
        var r = new RpcReader(p, SkipHeaders(p));
        int nameLength = r.UShort();
        string name = nameLength == 0xFFFF ? ProcId(r.UShort()) : r.Chars(nameLength);
        r.UShort();
        var args = new List<RpcParam>();
        while (r.More && r.Peek() != 0x80 && r.Peek() != 0xFF) args.Add(r.Param());
        if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
            backend.ExecuteSql(Convert.ToString(args[0].Value), args.Skip(2).ToList(), w);
        else
            backend.CallProcedure(name, args, w);
    }

    /// <summary>
    /// Only procedure id 10 is known here, whereas SQL Server accepts the other well-known ids as
    /// well, such as those for sp_prepare and sp_execute.
    /// </summary>
    static string ProcId(int id) => id == 10 ? "sp_executesql"
        : throw new NotSupportedException($"Procedure id {id} is not supported by the stand-in.");
}

public sealed class RpcParam
{
    public string Name;
    public bool Output;
    public object Value;
}

/// <summary>Reads RPC parameters: name, status, TYPE_INFO and value.</summary>
public sealed class RpcReader
{
    readonly byte[] p;
    int pos;

    public RpcReader(byte[] p, int pos) { this.p = p; this.pos = pos; }

    public bool More => pos < p.Length;
    public byte Peek() => p[pos];
    public byte Byte() => p[pos++];
    public int UShort() { int v = BitConverter.ToUInt16(p, pos); pos += 2; return v; }
    int Int() { int v = BitConverter.ToInt32(p, pos); pos += 4; return v; }
    byte[] Take(int n) { byte[] b = new byte[n]; Array.Copy(p, pos, b, 0, n); pos += n; return b; }
    public string Chars(int n) => Encoding.Unicode.GetString(Take(n * 2));

    public RpcParam Param()
    {
        var param = new RpcParam { Name = Chars(Byte()) };
        param.Output = (Byte() & 0x01) != 0;
        param.Value = TypedValue();
        return param;
    }

    object TypedValue()
    {
        byte type = Byte();
        switch (type)
        {
            case 0x26: // INTN
            {
                Byte(); int len = Byte();
                return len switch { 0 => null, 1 => (object)Byte(), 2 => (short)UShort(), 4 => Int(), _ => BitConverter.ToInt64(Take(8)) };
            }
            case 0x68: { Byte(); int len = Byte(); return len == 0 ? null : Byte() != 0; }
            case 0x6D:
            {
                Byte(); int len = Byte();
                return len == 0 ? null : len == 4 ? BitConverter.ToSingle(Take(4)) : BitConverter.ToDouble(Take(8));
            }
            case 0x6E:
            {
                Byte(); int len = Byte();
                if (len == 0) return null;
                if (len == 4) return Int() / 10000m;
                long hi = (uint)Int(), lo = (uint)Int();
                return (hi << 32 | lo) / 10000m;
            }
            case 0x6F:
            {
                Byte(); int len = Byte();
                if (len == 0) return null;
                if (len == 4) return new DateTime(1900, 1, 1).AddDays(UShort()).AddMinutes(UShort());
                int days = Int(); uint ticks = (uint)Int();
                return new DateTime(1900, 1, 1).AddDays(days).AddTicks((long)Math.Round(ticks * (TimeSpan.TicksPerSecond / 300.0)));
            }
            case 0x6A: case 0x6C:
            {
                Byte(); Byte(); int scale = Byte(); int len = Byte();
                if (len == 0) return null;
                bool positive = Byte() == 1;
                var mag = new BigInteger(Take(len - 1), isUnsigned: true);
                decimal d = (decimal)mag / (decimal)Math.Pow(10, scale);
                return positive ? d : -d;
            }
            case 0x24: { Byte(); int len = Byte(); return len == 0 ? null : new Guid(Take(16)); }
            case 0x28: { int len = Byte(); return len == 0 ? null : Date(Take(3)); }
            case 0x2A:
            {
                int scale = Byte(); int len = Byte();
                if (len == 0) return null;
                byte[] t = Take(len - 3); byte[] time = new byte[8]; Array.Copy(t, time, t.Length);
                long units = BitConverter.ToInt64(time);
                return Date(Take(3)).AddTicks(units * (long)Math.Pow(10, 7 - scale));
            }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF:
            {
                int max = UShort(); Take(5);
                byte[] b = max == 0xFFFF ? Plp() : Short();
                if (b == null) return null;
                return type >= 0xE7 ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
            }
            case 0xA5: case 0xAD:
            {
                int max = UShort();
                return max == 0xFFFF ? Plp() : Short();
            }
            case 0x23: case 0x63: case 0x22:
            {
                Int(); if (type != 0x22) Take(5);
                int ptr = Byte();
                if (ptr == 0) return null;
                Take(ptr + 8);
                byte[] b = Take(Int());
                return type == 0x22 ? b : type == 0x63 ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
            }
            default:
                throw new NotSupportedException($"Parameter type 0x{type:X2} is not supported by the stand-in.");
        }
    }

    static DateTime Date(byte[] b) => new DateTime(1, 1, 1).AddDays(b[0] | b[1] << 8 | b[2] << 16);

    byte[] Short()
    {
        int len = UShort();
        return len == 0xFFFF ? null : Take(len);
    }

    byte[] Plp()
    {
        ulong total = BitConverter.ToUInt64(p, pos); pos += 8;
        if (total == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        for (int chunk = Int(); chunk != 0; chunk = Int()) ms.Write(Take(chunk));
        return ms.ToArray();
    }
}
