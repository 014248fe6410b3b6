// Stand-in for Microsoft SQL Server, written for this project's tests and start (not the real product).
// Statements: splitting a batch, the T-SQL to SQLite rewrite, result sets, catalog views and errors.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

partial class Session
{
    const RegexOptions RO = RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant;
    /// <summary>One value: @variable, 'literal', N'literal', [name], "name" or a bare word.</summary>
    const string V = @"(@\w+|N?'(?:[^']|'')*'|\[(?:[^\]]|\]\])*\]|""[^""]*""|[^\s,;()=]+)";
    static readonly HashSet<string> StartWords = new(StringComparer.OrdinalIgnoreCase)
    { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "USE", "SET", "EXEC", "EXECUTE", "BACKUP",
      "RESTORE", "DBCC", "BEGIN", "COMMIT", "ROLLBACK", "TRUNCATE", "PRINT", "DECLARE" };

    static readonly HashSet<string> TsqlVerbs = new(StringComparer.OrdinalIgnoreCase)
    { "DECLARE", "IF", "WHILE", "GRANT", "REVOKE", "DENY", "CREATE", "ALTER", "DROP", "EXEC", "EXECUTE", "MERGE", "RETURN", "BEGIN", "END",
      "GOTO", "WAITFOR", "RAISERROR", "THROW", "KILL", "SHUTDOWN", "CHECKPOINT", "RECONFIGURE", "OPEN", "FETCH", "CLOSE", "DEALLOCATE",
      "BULK", "BACKUP", "RESTORE", "DBCC", "SAVE", "USE", "PRINT" };

    // ---------------------------------------------------------------- batches

    void RunBatch(string text, Dictionary<string, object> prms)
    {
        foreach (var stmt in Split(text))
        {
            try { Exec(stmt, prms); }
            catch (Exception e)
            {
                var x = e as SqlErr ?? MapError(e, stmt, prms);
                w.Message(x.Number, x.Message, x.Class);
                // Every error, whatever its number, ends the batch here: the remaining statements
                // never run. SQL Server lets the batch go on after many statement-level errors,
                // such as a duplicate key (2627) or a NULL into a NOT NULL column (515).
                w.Done(doneTok, Tds.DoneError | Tds.DoneMore, 0, 0);
                break;
            }
        }
    }

    /// <summary>Splits a batch on ';', GO lines and lines that start a new statement, outside quotes, brackets, comments and parentheses.</summary>
    static List<string> Split(string sql)
    {
        var res = new List<string>(); var cur = new StringBuilder(); int depth = 0, i = 0; bool lineStart = true;
        void Flush() { var t = cur.ToString().Trim(); if (t.Length > 0) res.Add(t); cur.Clear(); }
        while (i < sql.Length)
        {
            char c = sql[i];
            if (lineStart && depth == 0)
            {
                lineStart = false;
                var m = Regex.Match(sql.Substring(i, Math.Min(64, sql.Length - i)), @"^[ \t]*([A-Za-z_]+)([^\n]*)");
                if (m.Success)
                {
                    var word = m.Groups[1].Value;
                    if (word.Equals("GO", StringComparison.OrdinalIgnoreCase) && Regex.IsMatch(m.Groups[2].Value, @"^\s*\d*\s*$"))
                    { Flush(); i += m.Length; continue; }
                    if (StartWords.Contains(word) && SplitBefore(cur.ToString(), word)) Flush();
                }
            }
            if (c == '\'' || c == '"' || c == '[')
            {
                char close = c == '[' ? ']' : c; int j = i + 1;
                while (j < sql.Length) { if (sql[j] == close) { if (j + 1 < sql.Length && sql[j + 1] == close) j += 2; else break; } else j++; }
                cur.Append(sql, i, Math.Min(j + 1, sql.Length) - i); i = j + 1; continue;
            }
            if (c == '-' && i + 1 < sql.Length && sql[i + 1] == '-') { while (i < sql.Length && sql[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < sql.Length && sql[i + 1] == '*')
            {
                int j = sql.IndexOf("*/", i + 2, StringComparison.Ordinal); i = j < 0 ? sql.Length : j + 2; cur.Append(' '); continue;
            }
            if (c == '(') depth++;
            else if (c == ')') depth = Math.Max(0, depth - 1);
            else if (c == ';' && depth == 0) { Flush(); i++; continue; }
            else if (c == '\n') lineStart = true;
            cur.Append(c); i++;
        }
        Flush();
        return res;
    }

    static bool SplitBefore(string cur, string word)
    {
        var t = cur.Trim().ToUpperInvariant();
        if (t.Length == 0 || Regex.IsMatch(t, @"(\bAS|\bUNION|\bALL|\bEXCEPT|\bINTERSECT|[(,=])$")) return false;
        if (word.Equals("SELECT", StringComparison.OrdinalIgnoreCase) && t.StartsWith("INSERT") && !Regex.IsMatch(t, @"\bVALUES\b")) return false;
        if (word.Equals("SET", StringComparison.OrdinalIgnoreCase) && t.StartsWith("UPDATE")) return false;
        return !Regex.IsMatch(t, @"^CREATE\s+(PROC|PROCEDURE|TRIGGER|FUNCTION)\b");
    }

    // ---------------------------------------------------------------- one statement

    bool Is(string stmt, string rx, out Match m) { m = Regex.Match(stmt, rx, RO); return m.Success; }
    void Ok() => w.Done(doneTok, Tds.DoneMore, 0, 0);

    void Exec(string stmt, Dictionary<string, object> p)
    {
        Match m;
        if (Is(stmt, @"^SET\s+PARSEONLY\s+(ON|OFF)\s*$", out m)) { parseOnly = m.Groups[1].Value.ToUpperInvariant() == "ON"; Ok(); return; }
        Action run = null; bool proc = false;
        // USE inside an open transaction is refused here, but SQL Server accepts it. Any SET other
        // than PARSEONLY (in the next branch) is accepted and does nothing. So options like
        // NOCOUNT or XACT_ABORT never change how later statements behave, unlike SQL Server.
        if (Is(stmt, $@"^USE\s+{V}\s*$", out m)) run = () => { if (InTx) throw new SqlErr(8525, "USE is not served inside a transaction by this stand-in."); SwitchDb(Val(m.Groups[1].Value, p), Db); };
        else if (Is(stmt, @"^SET\s+\S", out m)) run = () => { };
        else if (Is(stmt, @"^BEGIN\s+TRAN(SACTION)?\b", out m)) run = BeginTx;
        else if (Is(stmt, @"^(COMMIT|ROLLBACK)(\s+(TRAN|TRANSACTION|WORK)\b.*)?$", out m)) run = () => EndTx(m.Groups[1].Value.ToUpperInvariant() == "COMMIT");
        else if (Is(stmt, $@"^CREATE\s+DATABASE\s+{V}(.*)$", out m)) run = () => CreateDb(Val(m.Groups[1].Value, p), m.Groups[2].Value, p);
        else if (Is(stmt, $@"^DROP\s+DATABASE\s+(IF\s+EXISTS\s+)?{V}\s*$", out m)) run = () => DropDb(Val(m.Groups[2].Value, p), m.Groups[1].Success);
        else if (Is(stmt, $@"^ALTER\s+DATABASE\s+{V}\s+SET\s+(.+?)(\s+WITH\s+(ROLLBACK\s+IMMEDIATE|NO_WAIT))?\s*$", out m))
            run = () => AlterDb(Val(m.Groups[1].Value, p), m.Groups[2].Value, m.Groups[4].Value.ToUpperInvariant().StartsWith("ROLLBACK"));
        else if (Is(stmt, $@"^BACKUP\s+DATABASE\s+{V}\s+TO\s+DISK\s*=\s*{V}(\s+WITH\s+.*)?$", out m)) run = () => Backup(Val(m.Groups[1].Value, p), Val(m.Groups[2].Value, p));
        else if (Is(stmt, $@"^RESTORE\s+FILELISTONLY\s+FROM\s+DISK\s*=\s*{V}(\s+WITH\s+.*)?$", out m)) run = () => FileList(Val(m.Groups[1].Value, p));
        else if (Is(stmt, $@"^RESTORE\s+DATABASE\s+{V}\s+FROM\s+DISK\s*=\s*{V}(\s*WITH\s+(.*))?$", out m))
            run = () => Restore(Val(m.Groups[1].Value, p), Val(m.Groups[2].Value, p), m.Groups[4].Value, p);
        else if (Is(stmt, @"^DBCC\s+(\w+)\s*(\((.*)\))?\s*(WITH\s+(.*))?$", out m)) run = () => Dbcc(m.Groups[1].Value.ToUpperInvariant(), m.Groups[3].Value, m.Groups[5].Value, p);
        else if (Is(stmt, @"^(EXEC(UTE)?\s+)?(@\w+\s*=\s*)?((\[?\w+\]?\.){0,2}\[?sp_\w+\]?)(\s+(.*))?$", out m) && (m.Groups[1].Success || stmt.StartsWith("sp_", StringComparison.OrdinalIgnoreCase)))
        { proc = true; run = () => CallProc(m.Groups[4].Value, Args(m.Groups[7].Value, p)); }
        else if (Is(stmt, $@"^PRINT\s+{V}\s*$", out m)) run = () => w.Info(0, Val(m.Groups[1].Value, p));
        else if (!Is(stmt, @"^(SELECT|INSERT|UPDATE|DELETE|WITH|TRUNCATE|CREATE\s+(TABLE|VIEW|INDEX|UNIQUE)|DROP\s+(TABLE|VIEW|INDEX)|ALTER\s+TABLE)\b", out m))
        {
            var word = Regex.Match(stmt, @"^[\w@#]*").Value;
            if (!TsqlVerbs.Contains(word)) throw new SqlErr(102, $"Incorrect syntax near '{(word == "" ? stmt.Substring(0, 1) : word)}'.", 15);
            throw new SqlErr(40000, $"The SQL Server stand-in does not serve this statement: {Regex.Replace(stmt, @"\s+", " ").Substring(0, Math.Min(80, stmt.Length))}");
        }
        if (run == null) { RunSqlite(stmt, p); return; }
        if (!parseOnly) run();
        if (!parseOnly && proc) return; // procedures write their own DONE
        Ok();
    }

    /// <summary>Resolves one value token against the parameters.</summary>
    static string Val(string tok, Dictionary<string, object> p)
    {
        tok = tok.Trim();
        if (tok.StartsWith("@"))
        {
            if (!p.TryGetValue(tok, out var v)) throw new SqlErr(137, $"Must declare the scalar variable \"{tok}\".", 15);
            return v == null ? null : TdsWriter.ToText(v);
        }
        if (tok.StartsWith("N'", StringComparison.OrdinalIgnoreCase)) tok = tok.Substring(1);
        if (tok.StartsWith("'") && tok.EndsWith("'") && tok.Length >= 2) return tok[1..^1].Replace("''", "'");
        if (tok.StartsWith("[") && tok.EndsWith("]")) return tok[1..^1].Replace("]]", "]");
        if (tok.StartsWith("\"") && tok.EndsWith("\"") && tok.Length >= 2) return tok[1..^1];
        return tok;
    }

    /// <summary>EXEC argument list: positional values or @name = value.</summary>
    static List<(string, object)> Args(string text, Dictionary<string, object> p)
    {
        var res = new List<(string, object)>();
        foreach (Match a in Regex.Matches(text ?? "", $@"\s*(?:(@\w+)\s*=\s*)?{V}\s*(,|$)", RO))
        {
            var raw = a.Groups[2].Value;
            object v = raw.Equals("NULL", StringComparison.OrdinalIgnoreCase) ? null
                : raw.StartsWith("@") ? (p.TryGetValue(raw, out var pv) ? pv : throw new SqlErr(137, $"Must declare the scalar variable \"{raw}\".", 15))
                : Val(raw, p);
            res.Add((a.Groups[1].Value, v));
        }
        return res;
    }

    // ---------------------------------------------------------------- databases in use

    DbEntry CheckCurrentDb()
    {
        lock (srv)
        {
            var d = Cat.Find(Db) ?? throw new SqlErr(911, $"Database '{Db}' does not exist. Make sure that the name is entered correctly.");
            if (d.State == 6) throw new SqlErr(942, $"Database '{d.Name}' cannot be opened because it is offline.", 14);
            return d;
        }
    }

    void SwitchDb(string name, string old)
    {
        lock (srv)
        {
            if (!srv.Sessions.Contains(this)) srv.Sessions.Add(this);
            var d = Cat.Find(name) ?? throw new SqlErr(911, $"Database '{name}' does not exist. Make sure that the name is entered correctly.");
            if (d.State == 6) throw new SqlErr(942, $"Database '{d.Name}' cannot be opened because it is offline.", 14);
            if (d.State == 1) throw new SqlErr(927, $"Database '{d.Name}' cannot be opened. It is in the middle of a restore.", 14);
            if (d.UserAccess == 1 && srv.Using(d.Name, this).Any())
                throw new SqlErr(924, $"Database '{d.Name}' is already open and can only have one user at a time.", 14);
            var c = OpenDb(d);
            conn?.Dispose(); conn = c; queryOnly = false; Db = d.Name;
            w.EnvChange(1, d.Name, old ?? "");
            w.Info(5701, $"Changed database context to '{d.Name}'.");
        }
    }

    bool queryOnly;
    SqliteConnection OpenDb(DbEntry d)
    {
        var path = Cat.Local(d.Mdf);
        if (!File.Exists(path))
            throw new SqlErr(5120, $"Unable to open the physical file \"{d.Mdf}\". Operating system error 2: \"2(The system cannot find the file specified.)\".");
        var c = Catalog.Open(path);
        Catalog.EnsurePrincipals(c);
        using (var cmd = c.CreateCommand())
        {
            cmd.CommandText = @"PRAGMA foreign_keys=ON; ATTACH ':memory:' AS sys; ATTACH ':memory:' AS INFORMATION_SCHEMA;
CREATE TABLE sys.databases (name nvarchar(128), database_id int, source_database_id int, owner_sid varbinary(85), create_date datetime,
  compatibility_level tinyint, collation_name nvarchar(128), user_access tinyint, user_access_desc nvarchar(60), is_read_only bit, is_auto_close_on bit,
  is_auto_shrink_on bit, state tinyint, state_desc nvarchar(60), is_in_standby bit, recovery_model tinyint, recovery_model_desc nvarchar(60),
  page_verify_option tinyint, is_trustworthy_on bit);
CREATE TABLE sys.sysdatabases (name nvarchar(128), dbid smallint, sid varbinary(85), mode smallint, status int, status2 int,
  crdate datetime, reserved datetime, category int, cmptlevel tinyint, filename nvarchar(260), version smallint);
CREATE TABLE sys.database_principals (name nvarchar(128), principal_id int, type char(1), type_desc nvarchar(60),
  default_schema_name nvarchar(128), create_date datetime, modify_date datetime, owning_principal_id int, sid varbinary(85), is_fixed_role bit);
CREATE TABLE sys.sysprocesses (spid smallint, kpid smallint, blocked smallint, dbid smallint, uid smallint, cpu int, physical_io bigint,
  memusage int, login_time datetime, last_batch datetime, open_tran smallint, status nchar(30), hostname nchar(128), program_name nchar(128),
  cmd nchar(32), loginame nchar(128));
CREATE TABLE INFORMATION_SCHEMA.TABLES (TABLE_CATALOG nvarchar(128), TABLE_SCHEMA nvarchar(128),
  TABLE_NAME nvarchar(128), TABLE_TYPE varchar(10));";
            cmd.CommandText = Regex.Replace(cmd.CommandText, @"\b((n?var)?n?char\(\d+\))( COLLATE NOCASE)?", "$1 COLLATE NOCASE");
            cmd.ExecuteNonQuery();
        }
        c.CreateFunction("DB_ID", (string n) => { lock (srv) return (object)Cat.Find(n)?.Id; });
        c.CreateFunction("DB_ID", () => { lock (srv) return (object)Cat.Find(Db)?.Id; });
        c.CreateFunction("DB_NAME", (long id) => { lock (srv) return Cat.FindId(id)?.Name; });
        c.CreateFunction("DB_NAME", () => Db);
        c.CreateFunction("SUSER_SNAME", () => Login);
        return c;
    }

    void SetQueryOnly(bool on)
    {
        if (queryOnly == on) return;
        using var cmd = conn.CreateCommand(); cmd.CommandText = $"PRAGMA query_only={(on ? 1 : 0)}"; cmd.ExecuteNonQuery();
        queryOnly = on;
    }

    static readonly Regex ViewRx = new(@"\b(sys|INFORMATION_SCHEMA)\]?\s*\.|\bsys(databases|processes)\b", RO);

    /// <summary>Fills the in-memory catalog views from the live state.</summary>
    void RefreshViews()
    {
        List<DbEntry> dbs; List<Session> ss;
        lock (srv) { dbs = Cat.C.Databases.OrderBy(d => d.Id).ToList(); ss = srv.Live.Where(s => s.Db != null).ToList(); }
        SetQueryOnly(false);
        void Q(string sql, params object[] vals)
        {
            using var cmd = conn.CreateCommand(); cmd.CommandText = sql;
            for (int i = 0; i < vals.Length; i++) cmd.Parameters.AddWithValue("@a" + i, Bind(vals[i]));
            cmd.ExecuteNonQuery();
        }
        Q("DELETE FROM sys.databases; DELETE FROM sys.sysdatabases; DELETE FROM sys.database_principals; DELETE FROM sys.sysprocesses; DELETE FROM INFORMATION_SCHEMA.TABLES");
        foreach (var d in dbs)
        {
            Q("INSERT INTO sys.databases VALUES (@a0,@a1,NULL,x'01',@a2,150,'SQL_Latin1_General_CP1_CI_AS',@a3,@a4,@a5,0,@a6,@a7,@a8,0,@a9,@a10,2,0)",
                d.Name, d.Id, d.Created, d.UserAccess, Catalog.AccessDesc(d.UserAccess), d.ReadOnly, d.AutoShrink, d.State, Catalog.StateDesc(d.State),
                d.Recovery, Catalog.RecoveryDesc(d.Recovery));
            int status = (d.ReadOnly ? 1024 : 0) | (d.UserAccess == 1 ? 4096 : 0) | (d.State == 6 ? 512 : 0) | (d.Recovery == 3 ? 8 : 0) | (d.AutoShrink ? 4194304 : 0) | 65536;
            Q("INSERT INTO sys.sysdatabases VALUES (@a0,@a1,x'01',0,@a2,0,@a3,@a3,0,150,@a4,904)", d.Name, d.Id, status, d.Created, d.Mdf);
        }
        foreach (var s in ss)
            Q("INSERT INTO sys.sysprocesses VALUES (@a0,0,0,@a1,1,0,0,0,@a2,@a3,@a4,@a5,@a6,@a7,@a8,@a9)", s.Spid, dbs.FirstOrDefault(d => d.Name.Equals(s.Db, StringComparison.OrdinalIgnoreCase))?.Id ?? 0,
                s.LoginTime, s.LastBatch, s.InTx ? 1 : 0, s == this ? "runnable" : "sleeping", s.Host, s.App, s == this ? "SELECT" : "AWAITING COMMAND", s.Login);
        Q("INSERT INTO sys.database_principals SELECT name, principal_id, type, type_desc, default_schema_name, create_date, create_date, NULL, NULL, 0 FROM main.__principals");
        Q(@"INSERT INTO INFORMATION_SCHEMA.TABLES SELECT @a0, 'dbo', name, CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END FROM main.sqlite_master
            WHERE type IN ('table','view') AND name NOT LIKE 'sqlite\_%' ESCAPE '\' AND name NOT LIKE '\_\_%' ESCAPE '\'", Db);
    }

    static object Bind(object v) => v switch
    {
        null => DBNull.Value,
        bool b => b ? 1L : 0L,
        decimal m => (double)m,
        DateTime t => t.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
        _ => v
    };

    // ---------------------------------------------------------------- SQLite statements

    void RunSqlite(string stmt, Dictionary<string, object> p)
    {
        var d = CheckCurrentDb();
        string sql = Rewrite(stmt);
        if (!parseOnly && ViewRx.IsMatch(sql)) RefreshViews();
        SetQueryOnly(d.ReadOnly);
        using var cmd = conn.CreateCommand();
        cmd.CommandText = sql;
        foreach (var (k, v) in p) if (sql.Contains(k, StringComparison.OrdinalIgnoreCase)) cmd.Parameters.AddWithValue(k, Bind(v));
        if (parseOnly)
        {
            try { cmd.Prepare(); } catch (SqliteException e) when (e.Message.Contains("no such")) { }
            Ok(); return;
        }
        using var rd = cmd.ExecuteReader();
        if (rd.FieldCount > 0) { EmitReader(rd); return; }
        var verb = stmt.TrimStart().Split(' ', '\t', '\r', '\n')[0].ToUpperInvariant();
        ushort cur = verb switch { "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
        if (cur != 0) w.Done(doneTok, Tds.DoneMore | Tds.DoneCount, cur, Math.Max(0, rd.RecordsAffected));
        else Ok();
    }

    void EmitReader(SqliteDataReader rd)
    {
        int n = rd.FieldCount;
        var decl = new string[n]; var names = new string[n];
        for (int i = 0; i < n; i++)
        {
            try { decl[i] = rd.GetDataTypeName(i); } catch { decl[i] = ""; }
            names[i] = rd.GetName(i);
            // Any column whose name has a space, quote, parenthesis, plus or star loses it. That
            // includes a real alias such as [my col] (SQL Server keeps such aliases), not only an
            // expression left without an alias.
            if (Regex.IsMatch(names[i], @"[()*'+\s]")) names[i] = ""; // an expression without alias has no name on SQL Server
        }
        var rows = new List<object[]>();
        while (rd.Read()) { var v = new object[n]; for (int i = 0; i < n; i++) v[i] = rd.IsDBNull(i) ? null : rd.GetValue(i); rows.Add(v); }
        var cols = Enumerable.Range(0, n).Select(i => MakeCol(names[i], decl[i], rows.Select(r => r[i]).Where(x => x != null).ToList())).ToList();
        EmitTable(cols, rows);
    }

    void EmitTable(List<Col> cols, List<object[]> rows)
    {
        foreach (var c in cols.Where(c => c.Kind == Kind.NVarChar || c.Kind == Kind.VarBinary))
        {
            int i = cols.IndexOf(c);
            c.Plp = rows.Any(r => r[i] is string s ? s.Length > 4000 : r[i] is byte[] b && b.Length > 8000);
        }
        w.ColMetadata(cols);
        foreach (var r in rows) w.Row(cols, r);
        w.Done(doneTok, Tds.DoneMore | Tds.DoneCount, 0xC1, rows.Count);
    }

    static Col MakeCol(string name, string decl, List<object> vals)
    {
        bool fitsInt = vals.All(v => v is long l && l >= int.MinValue && l <= int.MaxValue);
        Kind k;
        switch (decl is "INTEGER" or "REAL" or "TEXT" or "BLOB" ? "" : decl.ToLowerInvariant())
        {
            case "bit": k = Kind.Bit; break;
            case "tinyint": k = Kind.Int1; break;
            case "smallint": k = Kind.Int2; break;
            case "int": case "integer": k = fitsInt ? Kind.Int4 : Kind.Int8; break;
            case "bigint": k = Kind.Int8; break;
            case "float": case "real": case "double": case "double precision": k = Kind.Float; break;
            case "decimal": case "numeric": case "money": case "smallmoney": k = Kind.Decimal; break;
            case "datetime": case "smalldatetime": case "date": case "datetime2": case "datetimeoffset": k = Kind.DateTime; break;
            case "binary": case "varbinary": case "image": case "blob": case "timestamp": case "rowversion": k = Kind.VarBinary; break;
            case "": // an expression: the values decide
                k = vals.Count == 0 ? Kind.NVarChar : vals.All(v => v is long) ? (fitsInt ? Kind.Int4 : Kind.Int8)
                    : vals.All(v => v is long || v is double) ? Kind.Float : vals.All(v => v is byte[]) ? Kind.VarBinary : Kind.NVarChar;
                break;
            default: k = Kind.NVarChar; break;
        }
        var c = new Col(name, k);
        if (k == Kind.Decimal)
            c.Scale = (byte)vals.Select(v => { try { return (decimal.GetBits(Convert.ToDecimal(v, CultureInfo.InvariantCulture))[3] >> 16) & 0xFF; } catch { return 0; } })
                .DefaultIfEmpty(0).Max().Clamp(0, 10);
        return c;
    }

    /// <summary>Rewrites what T-SQL spells differently from SQLite, outside string literals.</summary>
    string Rewrite(string stmt)
    {
        var lits = new List<string>(); var sb = new StringBuilder();
        for (int i = 0; i < stmt.Length; i++)
        {
            char c = stmt[i];
            if (c == '\'')
            {
                int j = i + 1;
                while (j < stmt.Length) { if (stmt[j] == '\'') { if (j + 1 < stmt.Length && stmt[j + 1] == '\'') j += 2; else break; } else j++; }
                if (sb.Length > 0 && (sb[^1] == 'N' || sb[^1] == 'n') && (sb.Length == 1 || !(char.IsLetterOrDigit(sb[^2]) || sb[^2] == '_'))) sb.Length--;
                sb.Append('\u0001').Append(lits.Count).Append('\u0002');
                lits.Add(stmt.Substring(i, Math.Min(j + 1, stmt.Length) - i)); i = j; continue;
            }
            if (c == '[')
            {
                int j = stmt.IndexOf(']', i); if (j < 0) j = stmt.Length - 1;
                sb.Append(stmt, i, j - i + 1); i = j; continue;
            }
            sb.Append(c);
        }
        string s = sb.ToString().Trim();
        string R(string x, string rx, string to) => Regex.Replace(x, rx, to, RO);
        s = R(s, @"@@IDENTITY\b|\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()");
        s = R(s, @"@@SPID\b", Spid.ToString());
        // @@TRANCOUNT can only be 0 or 1 here. SQL Server adds one for each nested BEGIN TRAN.
        s = R(s, @"@@TRANCOUNT\b", InTx ? "1" : "0");
        // @@ROWCOUNT becomes SQLite changes(), which counts only rows changed by the last INSERT,
        // UPDATE or DELETE. SQL Server also sets it after a SELECT, to the number of rows
        // returned.
        s = R(s, @"@@ROWCOUNT\b", "changes()");
        s = R(s, @"@@VERSION\b", "'Microsoft SQL Server stand-in (SQLite " + conn.ServerVersion + ") 15.0.2000'");
        s = R(s, @"@@SERVERNAME\b", "'SQLSTANDIN'");
        // GETDATE() becomes a strftime text value, so MakeCol sends it as nvarchar, not as SQL
        // Server's datetime. NEWID() gives 32 lowercase hex digits with no hyphens, not a
        // uniqueidentifier.
        s = R(s, @"\bGETDATE\s*\(\s*\)", "strftime('%Y-%m-%d %H:%M:%f','now','localtime')");
        s = R(s, @"\bNEWID\s*\(\s*\)", "lower(hex(randomblob(16)))");
        s = R(s, @"\bISNULL\s*\(", "ifnull(");
        // SQLite length counts trailing spaces and SQL Server LEN ignores them, so LEN('ab  ') is
        // 4 here but 2 there.
        s = R(s, @"\bLEN\s*\(", "length(");
        s = R(s, @"\bWITH\s*\(\s*NOLOCK\s*\)", "");
        s = R(s, @"\bWITH\s*\((\s*\w+\s*=\s*\w+\s*,?)+\)", "");
        s = R(s, @"\b(NON)?CLUSTERED\b", "");
        s = R(s, @"\b(TEXTIMAGE_)?ON\s+\[PRIMARY\]", "");
        s = R(s, @"\bCOLLATE\s+\w+", "");
        s = R(s, @"\(\s*max\s*\)", "(2147483647)");
        s = R(s, @"(?:\[dbo\]|\bdbo)\s*\.\s*(?=[\[\w])", "");
        s = R(s, @"(?:\[master\]|\bmaster)\s*\.\s*\.?\s*(?=\[?(sys|INFORMATION_SCHEMA|sysdatabases|sysprocesses)\b)", "");
        // TRUNCATE TABLE runs as DELETE FROM, so an AUTOINCREMENT key goes on from its old high
        // value. SQL Server resets the identity seed on truncate. The statement also returns no
        // row count.
        s = R(s, @"^TRUNCATE\s+TABLE\b", "DELETE FROM");
        if (Regex.IsMatch(s, @"^CREATE\s+TABLE\b", RO))
        {
            s = R(s, @"\b(tiny|small|big)?int\s+IDENTITY\s*(\(\s*-?\d+\s*,\s*-?\d+\s*\))?", "INTEGER PRIMARY KEY AUTOINCREMENT");
            s = R(s, @"(PRIMARY KEY AUTOINCREMENT[^,]*?)\bPRIMARY\s+KEY\b", "$1");
            s = R(s, @"\b((n?var)?char\s*\(\s*\d+\s*\)|n?text\b)", "$1 COLLATE NOCASE");
        }
        // TOP n PERCENT is matched, but PERCENT is dropped. TOP 10 PERCENT returns at most 10
        // rows, not SQL Server's tenth of the result.
        var top = Regex.Match(s, @"^SELECT\s+(DISTINCT\s+)?TOP\s*(?:\(\s*([^()]+?)\s*\)|(\d+|@\w+))(\s+PERCENT)?\s", RO);
        if (top.Success)
            s = "SELECT " + top.Groups[1].Value + s.Substring(top.Length) + " LIMIT " + (top.Groups[2].Success ? top.Groups[2].Value : top.Groups[3].Value);
        return Regex.Replace(s, "\u0001(\\d+)\u0002", m => lits[int.Parse(m.Groups[1].Value)]);
    }

    /// <summary>SQLite's complaint in SQL Server's words.</summary>
    SqlErr MapError(Exception e, string stmt, Dictionary<string, object> p)
    {
        var se = e as SqliteException;
        var msg = se != null ? Regex.Match(se.Message, @"^SQLite Error \d+: '(.*)'\.?$", RegexOptions.Singleline) is var mm && mm.Success ? mm.Groups[1].Value : se.Message : e.Message;
        Match m;
        if (se != null && (se.SqliteErrorCode == 8 || msg.Contains("readonly")))
            return new SqlErr(3906, $"Failed to update database \"{Db}\" because the database is read-only.");
        if ((m = Regex.Match(msg, @"no such table: (?:\w+\.)?(.+)$")).Success) return new SqlErr(208, $"Invalid object name '{m.Groups[1].Value}'.");
        if ((m = Regex.Match(msg, @"(?:no such column: |has no column named )(.+)$")).Success) return new SqlErr(207, $"Invalid column name '{m.Groups[1].Value}'.");
        if ((m = Regex.Match(msg, @"near ""(.*)"": syntax error")).Success) return new SqlErr(102, $"Incorrect syntax near '{m.Groups[1].Value}'.", 15);
        if (msg.Contains("incomplete input")) return new SqlErr(102, "Incorrect syntax near the end of the statement.", 15);
        if ((m = Regex.Match(msg, @"(?:table|view|index) (.+) already exists")).Success) return new SqlErr(2714, $"There is already an object named '{m.Groups[1].Value.Trim('"')}' in the database.");
        // Primary key and unique violations both come back as a UNIQUE KEY constraint with a
        // made-up 'UQ_' name. SQL Server reports a PRIMARY KEY constraint for a key violation and
        // names the real constraint.
        if ((m = Regex.Match(msg, @"UNIQUE constraint failed: (\w+)\.")).Success)
            return new SqlErr(2627, $"Violation of UNIQUE KEY constraint 'UQ_{m.Groups[1].Value}'. Cannot insert duplicate key in object 'dbo.{m.Groups[1].Value}'.", 14);
        if ((m = Regex.Match(msg, @"NOT NULL constraint failed: (\w+)\.(\w+)")).Success)
            return new SqlErr(515, $"Cannot insert the value NULL into column '{m.Groups[2].Value}', table '{Db}.dbo.{m.Groups[1].Value}'; column does not allow nulls. INSERT fails.");
        if (msg.Contains("FOREIGN KEY constraint failed")) return new SqlErr(547, "The statement conflicted with a FOREIGN KEY constraint.");
        if ((m = Regex.Match(msg, @"no such function: (\w+)")).Success) return new SqlErr(195, $"'{m.Groups[1].Value}' is not a recognized built-in function name.", 15);
        if (msg.Contains("Must add values for the following parameters"))
        {
            var missing = Regex.Matches(stmt, @"(?<!@)@\w+").Select(x => x.Value).FirstOrDefault(x => !p.ContainsKey(x)) ?? "@?";
            return new SqlErr(137, $"Must declare the scalar variable \"{missing}\".", 15);
        }
        if (msg.Contains("database is locked") || msg.Contains("busy")) return new SqlErr(1222, "Lock request time out period exceeded.");
        return new SqlErr(50000, msg);
    }
}

static class Ext
{
    public static int Clamp(this int v, int lo, int hi) => Math.Max(lo, Math.Min(hi, v));
}
