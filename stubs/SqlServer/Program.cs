// SQL Server stand-in: speaks TDS 7.x on 127.0.0.1 and keeps each database (Initial Catalog) in a SQLite file, translating the T-SQL the project uses.
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

CultureInfo.DefaultThreadCurrentCulture = CultureInfo.InvariantCulture;
int port = 14330;
for (int i = 0; i + 1 < args.Length; i++)
    switch (args[i])
    {
        case "--port": port = int.Parse(args[++i]); break;
        case "--data": Db.Dir = args[++i]; break;
        case "--schema": Db.Schemas.Add(File.ReadAllText(args[++i])); break;
    }
Directory.CreateDirectory(Db.Dir);
var listener = new TcpListener(IPAddress.Loopback, port);
listener.Start();
Console.WriteLine("listening");
while (true)
{
    var client = listener.AcceptTcpClient();
    new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
}

// Response writer: TDS tokens in little-endian order.
class W
{
    public MemoryStream M = new();
    public long LastDone = -1;
    public void U8(int v) => M.WriteByte((byte)v);
    public void U16(int v) { U8(v); U8(v >> 8); }
    public void U32(long v) { U16((int)v); U16((int)(v >> 16)); }
    public void U64(ulong v) { U32((long)v); U32((long)(v >> 32)); }
    public void Bytes(byte[] b) => M.Write(b);
    public void B(string s) { U8(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void US(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void Done(int token, int status, int cmd, long count)
    {
        U8(token); LastDone = M.Position; U16(status); U16(cmd); U64((ulong)count);
    }
}

// Request reader.
class R(byte[] b)
{
    public int P;
    public int Len => b.Length;
    public int Peek => b[P];
    public int U8() => b[P++];
    public int U16() { P += 2; return b[P - 2] | b[P - 1] << 8; }
    public uint U32() { P += 4; return BitConverter.ToUInt32(b, P - 4); }
    public ulong U64() { P += 8; return BitConverter.ToUInt64(b, P - 8); }
    public byte[] Take(int n) { P += n; return b[(P - n)..P]; }
    public string B() => Encoding.Unicode.GetString(Take(U8() * 2));
    public ulong Num(int n) { ulong v = 0; for (int i = 0; i < n; i++) v |= (ulong)U8() << (8 * i); return v; }
}

class Db
{
    public static string Dir = "data";
    public static List<string> Schemas = new();
    static readonly object Lock = new();
    static readonly RegexOptions I = RegexOptions.IgnoreCase;
    public static readonly byte[] Coll = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

    public static SqliteConnection Open(string name)
    {
        var path = Path.Combine(Dir, Regex.Replace(name.ToLowerInvariant(), @"[^\w.-]", "_") + ".sqlite");
        lock (Lock)
        {
            // A database name with no file yet is created from the schema files, unlike SQL
            // Server, which fails the login with error 4060.
            bool fresh = !File.Exists(path);
            var c = new SqliteConnection($"Data Source={path};Default Timeout=30");
            c.Open();
            c.CreateCollation("NOCASE", (a, b) => string.Compare(a, b, CultureInfo.InvariantCulture, CompareOptions.IgnoreCase));
            // Regex.Escape escapes '[', so T-SQL bracket sets such as [a-c] match only literally
            // here, and there is no ESCAPE clause, unlike SQL Server's LIKE.
            c.CreateFunction("like", (string p, string v) => p == null || v == null ? null : (bool?)Regex.IsMatch(v, "^" + Regex.Escape(p).Replace("%", ".*").Replace("_", ".") + "$", I | RegexOptions.Singleline));
            if (fresh)
            {
                Run(c, "PRAGMA journal_mode=WAL");
                Run(c, "CREATE VIEW sysindexes AS SELECT name COLLATE NOCASE AS name FROM sqlite_master WHERE type = 'index'");
                Run(c, "BEGIN");
                foreach (var file in Schemas)
                    foreach (var part in Regex.Split(file, @"^\s*GO\s*$", RegexOptions.Multiline | I))
                        foreach (var st in Split(part))
                            try { Stmt(c, st, new(), new W(), false); }
                            catch (Exception e) { Console.Error.WriteLine($"schema {name}: {e.Message}\n  {st.Trim()}"); }
                Run(c, "COMMIT");
            }
            return c;
        }
    }

    public static void Run(SqliteConnection c, string sql)
    {
        using var cmd = c.CreateCommand();
        cmd.CommandText = sql;
        cmd.ExecuteNonQuery();
    }

    // Index just past a literal, quoted name or comment starting at i (or i itself if none starts there).
    static int Skip(string s, int i)
    {
        char c = s[i], n = i + 1 < s.Length ? s[i + 1] : '\0';
        if (c == '-' && n == '-') { int e = s.IndexOf('\n', i); return e < 0 ? s.Length : e; }
        if (c == '/' && n == '*') { int e = s.IndexOf("*/", i + 2); return e < 0 ? s.Length : e + 2; }
        if (c != '\'' && c != '"' && c != '[') return i;
        char close = c == '[' ? ']' : c;
        for (int j = i + 1; j < s.Length; j++)
            if (s[j] == close) { if (j + 1 < s.Length && s[j + 1] == close) j++; else return j + 1; }
        return s.Length;
    }

    static readonly HashSet<string> Starts = new(StringComparer.OrdinalIgnoreCase) { "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "IF", "SET", "DECLARE" };

    // Splits a batch into statements at ';' and where a new statement keyword begins (T-SQL needs no ';').
    public static List<string> Split(string sql)
    {
        var res = new List<string>();
        int depth = 0, start = 0, i = 0;
        string first = null, prev = null;
        bool closed = false, sel = false;
        void Cut(int at) { if (sql[start..at].Trim().Length > 0) res.Add(sql[start..at]); start = at; first = prev = null; closed = sel = false; }
        while (i < sql.Length)
        {
            char c = sql[i];
            int e = Skip(sql, i);
            if (e > i) { i = e; prev = "x"; continue; }
            if (char.IsLetter(c) || c == '_' || c == '@' || c == '#')
            {
                e = i; while (e < sql.Length && (char.IsLetterOrDigit(sql[e]) || "_@#$".Contains(sql[e]))) e++;
                string u = sql[i..e].ToUpperInvariant();
                if (u is "BEGIN" or "CASE" && !Regex.IsMatch(sql[e..], @"^\s+TRAN", I)) depth++;
                else if (u == "END" && depth > 0) depth--;
                if (depth == 0 && Starts.Contains(u) && first != null && !(u == "SET" && first == "UPDATE") && !(u == "IF" && prev is "TABLE" or "INDEX" or "VIEW" or "DROP"))
                {
                    if (first == "IF" && closed) first = u;
                    else if (!(u == "SELECT" && (prev is "UNION" or "ALL" or "EXCEPT" or "INTERSECT" or "AS" || first is "INSERT" or "WITH" && !sel))) Cut(i);
                }
                else if (depth == 1 && u == "BEGIN" && first == "IF" && closed) first = "BEGIN";
                first ??= u;
                if (u is "SELECT" or "VALUES") sel = true;
                prev = u; i = e; continue;
            }
            if (c == '(') depth++;
            else if (c == ')' && --depth == 0 && first == "IF") closed = true;
            else if (c == ';' && depth == 0) { Cut(i); start = i + 1; }
            if (!char.IsWhiteSpace(c)) prev = c.ToString();
            i++;
        }
        Cut(sql.Length);
        return res;
    }

    static readonly (Regex, string)[] Rules =
    {
        (new(@"(\[dbo\]|\bdbo)\s*\.\s*", I), ""),
        (new(@"\bGETDATE\s*\(\s*\)", I), "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))"),
        (new(@"\bISNULL\s*\(", I), "IFNULL("),
        (new(@"\bLEN\s*\(", I), "length("),
        (new(@"\bSCOPE_IDENTITY\s*\(\s*\)|@@IDENTITY\b", I), "last_insert_rowid()"),
        (new(@"\bTOP\s*(\(\s*(\d+)\s*\)|(\d+))", I), "\u0001$2$3\u0002"),
        (new(@"\[?\b(INT|INTEGER|BIGINT)\]?\s+IDENTITY\s*(\(\s*\d+\s*,\s*\d+\s*\))?(\s+NOT\s+NULL|\s+NULL|\s+PRIMARY\s+KEY(\s+(NON)?CLUSTERED)?)*", I), "INTEGER PRIMARY KEY AUTOINCREMENT"),
        (new(@"\(\s*MAX\s*\)", I), "(2147483647)"),
        (new(@"\b(NON)?CLUSTERED\b", I), ""),
        (new(@"\bWITH\s*\(\s*(PAD_INDEX|STATISTICS_NORECOMPUTE|IGNORE_DUP_KEY|ALLOW_\w+|FILLFACTOR|SORT_IN_TEMPDB|DROP_EXISTING|ONLINE)\b[^)]*\)|\b(TEXTIMAGE_)?ON\s+\[PRIMARY\]", I), ""),
    };
    static readonly Regex TextType = new(@"(?<=[\w\]""]\s+)\[?(N?VARCHAR|N?CHAR|N?TEXT)\b\]?(\s*\(\s*\d+\s*\))?(\s+COLLATE\s+\w+)?", I);

    // T-SQL statement → SQLite statement.
    public static string Translate(string s)
    {
        bool ddl = Regex.IsMatch(s, @"^\s*(CREATE|ALTER)\s+TABLE\b", I);
        var sb = new StringBuilder();
        for (int i = 0; i < s.Length;)
        {
            int j = i;
            while (j < s.Length && (s[j] == '[' || s[j] == '"' || Skip(s, j) == j)) j++;
            string code = s[i..j];
            if (j < s.Length && s[j] == '\'' && Regex.IsMatch(code, @"(^|\W)N$", I)) code = code[..^1];
            // '+' next to a string literal concatenates.
            if (i > 0 && s[i - 1] == '\'') code = Regex.Replace(code, @"^\s*\+", " ||");
            if (j < s.Length && s[j] == '\'') code = Regex.Replace(code, @"\+\s*$", "|| ");
            foreach (var (re, to) in Rules) code = re.Replace(code, to);
            if (ddl) code = TextType.Replace(code, m => m.Groups[1].Value + m.Groups[2].Value + " COLLATE NOCASE");
            sb.Append(code);
            if (j >= s.Length) break;
            i = Skip(s, j);
            sb.Append(s[j] == '\'' ? s[j..i] : " ");
        }
        var r = sb.ToString().Trim().TrimEnd(';');
        if (ddl && r.Contains("AUTOINCREMENT")) r = Regex.Replace(r, @",\s*(CONSTRAINT\s+\S+\s+)?PRIMARY\s+KEY\s*\([^)]*\)", "", I);
        // TOP n → LIMIT n at the end of the (sub)query.
        for (int m; (m = r.IndexOf('\u0001')) >= 0;)
        {
            int e = r.IndexOf('\u0002', m), depth = 0, k = e + 1;
            string n = r[(m + 1)..e];
            for (; k < r.Length; k++)
            {
                if (r[k] == '\'') { k = Skip(r, k) - 1; continue; }
                if (r[k] == '(') depth++;
                else if (r[k] == ')' && --depth < 0) break;
            }
            r = r[..m] + r[(e + 1)..k] + " LIMIT " + n + r[k..];
        }
        return r;
    }

    public static SqliteCommand Cmd(SqliteConnection c, string sql, Dictionary<string, object> ps)
    {
        var cmd = c.CreateCommand();
        cmd.CommandText = sql;
        foreach (Match m in Regex.Matches(Regex.Replace(sql, "'([^']|'')*'", ""), @"(?<![@\w])@\w+"))
            if (ps.TryGetValue(m.Value, out var v) && !cmd.Parameters.Contains(m.Value)) cmd.Parameters.AddWithValue(m.Value, v ?? DBNull.Value);
        return cmd;
    }

    // Runs one T-SQL statement, writing its result set and DONE (or DONEINPROC) to w.
    public static void Stmt(SqliteConnection c, string st, Dictionary<string, object> ps, W w, bool rpc)
    {
        st = Regex.Replace(st, @"^(\s*(--[^\n]*|/\*.*?\*/))*", "", RegexOptions.Singleline).Trim().TrimEnd(';').Trim();
        if (st == "") return;
        int done = rpc ? 0xFF : 0xFD;
        var m = Regex.Match(st, @"^IF\s+(NOT\s+)?EXISTS\s*\(", I);
        if (m.Success)
        {
            int depth = 1, k = m.Length;
            while (depth > 0 && k < st.Length)
                if (Skip(st, k) is var e && e > k) k = e;
                else depth += st[k++] switch { '(' => 1, ')' => -1, _ => 0 };
            bool any;
            using (var q = Cmd(c, Translate(st[m.Length..(k - 1)]), ps)) using (var qr = q.ExecuteReader()) any = qr.Read();
            if (any == m.Groups[1].Success) return;
            var body = st[k..].Trim();
            var b = Regex.Match(body, @"^BEGIN\b(.*)\bEND$", I | RegexOptions.Singleline);
            foreach (var s in Split(b.Success ? b.Groups[1].Value : body)) Stmt(c, s, ps, w, rpc);
            return;
        }
        // SET statements are only acknowledged and change nothing, unlike SQL Server; for example,
        // SET NOCOUNT ON does not drop the row counts from later DONE tokens.
        if (Regex.IsMatch(st, @"^SET\s", I)) { w.Done(done, 1, 0, 0); return; }
        var sql = Translate(st);
        using var cmd = Cmd(c, sql, ps);
        using var r = cmd.ExecuteReader();
        if (r.FieldCount == 0)
        {
            while (r.Read()) { }
            string k = Regex.Match(st, @"^\w+").Value.ToUpperInvariant();
            int cur = k == "INSERT" ? 0xC3 : k == "UPDATE" ? 0xC5 : k == "DELETE" ? 0xC4 : 0;
            w.Done(done, cur == 0 ? 1 : 0x11, cur, Math.Max(r.RecordsAffected, 0));
            return;
        }
        var rows = new List<object[]>();
        while (r.Read()) { var row = new object[r.FieldCount]; r.GetValues(row); rows.Add(row); }
        var cols = Columns(c, sql, r, rows);
        w.U8(0x81); w.U16(cols.Length);
        foreach (var col in cols)
        {
            // Every column is reported with user type 0 and only the nullable flag set, while SQL
            // Server reports each column's real nullability, identity and updatability.
            w.U32(0); w.U16(1);
            switch (col.K)
            {
                case 'i': w.U8(0x26); w.U8(col.Size); break;
                case 'b': w.U8(0x68); w.U8(1); break;
                case 'f': w.U8(0x6D); w.U8(8); break;
                // Precision is always 38, and the scale comes from the declared type, or 0 if none
                // is declared, while SQL Server reports the column's declared precision.
                case 'd': w.U8(0x6A); w.U8(17); w.U8(38); w.U8(col.Size); break;
                case 'm': w.U8(0x6E); w.U8(8); break;
                case 'D': w.U8(0x6F); w.U8(8); break;
                case 'g': w.U8(0x24); w.U8(16); break;
                case 'x': w.U8(0xA5); w.U16(0xFFFF); break;
                default: w.U8(0xE7); w.U16(col.Size == 1 ? 0xFFFF : 8000); w.Bytes(Coll); break;
            }
            w.B(col.Name);
        }
        foreach (var row in rows)
        {
            w.U8(0xD1);
            for (int i = 0; i < cols.Length; i++) Value(w, cols[i], row[i]);
        }
        w.Done(done, 0x11, 0xC1, rows.Count);
    }

    record Col(string Name, char K, int Size);

    // TDS column types from the declared column types, or from the values of an expression.
    static Col[] Columns(SqliteConnection c, string sql, SqliteDataReader r, List<object[]> rows)
    {
        var decl = new string[r.FieldCount];
        if (raw.sqlite3_prepare_v2(c.Handle, sql, out sqlite3_stmt h, out string _) == 0)
            using (h) for (int i = 0; i < decl.Length; i++) decl[i] = raw.sqlite3_column_decltype(h, i).utf8_to_string()?.ToUpperInvariant();
        var cols = new Col[decl.Length];
        for (int i = 0; i < decl.Length; i++)
        {
            string d = decl[i] ?? "";
            var vals = rows.Select(x => x[i]).Where(v => v is not DBNull).ToList();
            int size = int.TryParse(Regex.Match(d, @"\(\s*(\d+)").Groups[1].Value, out var n) ? n : 0;
            bool max = d.Contains("TEXT") || size > 4000 || vals.Any(v => v is string s && s.Length > 4000);
            Col k(char t, int s) => new(r.GetName(i), t, s);
            cols[i] =
                d.Contains("BIGINT") ? k('i', 8) : d.Contains("TINYINT") ? k('i', 1) : d.Contains("SMALLINT") ? k('i', 2) :
                d.Contains("INT") ? k('i', 4) : d.Contains("BIT") ? k('b', 1) : d.Contains("MONEY") ? k('m', 8) :
                d.Contains("DEC") || d.Contains("NUMERIC") ? k('d', int.TryParse(Regex.Match(d, @",\s*(\d+)").Groups[1].Value, out var sc) ? sc : 0) :
                d.Contains("FLOA") || d.Contains("REAL") || d.Contains("DOUB") ? k('f', 8) : d.Contains("DATE") ? k('D', 8) :
                d.Contains("UNIQUEIDENTIFIER") ? k('g', 16) : d.Contains("CHAR") || d.Contains("TEXT") ? k('n', max ? 1 : 0) :
                d.Contains("BIN") || d.Contains("IMAGE") || d.Contains("BLOB") ? k('x', 0) :
                vals.Count > 0 && vals.All(v => v is long) ? k('i', vals.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? 4 : 8) :
                vals.Count > 0 && vals.All(v => v is long or double) ? k('f', 8) :
                vals.Count > 0 && vals.All(v => v is byte[]) ? k('x', 0) :
                vals.Count > 0 && vals.All(v => v is string s && Regex.IsMatch(s, @"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d(\.\d+)?$")) ? k('D', 8) : k('n', max ? 1 : 0);
        }
        return cols;
    }

    static DateTime Date(object v) => v is string s ? DateTime.Parse(s, CultureInfo.InvariantCulture) : Convert.ToDateTime(v);

    static void Value(W w, Col c, object v)
    {
        bool plp = c.K == 'x' || c.K == 'n' && c.Size == 1;
        if (v is DBNull) { if (plp) w.U64(ulong.MaxValue); else if (c.K == 'n') w.U16(0xFFFF); else w.U8(0); return; }
        switch (c.K)
        {
            case 'i':
                long l = Convert.ToInt64(v); w.U8(c.Size);
                for (int i = 0; i < c.Size; i++) w.U8((int)(l >> (8 * i)));
                break;
            case 'b': w.U8(1); w.U8(v is string s ? (s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0) : Convert.ToDouble(v) != 0 ? 1 : 0); break;
            case 'f': w.U8(8); w.Bytes(BitConverter.GetBytes(Convert.ToDouble(v))); break;
            case 'd':
                var m = decimal.Truncate(Math.Round(Convert.ToDecimal(v), c.Size) * (decimal)Math.Pow(10, c.Size));
                var bits = decimal.GetBits(Math.Abs(m));
                w.U8(17); w.U8(m >= 0 ? 1 : 0); w.U32(bits[0]); w.U32(bits[1]); w.U32(bits[2]); w.U32(0);
                break;
            case 'm':
                long cents = (long)Math.Round(Convert.ToDecimal(v) * 10000);
                w.U8(8); w.U32(cents >> 32); w.U32(cents);
                break;
            case 'D':
                var dt = Date(v);
                w.U8(8); w.U32((dt.Date - new DateTime(1900, 1, 1)).Days); w.U32((long)Math.Round(dt.TimeOfDay.TotalMilliseconds * 0.3));
                break;
            case 'g': w.U8(16); w.Bytes(v is byte[] g ? g : Guid.Parse(v.ToString()).ToByteArray()); break;
            default:
                var b = v as byte[] ?? Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture));
                if (!plp) { w.U16(b.Length); w.Bytes(b); break; }
                w.U64((ulong)b.Length);
                if (b.Length > 0) { w.U32(b.Length); w.Bytes(b); }
                w.U32(0);
                break;
        }
    }
}

class Session(TcpClient client)
{
    NetworkStream s;
    SqliteConnection db;
    string dbName = "master";
    int packetSize = 4096;
    long tx;

    public void Run()
    {
        try
        {
            s = client.GetStream();
            while (Read() is var (type, status, msg) && msg != null)
            {
                // Status bit 0x08 asks for a connection reset, but this only rolls back an open
                // transaction, while SQL Server also resets the session's options and temporary
                // objects.
                if ((status & 0x08) != 0 && tx != 0) { Try("ROLLBACK"); tx = 0; }
                var w = new W();
                switch (type)
                {
                    case 0x12: Prelogin(w); break;
                    case 0x10: Login(msg, w); break;
                    case 0x01: Execute(Encoding.Unicode.GetString(msg, (int)BitConverter.ToUInt32(msg, 0), msg.Length - (int)BitConverter.ToUInt32(msg, 0)), new(), w, false); break;
                    case 0x03: Rpc(msg, w); break;
                    case 0x0E: Transaction(msg, w); break;
                    case 0x06: w.Done(0xFD, 0x20, 0, 0); break;
                    default: Error(w, $"Tipo de paquete no soportado: {type}", 50000); w.Done(0xFD, 2, 0, 0); break;
                }
                Send(w);
            }
        }
        catch (IOException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { db?.Dispose(); client.Dispose(); }
    }

    (int, int, byte[]) Read()
    {
        var msg = new MemoryStream();
        var h = new byte[8];
        int type = 0, status = 0, first = -1;
        do
        {
            if (!Fill(h)) return (0, 0, null);
            type = h[0]; status = h[1];
            if (first < 0) first = status;
            var body = new byte[(h[2] << 8 | h[3]) - 8];
            if (!Fill(body)) return (0, 0, null);
            msg.Write(body);
        } while ((status & 1) == 0);
        return (type, first, msg.ToArray());
    }

    bool Fill(byte[] b)
    {
        for (int n = 0, k; n < b.Length; n += k)
            if ((k = s.Read(b, n, b.Length - n)) == 0) return false;
        return true;
    }

    void Send(W w)
    {
        var data = w.M.ToArray();
        int chunk = packetSize - 8, id = 1;
        for (int o = 0; o < data.Length || o == 0; o += chunk, id++)
        {
            int n = Math.Min(chunk, data.Length - o);
            var p = new byte[n + 8];
            p[0] = 4; p[1] = (byte)(o + n >= data.Length ? 1 : 0); p[2] = (byte)((n + 8) >> 8); p[3] = (byte)(n + 8); p[6] = (byte)id;
            Array.Copy(data, o, p, 8, n);
            s.Write(p);
            if (o + n >= data.Length) break;
        }
    }

    static void Prelogin(W w)
    {
        // VERSION, ENCRYPTION (NOT_SUP), INSTOPT, THREADID, MARS, terminator; then their data.
        int[][] opts = { new[] { 0, 6 }, new[] { 1, 1 }, new[] { 2, 1 }, new[] { 3, 0 }, new[] { 4, 1 } };
        int off = opts.Length * 5 + 1;
        foreach (var o in opts) { w.U8(o[0]); w.U8(off >> 8); w.U8(off); w.U8(0); w.U8(o[1]); off += o[1]; }
        w.U8(0xFF);
        w.Bytes(new byte[] { 15, 0, 0x07, 0xD0, 0, 0, 2, 0, 0 });
    }

    static void EnvChange(W w, int type, string now, string old)
    {
        w.U8(0xE3); w.U16(3 + 2 * (now.Length + old.Length)); w.U8(type); w.B(now); w.B(old);
    }

    void Login(byte[] m, W w)
    {
        // User name and password in the LOGIN7 record are never read, so every login that opens a
        // database succeeds, unlike SQL Server, which checks them and fails with error 18456.
        packetSize = Math.Clamp(BitConverter.ToInt32(m, 8), 512, 32767);
        int off = BitConverter.ToUInt16(m, 68), len = BitConverter.ToUInt16(m, 70);
        if (len > 0) dbName = Encoding.Unicode.GetString(m, off, len * 2);
        try { db = Db.Open(dbName); }
        catch (Exception e) { Error(w, $"No se puede abrir la base de datos \"{dbName}\": {e.Message}", 4060); w.Done(0xFD, 2, 0, 0); return; }
        EnvChange(w, 1, dbName, "master");
        w.U8(0xE3); w.U16(8); w.U8(7); w.U8(5); w.Bytes(Db.Coll); w.U8(0);
        const string prog = "Microsoft SQL Server";
        w.U8(0xAD); w.U16(10 + 2 * prog.Length); w.U8(1);
        w.U8(m[7]); w.U8(m[6]); w.U8(m[5]); w.U8(m[4]);
        w.B(prog); w.Bytes(new byte[] { 15, 0, 0x07, 0xD0 });
        EnvChange(w, 4, packetSize.ToString(), packetSize.ToString());
        w.Done(0xFD, 0, 0, 0);
    }

    static void Error(W w, string msg, int number)
    {
        w.U8(0xAA); w.U16(4 + 1 + 1 + 2 + 2 * msg.Length + 1 + 2 * "MINETRA".Length + 1 + 4);
        w.U32(number); w.U8(1); w.U8(16); w.US(msg); w.B("MINETRA"); w.B(""); w.U32(1);
    }

    void Execute(string sql, Dictionary<string, object> ps, W w, bool rpc)
    {
        try
        {
            foreach (var st in Db.Split(sql)) Db.Stmt(db, st, ps, w, rpc);
            if (rpc) { w.U8(0x79); w.U32(0); w.Done(0xFE, 0, 0, 0); }
            else if (w.LastDone < 0) w.Done(0xFD, 0, 0, 0);
            else { w.M.Position = w.LastDone; int st = w.M.ReadByte(); w.M.Position = w.LastDone; w.U8(st & ~1); w.M.Position = w.M.Length; }
        }
        catch (Exception e)
        {
            string msg = e is SqliteException se ? Regex.Replace(se.Message, @"^SQLite Error \d+: '(.*)'\.$", "$1", RegexOptions.Singleline) : e.Message;
            // The text stays SQLite's own message, and only unique violations, missing tables and
            // syntax errors get SQL Server's numbers; every other error is 50000.
            Error(w, msg, msg.Contains("UNIQUE") ? 2627 : msg.Contains("no such table") ? 208 : msg.Contains("syntax") ? 102 : 50000);
            w.Done(rpc ? 0xFE : 0xFD, 2, 0, 0);
        }
    }

    void Rpc(byte[] msg, W w)
    {
        var r = new R(msg);
        r.P = (int)r.U32();
        int n = r.U16();
        string proc = n == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "?") : Encoding.Unicode.GetString(r.Take(n * 2));
        r.U16();
        var vals = new List<(string, object)>();
        try
        {
            while (r.P < r.Len && r.Peek is not (0x80 or 0xFE or 0xFF))
            {
                string name = r.B();
                // The status byte that marks output parameters is skipped, and only a zero return
                // status is sent back, so output parameters never get values, unlike SQL Server.
                r.U8();
                vals.Add((name, Param(r)));
            }
        }
        catch (Exception e) { Error(w, "Parámetro no soportado: " + e.Message, 50000); w.Done(0xFE, 2, 0, 0); return; }
        // Only sp_executesql, named or as procedure ID 10, runs here; every other stored procedure
        // fails with error 2812, unlike SQL Server.
        if (!proc.EndsWith("sp_executesql", StringComparison.OrdinalIgnoreCase) || vals.Count == 0)
        {
            Error(w, $"No se encontró el procedimiento almacenado '{proc}'.", 2812); w.Done(0xFE, 2, 0, 0); return;
        }
        var ps = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        foreach (var (name, v) in vals.Skip(2)) ps[name.StartsWith('@') ? name : "@" + name] = v;
        Execute(vals[0].Item2 as string ?? "", ps, w, true);
    }

    // One RPC parameter (TYPE_INFO + value) as a value SQLite can bind.
    static object Param(R r)
    {
        int t = r.U8(), n;
        object Len(Func<int, object> f) { r.U8(); n = r.U8(); return n == 0 ? null : f(n); }
        object Money(int k) => k == 4 ? (int)r.U32() / 10000.0 : (double)((long)(int)r.U32() << 32 | r.U32()) / 10000.0;
        string Dt(int k) => (k == 4 ? new DateTime(1900, 1, 1).AddDays(r.U16()).AddMinutes(r.U16())
            : new DateTime(1900, 1, 1).AddDays((int)r.U32()).AddMilliseconds(Math.Round(r.U32() / 0.3))).ToString("yyyy-MM-dd HH:mm:ss.fff");
        string Dt2(int scale, int timeLen) { var time = (long)r.Num(timeLen) * (long)Math.Pow(10, 7 - scale); return new DateTime(1, 1, 1).AddDays(r.Num(3)).AddTicks(time).ToString("yyyy-MM-dd HH:mm:ss.fff"); }
        byte[] Plp() { var total = r.U64(); if (total == ulong.MaxValue) return null; var b = new MemoryStream(); for (uint k; (k = r.U32()) != 0;) b.Write(r.Take((int)k)); return b.ToArray(); }
        switch (t)
        {
            case 0x30: return (long)r.U8();
            case 0x34: return (long)(short)r.U16();
            case 0x38: return (long)(int)r.U32();
            case 0x7F: return (long)r.U64();
            case 0x32: return (long)(r.U8() != 0 ? 1 : 0);
            case 0x3B: return (double)BitConverter.ToSingle(r.Take(4));
            case 0x3E: return BitConverter.ToDouble(r.Take(8));
            case 0x3C: return Money(8);
            case 0x7A: return Money(4);
            case 0x3D: return Dt(8);
            case 0x3A: return Dt(4);
            case 0x26: return Len(k => k == 1 ? (long)r.U8() : k == 2 ? (short)r.U16() : k == 4 ? (int)r.U32() : (long)r.U64());
            case 0x68: return Len(k => (long)(r.U8() != 0 ? 1 : 0));
            case 0x6D: return Len(k => k == 4 ? BitConverter.ToSingle(r.Take(4)) : BitConverter.ToDouble(r.Take(8)));
            case 0x6E: return Len(Money);
            case 0x6F: return Len(Dt);
            case 0x24: return Len(k => new Guid(r.Take(16)).ToString().ToUpperInvariant());
            case 0x6A or 0x6C:
                r.U8(); r.U8(); int scale = r.U8(); n = r.U8();
                if (n == 0) return null;
                int sign = r.U8();
                var mag = new BigInteger(r.Take(n - 1), isUnsigned: true);
                return (double)(sign == 1 ? mag : -mag) / Math.Pow(10, scale);
            case 0x28: n = r.U8(); return n == 0 ? null : new DateTime(1, 1, 1).AddDays(r.Num(3)).ToString("yyyy-MM-dd HH:mm:ss.fff");
            case 0x2A: { int sc = r.U8(); n = r.U8(); return n == 0 ? null : Dt2(sc, n - 3); }
            case 0x2B: { int sc = r.U8(); n = r.U8(); if (n == 0) return null; var v = Dt2(sc, n - 5); r.U16(); return v; }
            case 0xE7 or 0xEF or 0xA7 or 0xAF or 0xA5 or 0xAD:
                int max = r.U16();
                if (t is not (0xA5 or 0xAD)) r.Take(5);
                byte[] b = max == 0xFFFF ? Plp() : (n = r.U16()) == 0xFFFF ? null : r.Take(n);
                if (b == null) return null;
                return t is 0xA5 or 0xAD ? b : t is 0xE7 or 0xEF ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);
            case 0x63 or 0x23 or 0x22:
                r.U32();
                if (t != 0x22) r.Take(5);
                int l = (int)r.U32();
                if (l == -1) return null;
                var bytes = r.Take(l);
                return t == 0x22 ? bytes : t == 0x63 ? Encoding.Unicode.GetString(bytes) : Encoding.Latin1.GetString(bytes);
            default: throw new NotSupportedException($"tipo TDS 0x{t:X2}");
        }
    }

    void Try(string sql) { try { Db.Run(db, sql); } catch (SqliteException) { } }

    void Transaction(byte[] msg, W w)
    {
        int kind = BitConverter.ToUInt16(msg, (int)BitConverter.ToUInt32(msg, 0));
        try
        {
            if (kind == 5)
            {
                if (tx == 0) Db.Run(db, "BEGIN IMMEDIATE");
                tx = DateTime.Now.Ticks;
                w.U8(0xE3); w.U16(11); w.U8(8); w.U8(8); w.Bytes(BitConverter.GetBytes(tx)); w.U8(0);
            }
            else if (kind is 7 or 8)
            {
                if (tx != 0) Db.Run(db, kind == 7 ? "COMMIT" : "ROLLBACK");
                w.U8(0xE3); w.U16(11); w.U8(kind == 7 ? 9 : 10); w.U8(0); w.U8(8); w.Bytes(BitConverter.GetBytes(tx));
                tx = 0;
            }
            w.Done(0xFD, 0, 0, 0);
        }
        catch (SqliteException e) { Error(w, e.Message, 50000); w.Done(0xFD, 2, 0, 0); }
    }
}
