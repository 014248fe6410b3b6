// Stand-in for Microsoft SQL Server, written for this project's tests and start (not the real product).
// Maintenance statements and system procedures: databases, backup and restore, DBCC, logins and users.
using System.Globalization;
using System.Text.Json;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

class BackupHeader
{
    public string Database { get; set; }
    public string DataLogical { get; set; }
    public string LogLogical { get; set; }
    public string Mdf { get; set; }
    public string Ldf { get; set; }
    public DateTime Date { get; set; }
}

partial class Session
{
    const string BackupMagic = "SQLSTANDIN-BACKUP-1";

    DbEntry Need(string name) =>
        Cat.Find(name) ?? throw new SqlErr(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");

    static SqlErr NoFile(string p) =>
        new(5120, $"Unable to open the physical file \"{p}\". Operating system error 2: \"2(The system cannot find the file specified.)\".");

    static string Mb(long bytes) => (bytes / 1048576.0).ToString("0.00", CultureInfo.InvariantCulture) + " MB";
    static long Size(string path) => File.Exists(path) ? new FileInfo(path).Length : 0;

    /// <summary>Closes the other sessions using a database (WITH ROLLBACK IMMEDIATE) and waits until they are gone.</summary>
    void KickOthers(string db)
    {
        List<Session> others;
        lock (srv) others = srv.Using(db, this).ToList();
        // Sessions are not rolled back one by one as the real server does for ROLLBACK IMMEDIATE.
        // Their sockets are closed, and the loop below waits at most 100 × 20 ms, about two
        // seconds, for them to drop out.
        foreach (var s in others) try { s.tcp.Close(); } catch { }
        for (int i = 0; i < 100; i++) { lock (srv) if (!srv.Using(db, this).Any()) return; Thread.Sleep(20); }
    }

    // ---------------------------------------------------------------- CREATE / DROP / ALTER DATABASE

    void CreateDb(string name, string rest, Dictionary<string, object> p)
    {
        if (InTx) throw new SqlErr(226, "CREATE DATABASE statement not allowed within multi-statement transaction.");
        // Only FILENAME values are read. The SIZE, MAXSIZE, FILEGROWTH and NAME clauses that the
        // real CREATE DATABASE honours are ignored, and logical names always come from the
        // database name.
        var files = Regex.Matches(rest, $@"FILENAME\s*=\s*{V}", RO).Select(m => Val(m.Groups[1].Value, p)).ToList();
        lock (srv)
        {
            if (Cat.Find(name) != null) throw new SqlErr(1801, $"Database '{name}' already exists. Choose a different database name.");
            var d = new DbEntry
            {
                Name = name, Id = Cat.NextId(), DataLogical = name, LogLogical = name + "_log",
                Mdf = files.Count > 0 ? files[0] : Cat.DefaultPath(name + ".mdf"),
                Ldf = files.Count > 1 ? files[1] : Cat.DefaultPath(name + "_log.ldf")
            };
            foreach (var f in new[] { d.Mdf, d.Ldf })
                if (File.Exists(Cat.Local(f)))
                    throw new SqlErr(5170, $"Cannot create file '{f}' because it already exists. Change the file path or the file name, and retry the operation.");
            Cat.EnsureFiles(d);
            Cat.C.Databases.Add(d); Cat.Save();
        }
    }

    void DropDb(string name, bool ifExists)
    {
        if (InTx) throw new SqlErr(574, "DROP DATABASE statement cannot be used inside a user transaction.");
        lock (srv)
        {
            var d = Cat.Find(name);
            if (d == null) { if (ifExists) return; throw new SqlErr(3701, $"Cannot drop the database '{name}', because it does not exist or you do not have permission."); }
            if (d.Id <= 4) throw new SqlErr(3708, $"Cannot drop the database '{d.Name}' because it is a system database.");
            if (srv.Using(d.Name, null).Any()) throw new SqlErr(3702, $"Cannot drop database \"{d.Name}\" because it is currently in use.");
            Cat.C.Databases.Remove(d); Cat.Save();
            SqliteConnection.ClearAllPools();
            File.Delete(Cat.Local(d.Mdf)); File.Delete(Cat.Local(d.Ldf));
        }
    }

    void AlterDb(string name, string option, bool rollbackImmediate)
    {
        var o = Regex.Replace(option.Trim().ToUpperInvariant(), @"\s+", " ").Replace(" = ", " ").Replace("=", " ");
        // Only these option spellings are accepted. The many other ALTER DATABASE options the real
        // server takes end in error 102 here.
        var known = new[] { "ONLINE", "OFFLINE", "EMERGENCY", "SINGLE_USER", "MULTI_USER", "RESTRICTED_USER", "READ_ONLY", "READ_WRITE",
            "AUTO_SHRINK ON", "AUTO_SHRINK OFF", "RECOVERY FULL", "RECOVERY BULK_LOGGED", "RECOVERY SIMPLE" };
        if (!known.Contains(o))
        {
            var bad = o.Split(' ').Length > 1 && (o.StartsWith("AUTO_SHRINK ") || o.StartsWith("RECOVERY ")) ? option.Trim().Split(' ', '=').Last(x => x != "") : option.Trim().Split(' ')[0];
            throw new SqlErr(102, $"Incorrect syntax near '{bad}'.", 15);
        }
        if (InTx) throw new SqlErr(226, "ALTER DATABASE statement not allowed within multi-statement transaction.");
        bool exclusive = o is "OFFLINE" or "SINGLE_USER" or "READ_ONLY" or "READ_WRITE" or "EMERGENCY";
        string dbName;
        lock (srv) dbName = Need(name).Name;
        if (exclusive && rollbackImmediate) KickOthers(dbName);
        lock (srv)
        {
            var d = Need(name);
            if (exclusive && srv.Using(d.Name, this).Any())
            {
                if (d.UserAccess == 1) throw new SqlErr(5064, $"Changes to the state or options of database '{d.Name}' cannot be made at this time. The database is in single-user mode, and a user is currently connected to it.");
                throw new SqlErr(5061, $"ALTER DATABASE failed because a lock could not be placed on database '{d.Name}'. Try again later.");
            }
            switch (o)
            {
                case "ONLINE": d.State = 0; break;
                case "OFFLINE": d.State = 6; break;
                case "EMERGENCY": d.State = 5; break;
                case "SINGLE_USER": d.UserAccess = 1; break;
                case "MULTI_USER": d.UserAccess = 0; break;
                case "RESTRICTED_USER": d.UserAccess = 2; break;
                case "READ_ONLY": d.ReadOnly = true; break;
                case "READ_WRITE": d.ReadOnly = false; break;
                case "AUTO_SHRINK ON": d.AutoShrink = true; break;
                case "AUTO_SHRINK OFF": d.AutoShrink = false; break;
                default: d.Recovery = o.EndsWith("FULL") ? 1 : o.EndsWith("BULK_LOGGED") ? 2 : 3; break;
            }
            Cat.Save();
        }
    }

    // ---------------------------------------------------------------- BACKUP / RESTORE

    void Backup(string name, string disk)
    {
        DbEntry d;
        lock (srv) d = Need(name);
        if (d.State == 6) throw new SqlErr(942, $"Database '{d.Name}' cannot be opened because it is offline.");
        var target = Cat.Local(disk ?? "");
        if (!Directory.Exists(Path.GetDirectoryName(target)))
            throw new SqlErr(3201, $"Cannot open backup device '{disk}'. Operating system error 3(The system cannot find the path specified.).");
        var tmp = Path.Combine(Path.GetTempPath(), $"sqlstandin-{Guid.NewGuid():N}.db");
        try
        {
            using (var c = Catalog.Open(Cat.Local(d.Mdf)))
            using (var cmd = c.CreateCommand()) { cmd.CommandText = "VACUUM INTO @f"; cmd.Parameters.AddWithValue("@f", tmp); cmd.ExecuteNonQuery(); }
            Catalog.WriteOptions(tmp, d);
            var mdf = File.ReadAllBytes(tmp);
            var ldfPath = Cat.Local(d.Ldf);
            var ldf = File.Exists(ldfPath) ? File.ReadAllBytes(ldfPath) : Array.Empty<byte>();
            var h = new BackupHeader { Database = d.Name, DataLogical = d.DataLogical, LogLogical = d.LogLogical, Mdf = d.Mdf, Ldf = d.Ldf, Date = DateTime.Now };
            using (var bw = new BinaryWriter(File.Create(target)))
            {
                bw.Write(BackupMagic); bw.Write(JsonSerializer.Serialize(h));
                bw.Write((long)mdf.Length); bw.Write(mdf); bw.Write((long)ldf.Length); bw.Write(ldf);
            }
            int pages = mdf.Length / 8192 + 1;
            w.Info(4035, $"Processed {pages} pages for database '{d.Name}', file '{d.DataLogical}' on file 1.");
            // The elapsed time is a fixed 0.010 seconds, and the page count is the file length
            // over 8 KB plus one, not a measured value as on the real server.
            w.Info(3014, $"BACKUP DATABASE successfully processed {pages} pages in 0.010 seconds ({mdf.Length / 10485.76:0.000} MB/sec).");
        }
        finally { File.Delete(tmp); }
    }

    (BackupHeader h, byte[] mdf, byte[] ldf) ReadBackup(string disk)
    {
        var path = Cat.Local(disk ?? "");
        if (!File.Exists(path)) throw new SqlErr(3201, $"Cannot open backup device '{disk}'. Operating system error 2(The system cannot find the file specified.).");
        try
        {
            using var br = new BinaryReader(File.OpenRead(path));
            if (br.ReadString() != BackupMagic) throw new InvalidDataException();
            var h = JsonSerializer.Deserialize<BackupHeader>(br.ReadString());
            var mdf = br.ReadBytes((int)br.ReadInt64()); var ldf = br.ReadBytes((int)br.ReadInt64());
            return (h, mdf, ldf);
        }
        catch (Exception e) when (e is not SqlErr)
        {
            throw new SqlErr(3241, $"The media family on device '{disk}' is incorrectly formed. SQL Server cannot process this media family.");
        }
    }

    void FileList(string disk)
    {
        var (h, mdf, ldf) = ReadBackup(disk);
        // The real RESTORE FILELISTONLY returns many more columns, such as LSNs and file GUIDs.
        // Only these seven are produced here, with fixed MaxSize values.
        var cols = new List<Col> { new("LogicalName", Kind.NVarChar), new("PhysicalName", Kind.NVarChar), new("Type", Kind.NVarChar),
            new("FileGroupName", Kind.NVarChar), new("Size", Kind.Decimal), new("MaxSize", Kind.Decimal), new("FileId", Kind.Int8) };
        EmitTable(cols, new List<object[]> {
            new object[] { h.DataLogical, h.Mdf, "D", "PRIMARY", (decimal)mdf.Length, 35184372080640m, 1L },
            new object[] { h.LogLogical, h.Ldf, "L", null, (decimal)ldf.Length, 2199023255552m, 2L } });
    }

    void Restore(string name, string disk, string with, Dictionary<string, object> p)
    {
        if (InTx) throw new SqlErr(3021, "Cannot perform a backup or restore operation within a transaction.");
        var (h, mdf, ldf) = ReadBackup(disk);
        string mdfTo = h.Mdf, ldfTo = h.Ldf;
        foreach (Match m in Regex.Matches(with ?? "", $@"\bMOVE\s+{V}\s+TO\s+{V}", RO))
        {
            var logical = Val(m.Groups[1].Value, p); var to = Val(m.Groups[2].Value, p);
            if (string.Equals(logical, h.DataLogical, StringComparison.OrdinalIgnoreCase)) mdfTo = to;
            else if (string.Equals(logical, h.LogLogical, StringComparison.OrdinalIgnoreCase)) ldfTo = to;
            else throw new SqlErr(3234, $"Logical file '{logical}' is not part of database '{name}'. Use RESTORE FILELISTONLY to list the logical file names.");
        }
        var bare = Regex.Replace(with ?? "", @"N?'(?:[^']|'')*'|\[[^\]]*\]", "");
        // WITH options other than MOVE, REPLACE and NORECOVERY, such as STATS, FILE or STOPAT, are
        // ignored here.
        bool replace = Regex.IsMatch(bare, @"\bREPLACE\b", RO), norecovery = Regex.IsMatch(bare, @"\bNORECOVERY\b", RO);
        lock (srv)
        {
            var d = Cat.Find(name);
            // The real server raises 3159 only for databases in the full or bulk-logged recovery
            // model. This refuses any existing database without REPLACE, whatever its Recovery
            // value.
            if (d != null && !replace)
                throw new SqlErr(3159, $"The tail of the log for the database \"{d.Name}\" has not been backed up. Use BACKUP LOG WITH NORECOVERY to backup the log if it contains work you do not want to lose. Use the WITH REPLACE or WITH STOPAT clause of the RESTORE statement to just overwrite the contents of the log.");
            if (d != null && d.Id <= 4) throw new SqlErr(3108, "To restore the master database, the server must be running in single-user mode.");
            if (d != null && srv.Using(d.Name, null).Any()) throw new SqlErr(3101, "Exclusive access could not be obtained because the database is in use.");
            string mdfLocal = Cat.Local(mdfTo), ldfLocal = Cat.Local(ldfTo);
            foreach (var o in Cat.C.Databases.Where(x => x != d))
                foreach (var f in new[] { mdfTo, ldfTo })
                    if (Cat.Local(f) == Cat.Local(o.Mdf) || Cat.Local(f) == Cat.Local(o.Ldf))
                        throw new SqlErr(1834, $"The file '{f}' cannot be overwritten.  It is being used by database '{o.Name}'.");
            Directory.CreateDirectory(Path.GetDirectoryName(mdfLocal)); Directory.CreateDirectory(Path.GetDirectoryName(ldfLocal));
            if (d != null)
            {
                if (Cat.Local(d.Mdf) != mdfLocal) File.Delete(Cat.Local(d.Mdf));
                if (Cat.Local(d.Ldf) != ldfLocal) File.Delete(Cat.Local(d.Ldf));
            }
            else { d = new DbEntry { Name = name, Id = Cat.NextId() }; Cat.C.Databases.Add(d); }
            File.WriteAllBytes(mdfLocal, mdf); File.WriteAllBytes(ldfLocal, ldf);
            d.Mdf = mdfTo; d.Ldf = ldfTo; d.DataLogical = h.DataLogical; d.LogLogical = h.LogLogical;
            d.Recovery = 1; d.AutoShrink = d.ReadOnly = false; d.UserAccess = 0;
            Catalog.ReadOptions(mdfLocal, d);
            d.State = norecovery ? 1 : 0; d.Created = DateTime.Now;
            Cat.Save();
        }
        int pages = mdf.Length / 8192 + 1;
        w.Info(4035, $"Processed {pages} pages for database '{name}', file '{h.DataLogical}' on file 1.");
        w.Info(3014, $"RESTORE DATABASE successfully processed {pages} pages in 0.010 seconds ({mdf.Length / 10485.76:0.000} MB/sec).");
    }

    // ---------------------------------------------------------------- DBCC

    void Dbcc(string cmd, string args, string with, Dictionary<string, object> p)
    {
        var a = Regex.Matches(args ?? "", V, RO).Select(m => m.Value).ToList();
        bool noInfo = Regex.IsMatch(with ?? "", @"\bNO_INFOMSGS\b", RO);
        DbEntry d;
        lock (srv)
        {
            string first = a.Count > 0 ? Val(a[0], p) : "0";
            d = first == "0" || first == "" ? Need(Db) : Regex.IsMatch(first, @"^\d+$") ? Cat.FindId(long.Parse(first)) ?? Need(first) : Need(first);
        }
        if (d.State == 6) throw new SqlErr(942, $"Database '{d.Name}' cannot be opened because it is offline.");
        if (cmd == "CHECKDB")
        {
            bool repair = a.Skip(1).Any(x => x.StartsWith("REPAIR", StringComparison.OrdinalIgnoreCase));
            if (repair && d.UserAccess != 1) throw new SqlErr(7919, "Repair statement not processed. Database needs to be in single user mode.");
            var problems = new List<string>();
            using (var c = Catalog.Open(Cat.Local(d.Mdf)))
            using (var k = c.CreateCommand())
            {
                k.CommandText = "PRAGMA integrity_check";
                // Consistency is judged by SQLite's integrity_check, so allocation errors are
                // always reported as zero and the messages are SQLite's, not the real CHECKDB's.
                using (var rd = k.ExecuteReader()) while (rd.Read()) if (rd.GetString(0) != "ok") problems.Add(rd.GetString(0));
                if (problems.Count > 0 && repair)
                {
                    // Repair reindexes and vacuums instead of applying the real REPAIR_REBUILD or
                    // REPAIR_ALLOW_DATA_LOSS logic, and the chosen repair level makes no
                    // difference.
                    k.CommandText = "REINDEX; VACUUM"; k.ExecuteNonQuery();
                    k.CommandText = "PRAGMA integrity_check"; var left = new List<string>();
                    using (var rd = k.ExecuteReader()) while (rd.Read()) if (rd.GetString(0) != "ok") left.Add(rd.GetString(0));
                    if (!noInfo) w.Info(8952, $"Repair: {problems.Count - left.Count} errors were fixed in database '{d.Name}'.");
                    problems = left;
                }
            }
            if (!noInfo) w.Info(2536, $"DBCC results for '{d.Name}'.");
            if (problems.Count > 0)
                throw new SqlErr(8939, $"CHECKDB found 0 allocation errors and {problems.Count} consistency errors in database '{d.Name}'. {string.Join(" ", problems.Take(5))}");
            if (!noInfo)
            {
                w.Info(8989, $"CHECKDB found 0 allocation errors and 0 consistency errors in database '{d.Name}'.");
                w.Info(2528, "DBCC execution completed. If DBCC printed error messages, contact your system administrator.");
            }
            return;
        }
        if (cmd == "SHRINKDATABASE")
        {
            bool mine = string.Equals(d.Name, Db, StringComparison.OrdinalIgnoreCase);
            if (mine && InTx) throw new SqlErr(3021, "Cannot perform a shrink operation within a transaction.");
            if (d.ReadOnly) throw new SqlErr(3906, $"Failed to update database \"{d.Name}\" because the database is read-only.");
            var c = mine ? conn : Catalog.Open(Cat.Local(d.Mdf));
            try
            {
                if (mine) SetQueryOnly(false);
                // Target percent and the TRUNCATEONLY or NOTRUNCATE arguments are ignored, and a
                // full VACUUM is run. The result rows repeat one page count in all four size
                // columns.
                using var k = c.CreateCommand(); k.CommandText = "VACUUM"; k.ExecuteNonQuery();
            }
            finally { if (!mine) c.Dispose(); }
            long mdfPages = Size(Cat.Local(d.Mdf)) / 8192 + 1, ldfPages = Size(Cat.Local(d.Ldf)) / 8192 + 1;
            var cols = new[] { "DbId", "FileId", "CurrentSize", "MinimumSize", "UsedPages", "EstimatedPages" }.Select(n => new Col(n, n == "DbId" ? Kind.Int2 : Kind.Int4)).ToList();
            EmitTable(cols, new List<object[]> { new object[] { d.Id, 1, mdfPages, mdfPages, mdfPages, mdfPages }, new object[] { d.Id, 2, ldfPages, ldfPages, ldfPages, ldfPages } });
            w.Info(2528, "DBCC execution completed. If DBCC printed error messages, contact your system administrator.");
            return;
        }
        // Only CHECKDB and SHRINKDATABASE are served. Every other DBCC command the real server
        // knows fails here with 2526.
        throw new SqlErr(2526, $"Incorrect DBCC statement. Check the documentation for the correct DBCC syntax and options.");
    }

    // ---------------------------------------------------------------- system procedures

    static readonly Dictionary<string, string[]> ProcParams = new(StringComparer.OrdinalIgnoreCase)
    {
        ["sp_executesql"] = new[] { "@stmt", "@params" },
        ["sp_detach_db"] = new[] { "@dbname", "@skipchecks", "@keepfulltextindexfile" },
        ["sp_attach_db"] = new[] { "@dbname" }.Concat(Enumerable.Range(1, 16).Select(i => "@filename" + i)).ToArray(),
        ["sp_attach_single_file_db"] = new[] { "@dbname", "@physname" },
        ["sp_addlogin"] = new[] { "@loginame", "@passwd", "@defdb", "@deflanguage", "@sid", "@encryptopt" },
        ["sp_droplogin"] = new[] { "@loginame" },
        ["sp_password"] = new[] { "@old", "@new", "@loginame" },
        ["sp_grantdbaccess"] = new[] { "@loginame", "@name_in_db" },
        ["sp_revokedbaccess"] = new[] { "@name_in_db" },
        ["sp_spaceused"] = new[] { "@objname", "@updateusage" },
    };

    void CallProc(string name, List<(string name, object value)> ps)
    {
        name = name.Split('.').Last().Trim('[', ']');
        // Only the ten procedures in ProcParams exist here. Any other system procedure gives 2812,
        // where the real server would run it.
        if (!ProcParams.TryGetValue(name, out var names)) throw new SqlErr(2812, $"Could not find stored procedure '{name}'.");
        var a = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        for (int i = 0; i < ps.Count; i++)
        {
            var n = ps[i].name;
            a[string.IsNullOrEmpty(n) ? (i < names.Length ? names[i] : "@" + i) : n.StartsWith("@") ? n : "@" + n] = ps[i].value;
        }
        string S(string k) => a.TryGetValue(k, out var v) && v != null ? TdsWriter.ToText(v) : null;
        string Req(string k) => S(k) ?? throw new SqlErr(201, $"Procedure or function '{name}' expects parameter '{k}', which was not supplied.");
        switch (name.ToLowerInvariant())
        {
            case "sp_executesql":
                {
                    var prms = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                    // The @params declarations are neither parsed nor checked, and the other named
                    // arguments are passed on untyped. The real sp_executesql types and validates
                    // parameters against @params.
                    foreach (var kv in a) if (kv.Key is not ("@stmt" or "@params")) prms[kv.Key] = kv.Value;
                    RunBatch(S("@stmt") ?? "", prms);
                    return;
                }
            case "sp_detach_db":
                lock (srv)
                {
                    var dbn = Req("@dbname");
                    var d = Cat.Find(dbn) ?? throw new SqlErr(15010, $"The database '{dbn}' does not exist. Supply a valid database name. To see available databases, use sys.databases.");
                    if (d.Id <= 4) throw new SqlErr(7940, "System databases master, model, msdb, and tempdb cannot be detached.");
                    if (srv.Using(d.Name, null).Any()) throw new SqlErr(3703, $"Cannot detach the database '{d.Name}' because it is currently in use.");
                    Catalog.WriteOptions(Cat.Local(d.Mdf), d);
                    Cat.C.Databases.Remove(d); Cat.Save();
                }
                break;
            case "sp_attach_db": Attach(Req("@dbname"), Req("@filename1"), S("@filename2")); break;
            case "sp_attach_single_file_db": Attach(Req("@dbname"), Req("@physname"), null); break;
            case "sp_addlogin":
                lock (srv)
                {
                    var login = Req("@loginame"); var defdb = S("@defdb") ?? "master";
                    if (login == "" || login.Contains('\\')) throw new SqlErr(15007, $"'{login}' is not a valid login or you do not have permission.");
                    if (Cat.FindLogin(login) != null || login.Equals("sa", StringComparison.OrdinalIgnoreCase))
                        throw new SqlErr(15025, $"The server principal '{login}' already exists.");
                    if (Cat.Find(defdb) == null) throw new SqlErr(15010, $"The database '{defdb}' does not exist. Supply a valid database name. To see available databases, use sys.databases.");
                    Cat.C.Logins.Add(new LoginEntry { Name = login, Password = S("@passwd") ?? "", DefaultDb = Cat.Find(defdb).Name });
                    Cat.Save();
                }
                break;
            case "sp_droplogin":
                lock (srv)
                {
                    var login = Req("@loginame"); var l = Cat.FindLogin(login);
                    if (l == null) throw new SqlErr(15151, $"Cannot drop the login '{login}', because it does not exist or you do not have permission.");
                    if (srv.Sessions.Any(s => string.Equals(s.Login, l.Name, StringComparison.OrdinalIgnoreCase)))
                        throw new SqlErr(15434, $"Could not drop login '{l.Name}' as the user is currently logged in.");
                    Cat.C.Logins.Remove(l); Cat.Save();
                }
                break;
            case "sp_password":
                lock (srv)
                {
                    var login = S("@loginame") ?? Login; var old = S("@old");
                    bool isSa = login.Equals("sa", StringComparison.OrdinalIgnoreCase);
                    var l = Cat.FindLogin(login);
                    if (!isSa && l == null) throw new SqlErr(15151, $"Cannot alter the login '{login}', because it does not exist or you do not have permission.");
                    var current = isSa ? Cat.SaPassword : l.Password;
                    if ((old != null && old != current) || (old == null && Login != "sa"))
                        throw new SqlErr(15211, "Old (current) password incorrect for user. The password was not changed.");
                    if (isSa) Cat.SaPassword = S("@new") ?? ""; else { l.Password = S("@new") ?? ""; Cat.Save(); }
                }
                break;
            case "sp_grantdbaccess":
                {
                    var d = CheckCurrentDb();
                    var login = Req("@loginame"); var user = S("@name_in_db") ?? login;
                    bool isSa = login.Equals("sa", StringComparison.OrdinalIgnoreCase);
                    lock (srv) if (!isSa && Cat.FindLogin(login) == null) throw new SqlErr(15007, $"'{login}' is not a valid login or you do not have permission.");
                    if (d.ReadOnly) throw new SqlErr(3906, $"Failed to update database \"{d.Name}\" because the database is read-only.");
                    SetQueryOnly(false);
                    if (Scalar("SELECT count(*) FROM __principals WHERE name = @a0", user) > 0)
                        throw new SqlErr(15023, $"User, group, or role '{user}' already exists in the current database.");
                    if (isSa || Scalar("SELECT count(*) FROM __principals WHERE login = @a0 COLLATE NOCASE", login) > 0)
                        throw new SqlErr(15063, "The login already has an account under a different user name.");
                    Scalar(@"INSERT INTO __principals VALUES (@a0, (SELECT max(5, ifnull(max(principal_id), 0) + 1) FROM __principals), 'S', 'SQL_USER', 'dbo', @a1,
                        strftime('%Y-%m-%d %H:%M:%f','now','localtime'))", user, login);
                    break;
                }
            case "sp_revokedbaccess":
                {
                    var d = CheckCurrentDb(); var user = Req("@name_in_db");
                    if (d.ReadOnly) throw new SqlErr(3906, $"Failed to update database \"{d.Name}\" because the database is read-only.");
                    SetQueryOnly(false);
                    var id = Scalar("SELECT ifnull(max(principal_id), -1) FROM __principals WHERE name = @a0", user);
                    if (id < 0) throw new SqlErr(15008, $"User '{user}' does not exist in the current database.");
                    if (id < 5) throw new SqlErr(15150, $"Cannot drop the user '{user}'.");
                    Scalar("DELETE FROM __principals WHERE name = @a0", user);
                    break;
                }
            case "sp_spaceused":
                {
                    // Naming an object always fails with 15009 here, whereas the real sp_spaceused
                    // reports that table's space.
                    if (S("@objname") != null) throw new SqlErr(15009, $"The object '{S("@objname")}' does not exist in database '{Db}' or is invalid for this operation.");
                    var d = CheckCurrentDb();
                    long mdf = Size(Cat.Local(d.Mdf)), ldf = Size(Cat.Local(d.Ldf));
                    long pageSize = Scalar("PRAGMA page_size"), free = Scalar("PRAGMA freelist_count"), pages = Scalar("PRAGMA page_count");
                    EmitTable(new List<Col> { new("database_name", Kind.NVarChar), new("database_size", Kind.NVarChar), new("unallocated space", Kind.NVarChar) },
                        new List<object[]> { new object[] { d.Name, Mb(mdf + ldf), Mb(free * pageSize) } });
                    string Kb(long b) => (b / 1024).ToString(CultureInfo.InvariantCulture) + " KB";
                    // index_size is always 0 KB, and reserved and data come from SQLite page
                    // counts rather than the real server's allocation figures.
                    EmitTable(new List<Col> { new("reserved", Kind.NVarChar), new("data", Kind.NVarChar), new("index_size", Kind.NVarChar), new("unused", Kind.NVarChar) },
                        new List<object[]> { new object[] { Kb(pages * pageSize), Kb((pages - free) * pageSize), "0 KB", Kb(free * pageSize) } });
                    return;
                }
        }
        w.Done(doneTok, Tds.DoneMore, 0, 0);
    }

    long Scalar(string sql, params object[] vals)
    {
        using var cmd = conn.CreateCommand(); cmd.CommandText = sql;
        for (int i = 0; i < vals.Length; i++) cmd.Parameters.AddWithValue("@a" + i, Bind(vals[i]));
        var r = cmd.ExecuteScalar();
        return r is long l ? l : 0;
    }

    void Attach(string name, string mdf, string ldf)
    {
        lock (srv)
        {
            if (Cat.Find(name) != null) throw new SqlErr(1801, $"Database '{name}' already exists. Choose a different database name.");
            var mdfLocal = Cat.Local(mdf);
            if (!File.Exists(mdfLocal)) throw NoFile(mdf);
            var head = new byte[16];
            using (var f = File.OpenRead(mdfLocal)) f.ReadExactly(head, 0, (int)Math.Min(16, f.Length));
            if (new FileInfo(mdfLocal).Length > 0 && System.Text.Encoding.ASCII.GetString(head, 0, 15) != "SQLite format 3")
                throw new SqlErr(5172, $"The header for file '{mdf}' is not a valid database file header. The FILE SIZE property is incorrect.");
            foreach (var o in Cat.C.Databases)
                if (Cat.Local(o.Mdf) == mdfLocal)
                    throw new SqlErr(5120, $"Unable to open the physical file \"{mdf}\". Operating system error 32: \"32(The process cannot access the file because it is being used by another process.)\".");
            if (ldf != null) { if (!File.Exists(Cat.Local(ldf))) throw NoFile(ldf); }
            else
            {
                int cut = Math.Max(mdf.LastIndexOf('\\'), mdf.LastIndexOf('/'));
                ldf = mdf.Substring(0, cut + 1) + name + "_log.ldf";
                Catalog.WriteLog(Cat.Local(ldf), name);
            }
            var d = new DbEntry { Name = name, Id = Cat.NextId(), DataLogical = name, LogLogical = name + "_log", Mdf = mdf, Ldf = ldf };
            Cat.EnsureFiles(d);
            Catalog.ReadOptions(mdfLocal, d);
            Cat.C.Databases.Add(d); Cat.Save();
        }
    }
}
