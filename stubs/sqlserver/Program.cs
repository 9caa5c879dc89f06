// SQL Server's stand-in (not SQL Server): listens on 127.0.0.1, speaks the part of TDS 7.4 that
// the library's SqlClient uses, and hands every request on to MariaDB through MySqlConnector.
// Usage: SqlServerStandIn <tds-port> <mariadb-port>
using System.Net;
using System.Net.Sockets;

namespace SqlServerStandIn;

public static class Program
{
    public static void Main(string[] args)
    {
        int port = args.Length > 0 ? int.Parse(args[0]) : 1433;
        int mariaPort = args.Length > 1 ? int.Parse(args[1]) : 3306;
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in on 127.0.0.1:{port}, MariaDB on 127.0.0.1:{mariaPort}");
        while (true)
        {
            TcpClient client = listener.AcceptTcpClient();
            client.NoDelay = true;
            var session = new TdsSession(client.GetStream(), mariaPort);
            new Thread(() =>
            {
                try { session.Run(); }
                catch (Exception e) when (e is IOException || e is EndOfStreamException || e is ObjectDisposedException) { }
                catch (Exception e) { Console.Error.WriteLine(e); }
                finally { session.Dispose(); client.Dispose(); }
            }) { IsBackground = true }.Start();
        }
    }
}
