// Stand-in for Microsoft SQL Server, written for this project's tests and start (not the real product).
// The server catalog (databases and logins), kept in <data>/catalog.json, and the mapping of client paths.
using System.Text.Json;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

class DbEntry
{
    public string Name { get; set; }
    public int Id { get; set; }
    public int State { get; set; }        // 0 ONLINE, 1 RESTORING, 5 EMERGENCY, 6 OFFLINE
    public int UserAccess { get; set; }   // 0 MULTI_USER, 1 SINGLE_USER, 2 RESTRICTED_USER
    public int Recovery { get; set; } = 1; // 1 FULL, 2 BULK_LOGGED, 3 SIMPLE
    public bool ReadOnly { get; set; }
    public bool AutoShrink { get; set; }
    public string Mdf { get; set; }        // physical names as the client sent them
    public string Ldf { get; set; }
    public string DataLogical { get; set; }
    public string LogLogical { get; set; }
    public DateTime Created { get; set; } = DateTime.Now;
}

class LoginEntry
{
    public string Name { get; set; }
    public string Password { get; set; }
    public string DefaultDb { get; set; } = "master";
    public DateTime Created { get; set; } = DateTime.Now;
}

class CatalogFile
{
    public List<DbEntry> Databases { get; set; } = new();
    public List<LoginEntry> Logins { get; set; } = new();
}

class Catalog
{
    public readonly string DataDir;
    public string SaPassword;
    public CatalogFile C;
    string FilePath => Path.Combine(DataDir, "catalog.json");

    public Catalog(string dataDir, string saPassword)
    {
        DataDir = Path.GetFullPath(dataDir).TrimEnd('/');
        SaPassword = saPassword;
        Directory.CreateDirectory(DataDir);
        C = File.Exists(FilePath) ? JsonSerializer.Deserialize<CatalogFile>(File.ReadAllText(FilePath)) : new CatalogFile();
        // Ids 1 to 4, logical names and recovery models (SIMPLE except model) follow SQL Server's
        // system databases, but their files, like every database's here, are a SQLite file and a
        // one-line text log instead of SQL Server's data and log formats.
        var sys = new[] { ("master", "master", "mastlog", 3), ("tempdb", "tempdev", "templog", 3), ("model", "modeldev", "modellog", 1), ("msdb", "msdbdata", "msdblog", 3) };
        for (int i = 0; i < sys.Length; i++)
        {
            var (name, dl, ll, rec) = sys[i];
            if (Find(name) != null) continue;
            C.Databases.Add(new DbEntry { Name = name, Id = i + 1, Recovery = rec, DataLogical = dl, LogLogical = ll,
                Mdf = DataDir + "/" + (name == "msdb" ? "msdbdata" : name) + ".mdf", Ldf = DataDir + "/" + ll + ".ldf" });
        }
        foreach (var d in C.Databases.Where(d => d.Id <= 4)) EnsureFiles(d);
        Save();
    }

    public void Save()
    {
        var tmp = FilePath + ".tmp";
        File.WriteAllText(tmp, JsonSerializer.Serialize(C, new JsonSerializerOptions { WriteIndented = true }));
        File.Move(tmp, FilePath, true);
    }

    public DbEntry Find(string name) => C.Databases.FirstOrDefault(d => string.Equals(d.Name, name, StringComparison.OrdinalIgnoreCase));
    public DbEntry FindId(long id) => C.Databases.FirstOrDefault(d => d.Id == id);
    public LoginEntry FindLogin(string name) => C.Logins.FirstOrDefault(l => string.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase));
    public int NextId() { int id = 5; while (FindId(id) != null) id++; return id; }

    public bool CheckPassword(string user, string pwd) =>
        string.Equals(user, "sa", StringComparison.OrdinalIgnoreCase) ? pwd == SaPassword : FindLogin(user)?.Password is string p && p == pwd;

    /// <summary>Maps a client path (Windows style, '\' separators, maybe a drive letter) onto this machine.</summary>
    public string Local(string p)
    {
        if (string.IsNullOrWhiteSpace(p)) throw new SqlErr(5105, "A file activation error occurred. The physical file name '' may be incorrect.");
        p = p.Trim().Replace('\\', '/');
        // SQL Server opens a client path as given; here a drive letter becomes a drive_ folder
        // under DataDir, so C:\Data\x.mdf maps to DataDir/drive_c/Data/x.mdf, and a relative name
        // is placed under DataDir.
        if (p.Length >= 2 && p[1] == ':' && char.IsLetter(p[0]))
            p = DataDir + "/drive_" + char.ToLowerInvariant(p[0]) + "/" + p.Substring(2).TrimStart('/');
        else if (!p.StartsWith("/")) p = DataDir + "/" + p;
        // The client may lower-case a path it got from us: find the data folder again in that case.
        if (!p.StartsWith(DataDir + "/") && p.StartsWith(DataDir + "/", StringComparison.OrdinalIgnoreCase))
            p = DataDir + p.Substring(DataDir.Length);
        return Path.GetFullPath(p);
    }

    public string DefaultPath(string file) => DataDir + "/" + file;

    public static SqliteConnection Open(string path, bool create = false)
    {
        var c = new SqliteConnection(new SqliteConnectionStringBuilder
        { DataSource = path, Pooling = false, Mode = create ? SqliteOpenMode.ReadWriteCreate : SqliteOpenMode.ReadWrite, DefaultTimeout = 30 }.ToString());
        c.Open();
        return c;
    }

    /// <summary>Creates a database's files if missing: the SQLite data file with its principals table, and the log file.</summary>
    public void EnsureFiles(DbEntry d)
    {
        var mdf = Local(d.Mdf); var ldf = Local(d.Ldf);
        Directory.CreateDirectory(Path.GetDirectoryName(mdf));
        using (var c = Open(mdf, true)) EnsurePrincipals(c);
        if (!File.Exists(ldf)) { Directory.CreateDirectory(Path.GetDirectoryName(ldf)); WriteLog(ldf, d.Name); }
    }

    public static void WriteLog(string ldf, string db) =>
        File.WriteAllText(ldf, $"Log file of database '{db}' kept by the SQL Server stand-in of this project.\n");

    public static void EnsurePrincipals(SqliteConnection c)
    {
        using var cmd = c.CreateCommand();
        cmd.CommandText = "SELECT count(*) FROM sqlite_master WHERE name='__principals'";
        if ((long)cmd.ExecuteScalar() > 0) return;
        cmd.CommandText = @"CREATE TABLE __principals (name TEXT PRIMARY KEY COLLATE NOCASE, principal_id INTEGER, type TEXT, type_desc TEXT,
            default_schema_name TEXT, login TEXT, create_date TEXT);
            INSERT INTO __principals VALUES ('dbo',1,'S','SQL_USER','dbo','sa',datetime('now','localtime')),
            ('guest',2,'S','SQL_USER','guest',NULL,datetime('now','localtime')),
            ('INFORMATION_SCHEMA',3,'S','SQL_USER',NULL,NULL,datetime('now','localtime')),
            ('sys',4,'S','SQL_USER',NULL,NULL,datetime('now','localtime'));";
        cmd.ExecuteNonQuery();
    }

    /// <summary>Writes the database options into its data file, where attach and restore find them again.</summary>
    public static void WriteOptions(string mdf, DbEntry d)
    {
        using var c = Open(mdf); using var cmd = c.CreateCommand();
        cmd.CommandText = @"CREATE TABLE IF NOT EXISTS __options (recovery INTEGER, user_access INTEGER, read_only INTEGER, auto_shrink INTEGER);
            DELETE FROM __options; INSERT INTO __options VALUES (@r, @u, @ro, @s)";
        cmd.Parameters.AddWithValue("@r", d.Recovery); cmd.Parameters.AddWithValue("@u", d.UserAccess);
        cmd.Parameters.AddWithValue("@ro", d.ReadOnly); cmd.Parameters.AddWithValue("@s", d.AutoShrink);
        cmd.ExecuteNonQuery();
    }

    /// <summary>Takes the options that the data file keeps; a file without them leaves the defaults.</summary>
    public static void ReadOptions(string mdf, DbEntry d)
    {
        using var c = Open(mdf); using var cmd = c.CreateCommand();
        cmd.CommandText = "SELECT recovery, user_access, read_only, auto_shrink FROM __options";
        try { using var rd = cmd.ExecuteReader(); if (!rd.Read()) return; d.Recovery = rd.GetInt32(0); d.UserAccess = rd.GetInt32(1); d.ReadOnly = rd.GetBoolean(2); d.AutoShrink = rd.GetBoolean(3); }
        catch (SqliteException) { } // no such table: a file that never left this server
    }

    /// <summary>
    /// sys.databases in SQL Server also has state 7 COPYING and 10 OFFLINE_SECONDARY; those, and
    /// any other value, give UNKNOWN here.
    /// </summary>
    public static string StateDesc(int s) => s switch { 0 => "ONLINE", 1 => "RESTORING", 2 => "RECOVERING", 3 => "RECOVERY_PENDING", 4 => "SUSPECT", 5 => "EMERGENCY", 6 => "OFFLINE", _ => "UNKNOWN" };
    public static string AccessDesc(int a) => a switch { 1 => "SINGLE_USER", 2 => "RESTRICTED_USER", _ => "MULTI_USER" };
    public static string RecoveryDesc(int r) => r switch { 2 => "BULK_LOGGED", 3 => "SIMPLE", _ => "FULL" };
}
