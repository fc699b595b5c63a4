// Stand-in for Microsoft SQL Server, for running and testing DalreLia where SQL Server can't be had.
// It speaks the part of TDS 7.4 that System.Data.SqlClient uses: PRELOGIN (no encryption), LOGIN7 with an
// SQL login, SQL batches, RPC sp_executesql with typed parameters, transaction manager requests and
// attention. Each database (Initial Catalog) is the SQLite file <data folder>/<catalog>.db, created with the
// schema applied (IDENTITY turned into SQLite's form) when it is first named; "master" is an empty in-memory
// database. SQL runs in SQLite as sent; only SCOPE_IDENTITY(), "SELECT name FROM master..sysdatabases" and
// USE are translated. Column metadata come from the declared column types, so the client reads SQL types.
// Usage: dotnet SqlServer.dll <port> <data folder> [schema.sql]   (listens on 127.0.0.1:<port>; any user
// name and password log in, an empty user name or Windows authentication is refused)
using System.Data;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

// Each client connection gets its own background thread, on the loopback address only. A session
// reassembles request packets, writes all of its reply tokens into one buffer, and sends that
// buffer split into packets of the negotiated size. Unlike SQL Server, every statement runs in
// SQLite, so T-SQL that SQLite lacks fails, and no permissions are checked.
Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
Server.Folder = Path.GetFullPath(args[1]);
Server.SchemaFile = args.Length > 2 ? args[2] : Path.Combine(AppContext.BaseDirectory, "Schema.sql");
Directory.CreateDirectory(Server.Folder);
var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
listener.Start();
Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{args[0]}, databases in {Server.Folder}");
while (true)
{
    var client = listener.AcceptTcpClient();
    new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
}

static class Server
{
    public static string Folder, SchemaFile;
    static readonly object Gate = new();

    public static SqliteConnection Open(string name)
    {
        // Each call creates a new in-memory database. Anything created in master is therefore
        // private to the session and is lost when the session changes database or closes. In SQL
        // Server, master persists and is shared.
        if (name.Equals("master", StringComparison.OrdinalIgnoreCase))
        {
            var m = new SqliteConnection("Data Source=:memory:");
            m.Open();
            return m;
        }
        // A valid name that has no file yet creates a new database with the schema. SQL Server
        // instead refuses a database that does not exist, with error 4060 at login or 911 on USE.
        if (name.Length == 0 || name.StartsWith('.') || name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0) return null;
        lock (Gate)
        {
            var path = Path.Combine(Folder, name + ".db");
            var isNew = !File.Exists(path);
            var c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = path }.ToString());
            c.Open();
            if (isNew)
            {
                Exec(c, "PRAGMA journal_mode=WAL");
                if (File.Exists(SchemaFile)) Exec(c, ToSqlite(File.ReadAllText(SchemaFile)));
            }
            return c;
        }
    }

    public static void Exec(SqliteConnection c, string sql)
    {
        using var cmd = c.CreateCommand();
        cmd.CommandText = sql;
        cmd.ExecuteNonQuery();
    }

    // The schema is T-SQL; SQLite takes it as it is except for IDENTITY columns and GO separators.
    static string ToSqlite(string tsql) => Regex.Replace(
        Regex.Replace(tsql, @"^\s*GO\s*$", "", RegexOptions.Multiline | RegexOptions.IgnoreCase),
        @"\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?\s+PRIMARY\s+KEY\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase);
}

record Col(string Name, byte Type, int Len, byte Prec = 0, byte Scale = 0);

class TdsError(int number, string message) : Exception(message) { public int Number = number; }

class Session(TcpClient tcp)
{
    const byte GUID = 0x24, INTN = 0x26, BITN = 0x68, DECN = 0x6A, NUMN = 0x6C, FLTN = 0x6D, MONEYN = 0x6E, DATETIMN = 0x6F,
        VARBIN = 0xA5, VARCHAR = 0xA7, BINARY = 0xAD, CHAR = 0xAF, NVARCHAR = 0xE7, NCHAR = 0xEF, DONE = 0xFD, DONEPROC = 0xFE, DONEINPROC = 0xFF;
    static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34]; // SQL_Latin1_General_CP1_CI_AS, code page 1252
    static readonly Encoding Ansi = Encoding.GetEncoding(1252);
    static long tranSeq;
    readonly NetworkStream ns = tcp.GetStream();
    readonly TokenWriter w = new();
    readonly Dictionary<string, Dictionary<string, string>> declared = new(StringComparer.OrdinalIgnoreCase);
    SqliteConnection db;
    string dbName = "master", loginDb;
    int packetSize = 4096, lastDone;
    long tranId;

    public void Run()
    {
        try
        {
            using (tcp)
                while (Receive() is var (type, status, p) && p != null)
                {
                    w.Clear();
                    lastDone = -1;
                    // Both reset flags roll back an open transaction here. SQL Server keeps the
                    // transaction when the skip-transaction reset flag is set, and its reset also
                    // clears session state this code does not track.
                    if ((status & 0x18) != 0 && loginDb != null) Reset();
                    switch (type)
                    {
                        case 0x12: w.Bytes([0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF, 16, 0, 0x07, 0xD0, 0, 0, 2, 0, 0]); break; // VERSION, ENCRYPTION=NOT_SUP, INSTOPT, MARS off
                        case 0x10: if (!Login(p)) { Send(); return; } break;
                        case 0x01: int at = BitConverter.ToInt32(p, 0); Run(Encoding.Unicode.GetString(p, at, p.Length - at), [], false); break;
                        case 0x03: Rpc(new RequestReader(p)); break;
                        case 0x0E: Transaction(new RequestReader(p)); break;
                        case 0x06: Done(DONE, 0x20, 0, 0); break; // attention: the request already ran to its end
                        default: return;
                    }
                    Send();
                }
        }
        catch (Exception e) when (e is IOException or SocketException or ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { db?.Dispose(); }
    }

    (byte, byte, byte[]) Receive()
    {
        var ms = new MemoryStream();
        var h = new byte[8];
        byte type, status = 0;
        do
        {
            if (!ReadFull(h)) return (0, 0, null);
            type = h[0];
            status |= h[1];
            var body = new byte[(h[2] << 8 | h[3]) - 8];
            if (!ReadFull(body)) return (0, 0, null);
            ms.Write(body);
        } while ((h[1] & 1) == 0);
        return (type, status, ms.ToArray());
    }

    bool ReadFull(byte[] b)
    {
        for (int n = 0, r; n < b.Length; n += r)
            if ((r = ns.Read(b, n, b.Length - n)) == 0) return false;
        return true;
    }

    void Send()
    {
        var data = w.ToArray();
        int off = 0, max = packetSize - 8;
        byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var pk = new byte[n + 8];
            pk[0] = 4;
            pk[1] = (byte)(off + n == data.Length ? 1 : 0);
            pk[2] = (byte)((n + 8) >> 8);
            pk[3] = (byte)(n + 8);
            pk[5] = 51;
            pk[6] = id++;
            Buffer.BlockCopy(data, off, pk, 8, n);
            ns.Write(pk);
            off += n;
        } while (off < data.Length);
    }

    bool Login(byte[] p)
    {
        packetSize = Math.Clamp(BitConverter.ToInt32(p, 8), 512, 32767);
        string Field(int at) => Encoding.Unicode.GetString(p, BitConverter.ToUInt16(p, at), BitConverter.ToUInt16(p, at + 2) * 2);
        string user = Field(40), database = Field(68);
        if (user.Length == 0 || (p[25] & 0x80) != 0)
        {
            Error(18456, 14, $"Login failed for user '{user}'.");
            Done(DONE, 2, 0, 0);
            return false;
        }
        loginDb = database.Length > 0 ? database : "master";
        if (!UseDb(loginDb))
        {
            Error(4060, 11, $"Cannot open database \"{loginDb}\" requested by the login. The login failed.");
            Done(DONE, 2, 0, 0);
            return false;
        }
        w.Byte(0xE3); w.U16(8); w.Byte(7); w.Byte(5); w.Bytes(Collation); w.Byte(0);
        const string prog = "Microsoft SQL Server";
        w.Byte(0xAD); w.U16(10 + prog.Length * 2); w.Byte(1); w.Bytes([0x74, 0, 0, 4]); w.BVarChar(prog); w.Bytes([16, 0, 0x07, 0xD0]);
        EnvChange(4, packetSize.ToString(), "4096");
        Done(DONE, 0, 0, 0);
        return true;
    }

    // Pooled connections are reset by the client before reuse: an open transaction is rolled back and
    // the login's database comes back.
    void Reset()
    {
        if (tranId != 0) Rollback();
        if (!dbName.Equals(loginDb, StringComparison.OrdinalIgnoreCase)) UseDb(loginDb);
    }

    bool UseDb(string name)
    {
        var c = Server.Open(name);
        if (c == null) return false;
        db?.Dispose();
        db = c;
        declared.Clear();
        EnvChange(1, name, dbName);
        dbName = name;
        return true;
    }

    void EnvChange(byte type, string value, string old)
    {
        w.Byte(0xE3); w.U16(3 + 2 * (value.Length + old.Length)); w.Byte(type); w.BVarChar(value); w.BVarChar(old);
    }

    void Transaction(RequestReader r)
    {
        try
        {
            switch (r.U16())
            {
                // BEGIN IMMEDIATE takes SQLite's write lock at once. A second session that begins
                // a transaction on the same database file waits or fails, whereas SQL Server takes
                // locks only as rows are touched. The isolation level the request carries is not
                // read.
                case 5: Server.Exec(db, "BEGIN IMMEDIATE"); TranChange(8, tranId = Interlocked.Increment(ref tranSeq), 0); break;
                case 7: Server.Exec(db, "COMMIT"); TranChange(9, 0, tranId); tranId = 0; break;
                case 8: TranChange(10, 0, tranId); Rollback(); break;
                default: throw new TdsError(50000, "Transaction request not supported by the SQL Server stand-in.");
            }
            Done(DONE, 0, 0, 0);
        }
        catch (Exception e)
        {
            Error(e);
            Done(DONE, 2, 0, 0);
        }
    }

    void Rollback()
    {
        try { Server.Exec(db, "ROLLBACK"); } catch (SqliteException) { } // SQLite may have ended it already
        tranId = 0;
    }

    void TranChange(byte type, long value, long old)
    {
        w.Byte(0xE3); w.U16(3 + (value != 0 ? 8 : 0) + (old != 0 ? 8 : 0)); w.Byte(type);
        foreach (var v in new[] { value, old })
            if (v != 0) { w.Byte(8); w.U64(v); } else w.Byte(0);
    }

    void Rpc(RequestReader r)
    {
        int len = r.U16();
        // Only sp_executesql is carried out, by name or by its procedure ID. Every other
        // procedure, including SQL Server's own system procedures, gets error 2812.
        var proc = len == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "") : r.Str(len);
        r.U16();
        var ps = new List<(string Name, object Value)>();
        while (r.More && r.Peek() is not (0x80 or 0xFF))
        {
            var name = r.Str(r.Byte());
            // The parameter status flags are skipped. Output parameters are never sent back to the
            // client, while SQL Server returns their values.
            r.Byte();
            ps.Add((name, r.Param()));
        }
        if (proc.Trim('[', ']').Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) && ps.Count > 0 && ps[0].Value is string sql)
            Run(sql, ps.Skip(2).ToList(), true);
        else
        {
            Error(2812, 16, $"Could not find stored procedure '{proc}'.");
            Done(DONEPROC, 2, 0, 0);
        }
    }

    void Run(string sql, List<(string Name, object Value)> ps, bool rpc)
    {
        var tok = rpc ? DONEINPROC : DONE;
        var failed = false;
        try
        {
            // The first failing statement ends the whole batch. SQL Server runs the remaining
            // statements after many statement-level errors, such as a constraint violation.
            foreach (var s in Split(sql)) Statement(s, ps, tok);
        }
        catch (Exception e)
        {
            Error(e);
            Done(tok, 3, 0, 0);
            failed = true;
        }
        if (rpc)
        {
            w.Byte(0x79); w.U32(0);
            Done(DONEPROC, failed ? 2 : 0, 0, 0);
        }
        else if (lastDone < 0) Done(DONE, 0, 0, 0);
        else w.Patch(lastDone + 1, (byte)(w.At(lastDone + 1) & ~1));
    }

    void Statement(string sql, List<(string Name, object Value)> ps, byte tok)
    {
        const RegexOptions I = RegexOptions.IgnoreCase;
        var use = Regex.Match(sql, @"^\s*USE\s+\[?([^\]\s;]+)\]?\s*$", I);
        if (use.Success)
        {
            if (!UseDb(use.Groups[1].Value)) throw new TdsError(911, $"Database '{use.Groups[1].Value}' does not exist. Make sure that the name is entered correctly.");
            Done(tok, 1, 0, 0);
            return;
        }
        if (Regex.IsMatch(sql, @"^\s*SELECT\s+name\s+FROM\s+master\.\.sysdatabases\s*$", I))
        {
            // The list holds master plus one name per .db file in the data folder. SQL Server's
            // own tempdb, model and msdb are absent.
            var names = Directory.GetFiles(Server.Folder, "*.db").Select(Path.GetFileNameWithoutExtension).Order().Prepend("master");
            Results([new Col("name", NVARCHAR, 256)], names.Select(n => new object[] { n }).ToList(), tok);
            return;
        }
        using var cmd = db.CreateCommand();
        // last_insert_rowid() is per connection and gives 0 when no row was inserted. SQL Server's
        // SCOPE_IDENTITY() gives NULL when no identity value was made in the current scope.
        cmd.CommandText = Regex.Replace(sql, @"\bSCOPE_IDENTITY\s*\(\s*\)", "last_insert_rowid()", I);
        foreach (var (name, value) in ps) cmd.Parameters.Add(new SqliteParameter(name, value));
        using var r = cmd.ExecuteReader();
        if (r.FieldCount == 0)
        {
            var word = Regex.Match(sql, @"^\s*(\w+)").Groups[1].Value.ToUpperInvariant();
            int cc = word switch { "INSERT" => 0xC3, "DELETE" => 0xC4, "UPDATE" => 0xC5, _ => 0 };
            Done(tok, cc == 0 ? 1 : 0x11, cc, Math.Max(0, r.RecordsAffected));
            return;
        }
        DataTable schema = null;
        try { schema = r.GetSchemaTable(); } catch (InvalidOperationException) { }
        var rows = new List<object[]>();
        while (r.Read())
        {
            var v = new object[r.FieldCount];
            r.GetValues(v);
            rows.Add(v);
        }
        var cols = new List<Col>();
        for (int i = 0; i < r.FieldCount; i++)
        {
            var decl = schema?.Rows[i]["BaseTableName"] is string t && schema.Rows[i]["BaseColumnName"] is string c ? Declared(t, c) : null;
            // Columns not taken straight from a table column get a type guessed from their values.
            // For example, a computed column whose values are all NULL comes out as int, while SQL
            // Server would report the expression's own type.
            cols.Add(ColFor(r.GetName(i), decl, rows.Select(x => x[i]).FirstOrDefault(x => x is not DBNull), rows.All(x => x[i] is not long l || l == (int)l)));
        }
        Results(cols, rows, tok);
    }

    string Declared(string table, string column)
    {
        if (!declared.TryGetValue(table, out var map))
        {
            declared[table] = map = new(StringComparer.OrdinalIgnoreCase);
            using var cmd = db.CreateCommand();
            cmd.CommandText = $"PRAGMA table_info(\"{table.Replace("\"", "\"\"")}\")";
            using var r = cmd.ExecuteReader();
            while (r.Read()) map[r.GetString(1)] = r.GetString(2);
        }
        return map.GetValueOrDefault(column);
    }

    // SQL type of a result column: from its declared type, or for an expression from its first value.
    static Col ColFor(string name, string decl, object sample, bool fitsInt)
    {
        var m = Regex.Match(decl ?? "", @"^\s*(\w+)\s*(?:\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\))?");
        int a = int.TryParse(m.Groups[2].Value, out var x) ? x : -1, b = int.TryParse(m.Groups[3].Value, out var y) ? y : 0;
        return m.Groups[1].Value.ToLowerInvariant() switch
        {
            "uniqueidentifier" => new Col(name, GUID, 16),
            "bit" => new Col(name, BITN, 1),
            "tinyint" => new Col(name, INTN, 1),
            "smallint" => new Col(name, INTN, 2),
            "int" or "integer" => new Col(name, INTN, 4),
            "bigint" => new Col(name, INTN, 8),
            "decimal" or "numeric" => new Col(name, DECN, 17, (byte)(a < 0 ? 18 : a), (byte)b),
            "money" => new Col(name, MONEYN, 8),
            "datetime" => new Col(name, DATETIMN, 8),
            "float" or "real" => new Col(name, FLTN, 8),
            "varchar" => new Col(name, VARCHAR, a < 0 ? 8000 : a),
            "char" => new Col(name, CHAR, a < 0 ? 1 : a),
            "nvarchar" or "text" => new Col(name, NVARCHAR, a < 0 ? 8000 : 2 * a),
            "nchar" => new Col(name, NCHAR, 2 * (a < 0 ? 1 : a)),
            "binary" => new Col(name, BINARY, a < 0 ? 1 : a),
            "varbinary" or "blob" => new Col(name, VARBIN, a < 0 ? 8000 : a),
            _ => sample switch
            {
                double => new Col(name, FLTN, 8),
                string => new Col(name, NVARCHAR, 8000),
                byte[] => new Col(name, VARBIN, 8000),
                _ => new Col(name, INTN, fitsInt ? 4 : 8),
            },
        };
    }

    void Results(List<Col> cols, List<object[]> rows, byte tok)
    {
        w.Byte(0x81); w.U16(cols.Count);
        foreach (var c in cols)
        {
            w.U32(0); w.U16(1); w.Byte(c.Type);
            if (c.Type is VARCHAR or CHAR or NVARCHAR or NCHAR or BINARY or VARBIN) w.U16(c.Len); else w.Byte(c.Len);
            if (c.Type == DECN) { w.Byte(c.Prec); w.Byte(c.Scale); }
            if (c.Type is VARCHAR or CHAR or NVARCHAR or NCHAR) w.Bytes(Collation);
            w.BVarChar(c.Name.Length > 128 ? c.Name[..128] : c.Name);
        }
        foreach (var row in rows)
        {
            w.Byte(0xD1);
            for (int i = 0; i < cols.Count; i++) Value(cols[i], row[i]);
        }
        Done(tok, 0x11, 0xC1, rows.Count);
    }

    void Value(Col c, object v)
    {
        if (v is DBNull or null)
        {
            if (c.Type is VARCHAR or CHAR or NVARCHAR or NCHAR or BINARY or VARBIN) w.U16(0xFFFF); else w.Byte(0);
            return;
        }
        var inv = CultureInfo.InvariantCulture;
        switch (c.Type)
        {
            case INTN:
                var n = Convert.ToInt64(v, inv);
                w.Byte(c.Len);
                for (int i = 0; i < c.Len; i++) w.Byte((byte)(n >> 8 * i));
                break;
            case BITN: w.Byte(1); w.Byte(v is string s ? (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0) : Convert.ToDouble(v, inv) != 0 ? 1 : 0); break;
            case FLTN: w.Byte(8); w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v, inv))); break;
            case GUID: w.Byte(16); w.Bytes(v is byte[] g && g.Length == 16 ? g : Guid.Parse(Convert.ToString(v, inv)).ToByteArray()); break;
            case DECN:
                var d = Math.Round(ToDecimal(v), c.Scale);
                var mag = new BigInteger(decimal.Truncate(Math.Abs(d) * (decimal)BigInteger.Pow(10, c.Scale))).ToByteArray();
                w.Byte(17); w.Byte(d < 0 ? 0 : 1);
                for (int i = 0; i < 16; i++) w.Byte(i < mag.Length ? mag[i] : 0);
                break;
            case MONEYN:
                var money = (long)Math.Round(ToDecimal(v) * 10000m);
                w.Byte(8); w.U32(money >> 32); w.U32(money);
                break;
            case DATETIMN:
                var dt = v is string ds ? DateTime.Parse(ds, inv) : new DateTime(Convert.ToInt64(v, inv));
                var days = (dt.Date - new DateTime(1900, 1, 1)).Days;
                var t = (long)Math.Round(dt.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0));
                if (t >= 300L * 86400) { days++; t = 0; }
                w.Byte(8); w.U32(days); w.U32(t);
                break;
            default:
                var bytes = v as byte[] ?? (c.Type is NVARCHAR or NCHAR ? Encoding.Unicode : Ansi).GetBytes(
                    c.Type is CHAR or NCHAR ? Convert.ToString(v, inv).PadRight(c.Type == CHAR ? c.Len : c.Len / 2) : Convert.ToString(v, inv));
                if (c.Type == BINARY && bytes.Length < c.Len) Array.Resize(ref bytes, c.Len);
                w.U16(bytes.Length); w.Bytes(bytes);
                break;
        }
    }

    static decimal ToDecimal(object v) => v switch
    {
        long l => l,
        double d => (decimal)d,
        _ => decimal.Parse(Convert.ToString(v, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture),
    };

    // Statements of a batch, split at semicolons outside quotes, brackets and -- comments.
    static IEnumerable<string> Split(string sql)
    {
        var sb = new StringBuilder();
        for (int i = 0; i < sql.Length; i++)
        {
            char ch = sql[i];
            if (ch is '\'' or '"' or '[')
            {
                int j = sql.IndexOf(ch == '[' ? ']' : ch, i + 1);
                if (j < 0) j = sql.Length - 1;
                sb.Append(sql, i, j - i + 1);
                i = j;
            }
            else if (ch == '-' && i + 1 < sql.Length && sql[i + 1] == '-')
            {
                int j = sql.IndexOf('\n', i);
                i = (j < 0 ? sql.Length : j) - 1;
            }
            else if (ch == ';')
            {
                if (sb.ToString().Trim().Length > 0) yield return sb.ToString();
                sb.Clear();
            }
            else sb.Append(ch);
        }
        if (sb.ToString().Trim().Length > 0) yield return sb.ToString();
    }

    void Done(byte token, int status, int cmd, long count)
    {
        lastDone = w.Pos;
        w.Byte(token); w.U16(status); w.U16(cmd); w.U64(count);
    }

    void Error(Exception e)
    {
        var msg = e.Message;
        // SQLite error 19 covers every constraint violation. Foreign key and check failures
        // therefore come out as 2627 here, where SQL Server reports 547.
        int number = e is TdsError te ? te.Number
            : e is SqliteException se && se.SqliteErrorCode == 19 ? (msg.Contains("NOT NULL") ? 515 : 2627)
            : msg.Contains("no such table") ? 208 : msg.Contains("no such column") ? 207 : msg.Contains("syntax error") ? 102 : 50000;
        Error(number, 16, msg);
    }

    void Error(int number, byte severity, string msg)
    {
        if (msg.Length > 2000) msg = msg[..2000];
        const string server = "SqlServerStandIn";
        w.Byte(0xAA); w.U16(14 + 2 * (msg.Length + server.Length));
        w.U32(number); w.Byte(1); w.Byte(severity); w.U16(msg.Length); w.Bytes(Encoding.Unicode.GetBytes(msg));
        // The state is always 1, and so is the line number, whereas SQL Server reports the line
        // where the error occurred.
        w.BVarChar(server); w.BVarChar(""); w.U32(1);
    }
}

// Reader of a request: positioned after ALL_HEADERS for batches, RPC and transaction requests.
class RequestReader(byte[] b)
{
    static readonly Encoding Ansi = Encoding.GetEncoding(1252);
    int i = BitConverter.ToInt32(b, 0);
    public bool More => i < b.Length;
    public byte Peek() => b[i];
    public byte Byte() => b[i++];
    public int U16() { i += 2; return BitConverter.ToUInt16(b, i - 2); }
    public long U32() { i += 4; return BitConverter.ToUInt32(b, i - 4); }
    public byte[] Bytes(int n) { i += n; return b[(i - n)..i]; }
    public string Str(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));

    // One RPC parameter value (TYPE_INFO then data), as a value SQLite stores: Guid as its 16 bytes,
    // bit as 0/1, decimal and money as REAL, datetime as text.
    public object Param()
    {
        byte t = Byte();
        switch (t)
        {
            // Types not listed here get error 8009, where SQL Server accepts them. Examples are
            // date, time, datetime2 and datetimeoffset, as well as xml and table-valued
            // parameters.
            case 0x24 or 0x26 or 0x68 or 0x6A or 0x6C or 0x6D or 0x6E or 0x6F:
                Byte();
                int scale = 0;
                if (t is 0x6A or 0x6C) { Byte(); scale = Byte(); }
                int n = Byte();
                if (n == 0) return DBNull.Value;
                var v = Bytes(n);
                return t switch
                {
                    0x24 => v,
                    0x26 => n switch { 1 => (long)v[0], 2 => BitConverter.ToInt16(v), 4 => BitConverter.ToInt32(v), _ => BitConverter.ToInt64(v) },
                    0x68 => v[0] != 0 ? 1L : 0L,
                    0x6D => n == 4 ? BitConverter.ToSingle(v) : BitConverter.ToDouble(v),
                    0x6E => (double)((n == 4 ? BitConverter.ToInt32(v) : (long)BitConverter.ToInt32(v) << 32 | BitConverter.ToUInt32(v, 4)) / 10000m),
                    0x6F => (n == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(v)).AddMinutes(BitConverter.ToUInt16(v, 2))
                        : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(v)).AddTicks((long)Math.Round(BitConverter.ToUInt32(v, 4) * (TimeSpan.TicksPerSecond / 300.0))))
                        .ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture),
                    _ => (double)((decimal)new BigInteger(v.AsSpan(1), true) / (decimal)BigInteger.Pow(10, scale) * (v[0] == 0 ? -1 : 1)),
                };
            case 0xA5 or 0xA7 or 0xAD or 0xAF or 0xE7 or 0xEF or 0x22 or 0x23 or 0x63:
                bool text = t is 0x22 or 0x23 or 0x63;
                long max = text ? U32() : U16();
                if (t is not (0xA5 or 0xAD or 0x22)) Bytes(5);
                byte[] data;
                if (max == 0xFFFF && !text)
                {
                    i += 8;
                    bool isNull = BitConverter.ToInt64(b, i - 8) == -1;
                    var ms = new MemoryStream();
                    for (long chunk; !isNull && (chunk = U32()) > 0;) ms.Write(Bytes((int)chunk));
                    data = isNull ? null : ms.ToArray();
                }
                else
                {
                    long len = text ? U32() : U16();
                    data = len == (text ? 0xFFFFFFFF : 0xFFFF) ? null : Bytes((int)len);
                }
                if (data == null) return DBNull.Value;
                return t switch { 0xE7 or 0xEF or 0x63 => Encoding.Unicode.GetString(data), 0xA7 or 0xAF or 0x23 => Ansi.GetString(data), _ => data };
            default:
                throw new TdsError(8009, $"The SQL Server stand-in does not take parameters of TDS type 0x{t:X2}.");
        }
    }
}

class TokenWriter
{
    readonly MemoryStream m = new();
    public int Pos => (int)m.Length;
    public void Clear() => m.SetLength(0);
    public void Byte(int b) => m.WriteByte((byte)b);
    public void U16(int v) { Byte(v); Byte(v >> 8); }
    public void U32(long v) { U16((int)(v & 0xFFFF)); U16((int)(v >> 16 & 0xFFFF)); }
    public void U64(long v) { U32(v & 0xFFFFFFFF); U32(v >> 32 & 0xFFFFFFFF); }
    public void Bytes(byte[] b) => m.Write(b);
    public void BVarChar(string s) { Byte(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public byte At(int pos) => m.GetBuffer()[pos];
    public void Patch(int pos, byte b) => m.GetBuffer()[pos] = b;
    public byte[] ToArray() => m.ToArray();
}
