// TdsServer: the stand-in for SQL Server (none can be had on these machines). A small TDS 7.4 server
// (MS-TDS) on 127.0.0.1 that runs what Mono's System.Data.SqlClient sends on SQLite through
// Microsoft.Data.Sqlite, rewriting only the T-SQL that GarbeVik's clsMyAppParent sends.
// Usage: TdsServer <port> [sqlite file] [schema.sql ...]
// Port 0 takes a free port. Without a file (or with "") it uses a new temporary one. Each schema file is
// run first, in batches split on GO lines. Then it prints "TdsServer on 127.0.0.1,<port>".
using System.Data;
using System.Globalization;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

static class Program
{
    internal static string ConnectionString;

    static void Main(string[] args)
    {
        var file = args.Length > 1 && args[1] != "" ? args[1] : Path.GetTempFileName();
        ConnectionString = new SqliteConnectionStringBuilder { DataSource = file }.ToString();
        using (var session = new Session(null))
        {
            session.Run("CREATE TABLE IF NOT EXISTS tds_procedures (name TEXT PRIMARY KEY COLLATE NOCASE, body TEXT)");
            foreach (var schema in args.Skip(2))
                foreach (var batch in Regex.Split(File.ReadAllText(schema), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                    if (batch.Trim().Length > 0) session.Execute(batch, [], new Tokens(), false);
        }
        var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
        listener.Start();
        Console.WriteLine("TdsServer on 127.0.0.1," + ((IPEndPoint)listener.LocalEndpoint).Port + ", database " + file);
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => new Session(client).Serve()) { IsBackground = true }.Start();
        }
    }
}

/// <summary>The token stream of one reply.</summary>
class Tokens
{
    public static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34]; // SQL_Latin1_General_CP1_CI_AS
    public readonly MemoryStream Stream = new();
    public readonly BinaryWriter W;
    public Tokens() { W = new BinaryWriter(Stream); }
    public void BVarChar(string s) { W.Write((byte)s.Length); W.Write(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { W.Write((ushort)s.Length); W.Write(Encoding.Unicode.GetBytes(s)); }

    /// <summary>A token whose body follows a USHORT length.</summary>
    public void Token(byte type, Action<Tokens> body)
    {
        var t = new Tokens();
        body(t);
        W.Write(type);
        W.Write((ushort)t.Stream.Length);
        W.Write(t.Stream.ToArray());
    }

    public void Done(byte token, int status, int curCmd, long count) { W.Write(token); W.Write((ushort)status); W.Write((ushort)curCmd); W.Write(count); }
    public void EnvString(byte type, string value) => Token(0xE3, t => { t.W.Write(type); t.BVarChar(value); t.BVarChar(""); });
    public void EnvBytes(byte type, byte[] value, byte[] old) => Token(0xE3, t => { t.W.Write(type); t.W.Write((byte)value.Length); t.W.Write(value); t.W.Write((byte)old.Length); t.W.Write(old); });
    public void Error(string message) => Token(0xAA, t => { t.W.Write(50000); t.W.Write((byte)1); t.W.Write((byte)16); t.UsVarChar(message); t.BVarChar("TdsServer"); t.BVarChar(""); t.W.Write(1); });
}

/// <summary>One client connection, with its own SQLite connection (and so its own transaction).</summary>
class Session(TcpClient client) : IDisposable
{
    /// <summary>
    /// Only FMTONLY and NO_BROWSETABLE change the session. DATEFORMAT and NOCOUNT are matched and
    /// dropped, so NOCOUNT ON does not suppress row counts here as it does on SQL Server.
    /// </summary>
    const string SetOption = @"\s*\bSET\s+(DATEFORMAT|NOCOUNT|FMTONLY|NO_BROWSETABLE)\s+(\w+)\s*;?";
    static readonly DateTime Epoch = new(1900, 1, 1);
    readonly SqliteConnection db = Open();
    Stream net;
    bool browse, fmtOnly;
    long transaction;

    static SqliteConnection Open() { var c = new SqliteConnection(Program.ConnectionString); c.Open(); return c; }
    public void Dispose() { db.Dispose(); client?.Dispose(); }
    public void Run(string sql) { using var cmd = db.CreateCommand(); cmd.CommandText = sql; cmd.ExecuteNonQuery(); }

    public void Serve()
    {
        using (this)
            try
            {
                net = client.GetStream();
                while (true)
                {
                    var (type, data) = Receive();
                    var r = new BinaryReader(new MemoryStream(data));
                    var o = new Tokens();
                    if (type == 0x12) o.W.Write(PreLoginReply);
                    else if (type == 0x10) Login(r, o);
                    else if (type == 0x06) o.Done(0xFD, 0x20, 0, 0); // attention: acknowledged
                    else
                        try
                        {
                            r.BaseStream.Position = r.ReadInt32(); // ALL_HEADERS skipped
                            Request(type, r, o);
                        }
                        catch (Exception e) { o.Error(e.Message); o.Done(0xFD, 0x02, 0, 0); }
                    Send(o.Stream.ToArray());
                }
            }
            catch (EndOfStreamException) { }
            catch (IOException) { }
    }

    (byte, byte[]) Receive()
    {
        var data = new MemoryStream();
        var header = new byte[8];
        do
        {
            net.ReadExactly(header);
            var body = new byte[(header[2] << 8 | header[3]) - 8];
            net.ReadExactly(body);
            data.Write(body);
        } while ((header[1] & 1) == 0);
        return (header[0], data.ToArray());
    }

    void Send(byte[] data)
    {
        // Packets are always cut at 4096 bytes with SPID 0, whatever packet size the client asked
        // for at login, where SQL Server uses the negotiated size.
        byte id = 1;
        for (int at = 0; ; at += 4088, id++)
        {
            int n = Math.Min(4088, data.Length - at);
            bool last = at + n == data.Length;
            net.Write([4, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, 0, id, 0]);
            net.Write(data, at, n);
            if (last) return;
        }
    }

    // PRELOGIN options VERSION 11.0, ENCRYPTION 2 (not supported), INSTOPT 0, MARS 0.
    static readonly byte[] PreLoginReply = [0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, 0xFF, 11, 0, 0x0C, 0x38, 0, 0, 2, 0, 0];

    /// <summary>
    /// Any login is accepted. Only the database name is read; user, password and database are never
    /// checked, unlike SQL Server, which authenticates and refuses an unknown database.
    /// </summary>
    void Login(BinaryReader r, Tokens o)
    {
        r.BaseStream.Position = 68; // ibDatabase, cchDatabase
        int at = r.ReadUInt16(), length = r.ReadUInt16();
        r.BaseStream.Position = at;
        o.Token(0xAD, t => { t.W.Write((byte)1); t.W.Write(new byte[] { 0x74, 0, 0, 4 }); t.BVarChar("TdsServer"); t.W.Write(new byte[] { 11, 0, 0, 0 }); });
        o.EnvString(1, Str(r, length));
        o.EnvBytes(7, Tokens.Collation, []);
        o.Done(0xFD, 0, 0, 0);
    }

    static string Str(BinaryReader r, int chars) => Encoding.Unicode.GetString(r.ReadBytes(chars * 2));

    void Request(byte type, BinaryReader r, Tokens o)
    {
        if (type == 0x01) // SQL batch
            Execute(Str(r, (int)(r.BaseStream.Length - r.BaseStream.Position) / 2), [], o, false);
        else if (type == 0x0E) // transaction manager request
        {
            // Only begin (5), commit (7) and rollback (8) are handled, each mapped to a plain
            // SQLite statement. Save points and the other manager requests that SQL Server accepts
            // throw here.
            int request = r.ReadUInt16();
            var id = BitConverter.GetBytes(request == 5 ? ++transaction : transaction);
            if (request == 5) { Run("BEGIN"); o.EnvBytes(8, id, []); }
            else if (request == 7) { Run("COMMIT"); o.EnvBytes(9, [], id); }
            else if (request == 8) { Run("ROLLBACK"); o.EnvBytes(10, [], id); }
            else throw new NotSupportedException("TdsServer: transaction request " + request);
            o.Done(0xFD, 0, 0, 0);
        }
        else if (type == 0x03) // RPC: sp_executesql (ProcID 10) or a procedure by name
        {
            int nameLength = r.ReadUInt16();
            string proc = nameLength == 0xFFFF ? "#" + r.ReadUInt16() : Str(r, nameLength);
            r.ReadUInt16(); // option flags
            var args = new List<(string, object)>();
            while (r.BaseStream.Position < r.BaseStream.Length)
            {
                string name = Str(r, r.ReadByte());
                r.ReadByte(); // status flags
                args.Add((name, ReadValue(r)));
            }
            if (proc == "#10")
                Execute((string)args[0].Item2, args.Skip(2), o, false);
            else
            {
                using var cmd = db.CreateCommand();
                cmd.CommandText = "SELECT body FROM tds_procedures WHERE name = @name";
                cmd.Parameters.AddWithValue("@name", proc.Trim('[', ']'));
                var body = cmd.ExecuteScalar() as string ?? throw new Exception("Could not find stored procedure '" + proc + "'.");
                Execute(Regex.Replace(body, @"^\s*BEGIN\b|\bEND\s*;?\s*$", "", RegexOptions.IgnoreCase), args, o, true);
                // The return status is always 0 and no output parameters are sent back, where SQL
                // Server returns the procedure's RETURN value and its OUTPUT values.
                o.W.Write((byte)0x79); // RETURNSTATUS 0
                o.W.Write(0);
                o.Done(0xFE, 0, 0, 0);
            }
        }
        else throw new NotSupportedException("TdsServer: packet type " + type);
    }

    /// <summary>An RPC parameter's TYPE_INFO and value: the types SqlClient sends for GarbeVik's columns.</summary>
    static object ReadValue(BinaryReader r)
    {
        // Only INTN, FLTN, DATETIMN and NVARCHAR parameters are read. Any other parameter type
        // that SQL Server would accept throws NotSupportedException.
        byte type = r.ReadByte();
        if (type is 0x26 or 0x6D or 0x6F) // INTN, FLTN, DATETIMN
        {
            r.ReadByte();
            var b = r.ReadBytes(r.ReadByte());
            if (b.Length == 0) return DBNull.Value;
            if (type == 0x6D) return BitConverter.ToDouble(b);
            if (type == 0x6F) return Epoch.AddDays(BitConverter.ToInt32(b)).AddMilliseconds(BitConverter.ToUInt32(b, 4) / 0.3).ToString("yyyy-MM-dd HH:mm:ss.fff");
            return b.Length == 8 ? BitConverter.ToInt64(b) : BitConverter.ToInt32(b);
        }
        if (type != 0xE7) throw new NotSupportedException("TdsServer: parameter type 0x" + type.ToString("X2"));
        int max = r.ReadUInt16(); // NVARCHAR
        r.ReadBytes(5); // collation
        if (max != 0xFFFF)
        {
            int length = r.ReadUInt16();
            return length == 0xFFFF ? DBNull.Value : Str(r, length / 2);
        }
        if (r.ReadUInt64() == ulong.MaxValue) return DBNull.Value; // PLP, nvarchar(max)
        var text = new MemoryStream();
        for (int n; (n = r.ReadInt32()) > 0;) text.Write(r.ReadBytes(n));
        return Encoding.Unicode.GetString(text.ToArray());
    }

    /// <summary>Runs T-SQL: SET options before and after the statements are kept in the session.</summary>
    public void Execute(string sql, IEnumerable<(string, object)> args, Tokens o, bool inProc)
    {
        byte done = (byte)(inProc ? 0xFF : 0xFD);
        var create = Regex.Match(sql, @"^\s*CREATE\s+PROC(?:EDURE)?\s+\[?(\w+)\]?\s+AS\b(.*)$", RegexOptions.Singleline | RegexOptions.IgnoreCase);
        if (create.Success)
        {
            using var cmd = db.CreateCommand();
            cmd.CommandText = "INSERT INTO tds_procedures (name, body) VALUES (@name, @body)";
            cmd.Parameters.AddWithValue("@name", create.Groups[1].Value);
            cmd.Parameters.AddWithValue("@body", create.Groups[2].Value);
            cmd.ExecuteNonQuery();
            o.Done(done, 0, 0, 0);
            return;
        }
        Match m;
        while ((m = Regex.Match(sql, "^" + SetOption, RegexOptions.IgnoreCase)).Success) { SetSessionOption(m); sql = sql[m.Length..]; }
        var after = new List<Match>();
        while ((m = Regex.Match(sql, SetOption + @"\s*$", RegexOptions.IgnoreCase)).Success) { after.Insert(0, m); sql = sql[..m.Index]; }
        try
        {
            if (sql.Trim().Length == 0) { o.Done(done, 0, 0, 0); return; }
            using var cmd = db.CreateCommand();
            cmd.CommandText = Rewrite(sql);
            foreach (var (name, value) in args) cmd.Parameters.AddWithValue(name, value);
            using var reader = cmd.ExecuteReader();
            do
                if (reader.FieldCount > 0) o.Done(done, 0x11, 0xC1, WriteResult(reader, o)); // DONE_MORE | DONE_COUNT, SELECT
            while (reader.NextResult());
            int affected = reader.RecordsAffected;
            o.Done(done, affected >= 0 ? 0x10 : 0, 0, Math.Max(affected, 0));
        }
        finally { after.ForEach(SetSessionOption); }
    }

    void SetSessionOption(Match m)
    {
        bool on = m.Groups[2].Value.Equals("ON", StringComparison.OrdinalIgnoreCase);
        if (m.Groups[1].Value.Equals("FMTONLY", StringComparison.OrdinalIgnoreCase)) fmtOnly = on;
        if (m.Groups[1].Value.Equals("NO_BROWSETABLE", StringComparison.OrdinalIgnoreCase)) browse = on;
    }

    /// <summary>The T-SQL that GarbeVik sends, in SQLite's words. String literals stay as they are.</summary>
    static string Rewrite(string sql)
    {
        var parts = Regex.Split(sql, "('(?:[^']|'')*')"); // even: code, odd: literals
        for (int i = 0; i < parts.Length; i += 2)
        {
            var s = parts[i];
            if (i + 1 < parts.Length) s = Regex.Replace(s, @"\bN$", ""); // N'...'
            s = Regex.Replace(s, @"\bgetdate\(\)", "datetime('now','localtime')", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, "@@IDENTITY", "last_insert_rowid()", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"\bIDENT_CURRENT\(", "(SELECT seq FROM sqlite_sequence WHERE name = ", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"\bALTER\s+INDEX\s+ALL\s+ON\s+(\S+)\s+REBUILD\b", "REINDEX $1", RegexOptions.IgnoreCase);
            s = Regex.Replace(s, @"\bint\s+IDENTITY\s*\(\s*1\s*,\s*1\s*\)\s+(NOT\s+NULL\s+)?PRIMARY\s+KEY\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase);
            parts[i] = s;
        }
        return string.Concat(parts);
    }

    /// <summary>COLMETADATA (with TABNAME and COLINFO in browse mode) and the rows; returns the row count.</summary>
    int WriteResult(SqliteDataReader reader, Tokens o)
    {
        var schema = reader.GetSchemaTable().Rows.Cast<DataRow>().ToArray();
        var kinds = new char[schema.Length];
        o.W.Write((byte)0x81);
        o.W.Write((ushort)schema.Length);
        for (int i = 0; i < schema.Length; i++)
        {
            bool expression = schema[i]["BaseTableName"] is DBNull;
            string type = reader.GetDataTypeName(i).ToLowerInvariant();
            kinds[i] = type.Contains("int") ? (expression || type == "bigint" ? 'L' : 'I')
                : type is "float" or "real" or "double" or "decimal" or "numeric" or "money" ? 'F'
                : type.Contains("date") ? 'D' : 'S';
            o.W.Write(0u); // user type
            o.W.Write((ushort)(1 | (expression ? 0 : 8) | (schema[i]["IsAutoIncrement"] is true ? 0x10 : 0))); // nullable, updatable (SqlClient reads bit 3), identity
            // Every text column is described as nvarchar(8000), and every column is marked
            // nullable, unlike SQL Server, which reports each column's declared length and
            // nullability.
            if (kinds[i] == 'S') { o.W.Write((byte)0xE7); o.W.Write((ushort)8000); o.W.Write(Tokens.Collation); }
            else o.W.Write(kinds[i] switch { 'I' => new byte[] { 0x26, 4 }, 'L' => [0x26, 8], 'F' => [0x6D, 8], _ => [0x6F, 8] });
            o.BVarChar(reader.GetName(i));
        }
        if (browse)
        {
            var tables = schema.Select(c => c["BaseTableName"] as string).Where(t => t != null).Distinct().ToList();
            o.Token(0xA4, t => tables.ForEach(name => { t.W.Write((byte)1); t.UsVarChar(name); }));
            o.Token(0xA5, t =>
            {
                for (int i = 0; i < schema.Length; i++)
                {
                    int table = tables.IndexOf(schema[i]["BaseTableName"] as string) + 1;
                    var baseName = schema[i]["BaseColumnName"] as string;
                    bool renamed = table > 0 && baseName != reader.GetName(i);
                    t.W.Write((byte)(i + 1));
                    t.W.Write((byte)table);
                    t.W.Write((byte)((table == 0 ? 0x04 : 0) | (schema[i]["IsKey"] is true ? 0x08 : 0) | (renamed ? 0x20 : 0))); // expression, key, different name
                    if (renamed) t.BVarChar(baseName);
                }
            });
        }
        int rows = 0;
        while (!fmtOnly && reader.Read())
        {
            rows++;
            o.W.Write((byte)0xD1);
            for (int i = 0; i < schema.Length; i++)
            {
                object v = reader.GetValue(i);
                var inv = CultureInfo.InvariantCulture;
                if (v is DBNull) { if (kinds[i] == 'S') o.W.Write((ushort)0xFFFF); else o.W.Write((byte)0); }
                else if (kinds[i] == 'S') { var b = Encoding.Unicode.GetBytes(Convert.ToString(v, inv)); o.W.Write((ushort)b.Length); o.W.Write(b); }
                else if (kinds[i] == 'I') { o.W.Write((byte)4); o.W.Write(Convert.ToInt32(v, inv)); }
                else if (kinds[i] == 'L') { o.W.Write((byte)8); o.W.Write(Convert.ToInt64(v, inv)); }
                else if (kinds[i] == 'F') { o.W.Write((byte)8); o.W.Write(Convert.ToDouble(v, inv)); }
                else
                {
                    var d = DateTime.Parse(Convert.ToString(v, inv), inv);
                    o.W.Write((byte)8);
                    o.W.Write((d.Date - Epoch).Days);
                    o.W.Write((uint)Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3));
                }
            }
        }
        return rows;
    }
}
