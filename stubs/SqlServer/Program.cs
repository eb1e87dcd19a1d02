// Stand-in for SQL Server: a console program that speaks TDS 7.4 (with MARS) on a loopback port and runs the
// project's T-SQL on a SQLite database file.
// Usage: SqlServer --port N [--db file.sqlite] [--schema schema.sql] [--data data.sql] [--verbose]
// A new database file (or, without --db, a fresh temporary one) gets the schema and then the data file.
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;

static class Program
{
    static bool verbose;
    static readonly object logLock = new();

    public static void Log(string s)
    {
        if (verbose) lock (logLock) Console.Error.WriteLine($"[{DateTime.Now:HH:mm:ss.fff}] {s}");
    }

    static int Main(string[] args)
    {
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        int port = 0;
        string db = null, schema = null, data = null;
        for (int i = 0; i < args.Length; i++)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[++i]); break;
                case "--db": db = args[++i]; break;
                case "--schema": schema = args[++i]; break;
                case "--data": data = args[++i]; break;
                case "--verbose": verbose = true; break;
                default: port = 0; i = args.Length; break;
            }
        }
        if (port <= 0)
        {
            Console.Error.WriteLine("usage: SqlServer --port N [--db file.sqlite] [--schema schema.sql] [--data data.sql] [--verbose]");
            return 2;
        }
        if (db == null)
        {
            db = Path.Combine(Path.GetTempPath(), $"sqlserver-standin-{Environment.ProcessId}.sqlite");
            foreach (var sig in new[] { PosixSignal.SIGTERM, PosixSignal.SIGINT })
                PosixSignalRegistration.Create(sig, _ => File.Delete(db));
        }
        if (!File.Exists(db) || new FileInfo(db).Length == 0)
        {
            using var engine = new Engine(db);
            foreach (var file in new[] { schema, data }.Where(f => f != null))
            {
                int failed = engine.Script(File.ReadAllText(file), file);
                Console.Error.WriteLine($"loaded {file}" + (failed > 0 ? $" ({failed} statements failed)" : ""));
            }
        }
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SqlServer stand-in listening on 127.0.0.1:{port}, database {db}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            client.NoDelay = true;
            new Thread(() => new TdsConnection(client, new Engine(db)).Run()) { IsBackground = true }.Start();
        }
    }
}
