// Stand-in for Microsoft SQL Server, written for this project's tests and start (not the real product).
//
// SqlServerStandIn: a small TDS 7.4 server on 127.0.0.1 for the project's tests and for starting the
// maintenance tool without a real SQL Server. It serves only the statement forms this project sends.
//
// Start:
//   dotnet run --project stubs/SqlServer -- --port 14333 --data /tmp/sqldata --sa-password 'Secret#1'
// Connect (Mono's System.Data.SqlClient, no TLS):
//   Data Source=127.0.0.1,14333;User ID=sa;Password=Secret#1;Initial Catalog=master;Pooling=false;Encrypt=false
//
// State lives in the data folder (give it a lower-case path: clients lower-case file names they got back):
//   catalog.json            databases (id, state, options, file names) and SQL logins
//   <db>.mdf                a SQLite database holding the database's tables and its users (__principals)
//   <db>_log.ldf            a plain companion file
//   drive_c/...             where client paths such as C:\data\x.mdf land
// User tables are handed to SQLite after a light rewrite of T-SQL spellings (TOP, IDENTITY, N'..', ...);
// catalog views (sys.databases, sys.sysdatabases, sys.database_principals, sys.sysprocesses,
// INFORMATION_SCHEMA.TABLES) are filled from the live state into in-memory SQLite schemas before a query.
using System.Net;
using System.Net.Sockets;

namespace SqlServerStandIn;

static class Program
{
    static int Main(string[] args)
    {
        int port = 14333; string data = "./sqlserver-data", sa = null;
        for (int i = 0; i + 1 < args.Length; i += 2)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[i + 1]); break;
                case "--data": data = args[i + 1]; break;
                case "--sa-password": sa = args[i + 1]; break;
                default: Console.Error.WriteLine($"unknown option {args[i]}"); return 2;
            }
        }
        if (sa == null) { Console.Error.WriteLine("usage: SqlServerStandIn --port N --data <folder> --sa-password <password>"); return 2; }
        var srv = new Server { Cat = new Catalog(data, sa) };
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, data folder {srv.Cat.DataDir}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            client.NoDelay = true;
            new Thread(() => new Session(srv, client).Run()) { IsBackground = true }.Start();
        }
    }
}

/// <summary>Shared state: the catalog and the live sessions. Lock this object to change either.</summary>
class Server
{
    public Catalog Cat;
    public List<Session> Sessions = new();
    int nextSpid = 51;
    public int NewSpid() { lock (this) return nextSpid++; }
    /// <summary>The sessions whose client has not closed its connection, even if their loop has not seen it yet.</summary>
    public IEnumerable<Session> Live => Sessions.Where(s => s.Alive);
    public IEnumerable<Session> Using(string db, Session except) =>
        Live.Where(s => s != except && string.Equals(s.Db, db, StringComparison.OrdinalIgnoreCase));
}
