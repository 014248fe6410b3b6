// Stand-in for Microsoft SQL Server, written for this project's tests and start (not the real product).
// One client connection: pre-login, login, and the dispatch of SQL batches, RPCs and transaction requests.
using System.Net.Sockets;
using System.Text;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

partial class Session
{
    readonly Server srv; readonly TcpClient tcp; Stream stream;
    public int Spid; public string Login = ""; public string Db; public string Host = "", App = "";
    public DateTime LoginTime = DateTime.Now, LastBatch = DateTime.Now;
    public bool InTx;
    SqliteConnection conn; bool parseOnly; int packetSize = 4096; long txId;
    byte doneTok = Tds.TokDone; TdsWriter w;
    Catalog Cat => srv.Cat;

    public Session(Server s, TcpClient c) { srv = s; tcp = c; }
    /// <summary>False once the client has closed: the socket reads as ready with nothing to read.</summary>
    public bool Alive
    {
        get { try { return !(tcp.Client.Poll(0, SelectMode.SelectRead) && tcp.Client.Available == 0); } catch { return false; } }
    }

    public void Run()
    {
        bool loggedIn = false;
        try
        {
            stream = tcp.GetStream();
            while (true)
            {
                var m = Tds.Read(stream);
                if (m == null) break;
                var (type, data) = m.Value;
                w = new TdsWriter();
                if (type == Tds.PreLogin && !loggedIn) { Tds.Send(stream, Tds.Reply, PreLoginReply(), packetSize); continue; }
                if (type == Tds.Login7 && !loggedIn)
                {
                    loggedIn = DoLogin(data);
                    Tds.Send(stream, Tds.Reply, w.Ms.ToArray(), 4096);
                    if (!loggedIn) break;
                    continue;
                }
                if (!loggedIn) break;
                LastBatch = DateTime.Now;
                switch (type)
                {
                    case Tds.Batch:
                        {
                            var r = new TdsReader(data); r.SkipAllHeaders();
                            doneTok = Tds.TokDone;
                            RunBatch(Encoding.Unicode.GetString(data, r.Pos, data.Length - r.Pos), new());
                            break;
                        }
                    case Tds.Rpc: DoRpc(data); break;
                    case Tds.TxMgr: DoTxMgr(data); break;
                    case Tds.Attention: w.Done(Tds.TokDone, Tds.DoneAttn, 0, 0); break;
                    default: w.Message(4002, "The incoming tabular data stream (TDS) protocol stream is incorrect.", 16); break;
                }
                w.EndResponse();
                Tds.Send(stream, Tds.Reply, w.Ms.ToArray(), packetSize);
            }
        }
        catch (Exception e) when (e is IOException || e is SocketException || e is ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine($"spid {Spid}: {e}"); }
        finally
        {
            lock (srv) srv.Sessions.Remove(this);
            try { if (InTx) Raw("ROLLBACK"); } catch { }
            conn?.Dispose();
            tcp.Close();
        }
    }

    static byte[] PreLoginReply()
    {
        // Encryption is reported as not supported, so no TLS is ever negotiated, unlike a real
        // server, which can encrypt the connection.
        var opts = new (byte, byte[])[] { (0, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, Array.Empty<byte>()), (4, new byte[] { 0 }) };
        var head = new List<byte>(); var body = new List<byte>(); int off = opts.Length * 5 + 1;
        foreach (var (t, v) in opts)
        {
            head.AddRange(new[] { t, (byte)(off >> 8), (byte)off, (byte)(v.Length >> 8), (byte)v.Length });
            body.AddRange(v); off += v.Length;
        }
        head.Add(0xFF); head.AddRange(body);
        return head.ToArray();
    }

    bool DoLogin(byte[] d)
    {
        int U(int at) => d[at] | (d[at + 1] << 8);
        string Str(int at) => Encoding.Unicode.GetString(d, U(at), U(at + 2) * 2);
        int pkt = BitConverter.ToInt32(d, 8);
        // Integrated (Windows) authentication is always refused, and only SQL logins checked
        // against the catalog can sign in. The real server accepts both.
        bool integrated = (d[25] & 0x80) != 0 || U(80) > 0;
        Host = Str(36); string user = Str(40); App = Str(48); string db = Str(68);
        var pw = new byte[U(46) * 2];
        for (int i = 0; i < pw.Length; i++) { int b = d[U(44) + i] ^ 0xA5; pw[i] = (byte)(((b << 4) | (b >> 4)) & 0xFF); }
        string pwd = Encoding.Unicode.GetString(pw);
        bool ok;
        lock (srv) ok = !integrated && Cat.CheckPassword(user, pwd);
        if (!ok)
        {
            w.Message(18456, $"Login failed for user '{(integrated ? "" : user)}'.", 14);
            w.Done(Tds.TokDone, Tds.DoneError, 0, 0);
            return false;
        }
        Login = string.Equals(user, "sa", StringComparison.OrdinalIgnoreCase) ? "sa" : Cat.FindLogin(user).Name;
        if (db == "") lock (srv) db = Cat.FindLogin(user)?.DefaultDb ?? "master";
        Spid = srv.NewSpid();
        try { SwitchDb(db, ""); }
        catch (SqlErr e)
        {
            w = new TdsWriter();
            w.Message(e.Number, e.Message, 11);
            w.Message(4060, $"Cannot open database \"{db}\" requested by the login. The login failed.", 11);
            w.Message(18456, $"Login failed for user '{user}'.", 14);
            w.Done(Tds.TokDone, Tds.DoneError, 0, 0);
            return false;
        }
        w.EnvChangeBytes(7, Tds.Collation, Array.Empty<byte>());
        w.EnvChange(2, "us_english", "");
        w.Info(5703, "Changed language setting to us_english.");
        var ack = new TdsWriter();
        ack.B(1); ack.Bytes(new byte[] { 0x74, 0, 0, 4 }); ack.BVar("Microsoft SQL Server"); ack.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
        w.B(0xAD); w.U16((int)ack.Ms.Length); w.Bytes(ack.Ms.ToArray());
        packetSize = pkt >= 512 && pkt <= 32767 ? pkt : 4096;
        w.EnvChange(4, packetSize.ToString(), "4096");
        w.Done(Tds.TokDone, 0, 0, 0);
        return true;
    }

    void DoRpc(byte[] data)
    {
        var r = new TdsReader(data); r.SkipAllHeaders();
        int nameLen = r.U16();
        // Of the well-known procedure IDs, only 10 (sp_executesql) is recognised here, whereas the
        // real server also serves the cursor and prepare procedures by ID.
        string proc = nameLen == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "?") : r.Chars(nameLen);
        r.U16();
        var ps = new List<(string, object)>();
        doneTok = Tds.TokDoneInProc;
        try
        {
            while (!r.End && r.B() is byte b && (b == 0x80 || b == 0xFF) == false) { r.Pos--; ps.Add(r.Param()); }
            if (ps.Count > 2100)
                throw new SqlErr(8003, "The incoming request has too many parameters. The server supports a maximum of 2100 parameters. Reduce the number of parameters and resend the request.");
            CallProc(proc, ps);
        }
        catch (Exception e)
        {
            var x = e as SqlErr ?? MapError(e, "", new());
            w.Message(x.Number, x.Message, x.Class); w.Done(doneTok, Tds.DoneError | Tds.DoneMore, 0, 0);
        }
        w.ReturnStatus(0);
        w.Done(Tds.TokDoneProc, 0, 0, 0);
    }

    void DoTxMgr(byte[] data)
    {
        var r = new TdsReader(data); r.SkipAllHeaders();
        int req = r.U16();
        try
        {
            // Only begin, commit and rollback requests are served. Save points and promotion,
            // which the real server accepts, fail here.
            if (req == 5) BeginTx();
            else if (req == 7) EndTx(true);
            else if (req == 8) EndTx(false);
            else throw new SqlErr(8525, "Distributed transactions are not served by this stand-in.");
        }
        catch (SqlErr e) { w.Message(e.Number, e.Message, e.Class); w.Done(Tds.TokDone, Tds.DoneError, 0, 0); return; }
        catch (Exception e) { var x = MapError(e, "", new()); w.Message(x.Number, x.Message, x.Class); w.Done(Tds.TokDone, Tds.DoneError, 0, 0); return; }
        w.Done(Tds.TokDone, 0, 0, 0);
    }

    void BeginTx()
    {
        if (InTx) throw new SqlErr(8525, "A transaction is already open on this session (nested transactions are not served by this stand-in).");
        CheckCurrentDb();
        Raw("BEGIN");
        InTx = true; txId = (Spid << 20) + (++txCounter);
        w.EnvChangeBytes(8, BitConverter.GetBytes(txId), Array.Empty<byte>());
    }
    static long txCounter;

    void EndTx(bool commit)
    {
        if (!InTx) throw new SqlErr(commit ? 3902 : 3903, commit
            ? "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION."
            : "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        InTx = false;
        try { Raw(commit ? "COMMIT" : "ROLLBACK"); }
        catch (SqliteException) when (!commit) { }
        w.EnvChangeBytes(commit ? (byte)9 : (byte)10, Array.Empty<byte>(), BitConverter.GetBytes(txId));
    }

    void Raw(string sql)
    {
        using var c = conn.CreateCommand(); c.CommandText = sql; c.ExecuteNonQuery();
    }
}
