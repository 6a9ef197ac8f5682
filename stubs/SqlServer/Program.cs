// SQL Server stand-in (stubs/SqlServer): a small TDS 7.4 server on 127.0.0.1 that Mono's managed
// System.Data.SqlClient talks to unchanged. It runs each SQL batch, sp_executesql call and stored-procedure
// RPC on PostgreSQL through Npgsql, after a light translation of the T-SQL the program sends (Dialect.cs).
// No encryption, no authentication (any user and password are accepted); each request runs on a pooled
// PostgreSQL connection of its own (no transactions span requests: the program uses none).
// Start: dotnet SqlServer.dll <port> "<Npgsql connection string>"   (Initial Catalog picks the database)
using System.Data;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Npgsql;
using Npgsql.Schema;
using NpgsqlTypes;

var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
listener.Start();
Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + args[0]);
while (true)
{
    var client = await listener.AcceptTcpClientAsync();
    _ = Task.Run(() => new Session(client, args[1]).Run());
}

/// <summary>The tokens of a server answer, written little-endian into one buffer.</summary>
class TdsWriter
{
    public readonly MemoryStream Buf = new();
    public void B(int v) => Buf.WriteByte((byte)v);
    public void U16(int v) { B(v); B(v >> 8); }
    public void I32(long v) { U16((int)(v & 0xFFFF)); U16((int)(v >> 16)); }
    public void U64(ulong v) { I32((long)(v & 0xFFFFFFFF)); I32((long)(v >> 32)); }
    public void Bytes(byte[] b) => Buf.Write(b);
    public void BVarChar(string s) { B(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void USVarChar(string s) { U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void Plp(byte[] b) { U64((ulong)b.Length); if (b.Length > 0) { I32(b.Length); Bytes(b); } I32(0); }

    /// <summary>A token with a USHORT length in front of its body.</summary>
    public void Token(int token, Action<TdsWriter> body)
    {
        var t = new TdsWriter(); body(t);
        B(token); U16((int)t.Buf.Length); Bytes(t.Buf.ToArray());
    }
    public void Done(int token, int status, int curCmd, long rows) { B(token); U16(status); U16(curCmd); U64((ulong)Math.Max(rows, 0)); }
    public void Error(string msg, int number = 50000, int cls = 16) => Token(0xAA, t =>
    {
        t.I32(number); t.B(1); t.B(cls); t.USVarChar(msg.Length > 4000 ? msg[..4000] : msg);
        t.BVarChar("PGSTANDIN"); t.BVarChar(""); t.I32(1);
    });
}

/// <summary>One client connection: reads TDS messages and answers them.</summary>
class Session
{
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // Latin1_General CI_AS, LCID 1033
    const int DONE_MORE = 1, DONE_ERROR = 2, DONE_COUNT = 0x10, DONE_ATTN = 0x20;
    readonly TcpClient client;
    readonly Stream s;
    string pgConn;
    NpgsqlConnection db;
    int packetSize = 4096;
    bool fmtOnly, browse;

    public Session(TcpClient c, string pg) { client = c; s = c.GetStream(); pgConn = pg; c.NoDelay = true; }

    public void Run()
    {
        try
        {
            while (Read(out int type, out int status, out byte[] msg))
            {
                var w = new TdsWriter();
                if ((status & 0x08) != 0) fmtOnly = browse = false;   // RESETCONNECTION of a pooled connection
                switch (type)
                {
                    case 0x12: PreLogin(w); break;
                    case 0x10: Login(w, msg); break;
                    case 0x01: Batch(w, Encoding.Unicode.GetString(msg, BitConverter.ToInt32(msg, 0), msg.Length - BitConverter.ToInt32(msg, 0))); break;
                    case 0x03: Rpc(w, msg); break;
                    case 0x06: w.Done(0xFD, DONE_ATTN, 0, 0); break;
                    default: w.Error("unsupported TDS message " + type); w.Done(0xFD, DONE_ERROR, 0, 0); break;
                }
                Send(w.Buf.ToArray());
            }
        }
        catch (Exception e) when (e is IOException or SocketException or ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally { client.Dispose(); }
    }

    bool Read(out int type, out int status, out byte[] msg)
    {
        var all = new MemoryStream();
        var head = new byte[8];
        type = status = 0; msg = null;
        bool first = true;
        while (true)
        {
            if (!Fill(head)) return false;
            if (first) { type = head[0]; status = head[1]; first = false; }
            var body = new byte[(head[2] << 8 | head[3]) - 8];
            if (!Fill(body)) return false;
            all.Write(body);
            if ((head[1] & 1) != 0) break;
        }
        msg = all.ToArray();
        return true;
    }

    bool Fill(byte[] b)
    {
        for (int n = 0, r; n < b.Length; n += r)
            if ((r = s.Read(b, n, b.Length - n)) == 0) return false;
        return true;
    }

    void Send(byte[] data)
    {
        int chunk = packetSize - 8, id = 1;
        for (int off = 0; off < data.Length || off == 0; off += chunk)
        {
            int n = Math.Min(chunk, data.Length - off);
            var p = new byte[n + 8];
            p[0] = 4; p[1] = (byte)(off + n >= data.Length ? 1 : 0);
            p[2] = (byte)((n + 8) >> 8); p[3] = (byte)(n + 8); p[6] = (byte)id++;
            Array.Copy(data, off, p, 8, n);
            s.Write(p);
            if (data.Length == 0) break;
        }
    }

    static void PreLogin(TdsWriter w)
    {
        // options VERSION, ENCRYPTION (2 = not supported), INSTOPT, THREADID, MARS; then their data
        int[] lens = { 6, 1, 1, 0, 1 };
        int off = lens.Length * 5 + 1;
        for (int i = 0; i < lens.Length; i++) { w.B(i); w.B(off >> 8); w.B(off); w.B(0); w.B(lens[i]); off += lens[i]; }
        w.B(0xFF);
        w.Bytes(new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }); w.B(2); w.B(0); w.B(0);
    }

    void Login(TdsWriter w, byte[] m)
    {
        packetSize = Math.Clamp(BitConverter.ToInt32(m, 8), 512, 32767);
        string database = Encoding.Unicode.GetString(m, BitConverter.ToUInt16(m, 68), BitConverter.ToUInt16(m, 70) * 2);
        var csb = new NpgsqlConnectionStringBuilder(pgConn);
        if (database != "") csb.Database = database;
        pgConn = csb.ConnectionString;
        try { using var c = Connect(); }
        catch (Exception e)
        {
            w.Error("Login failed: " + e.Message, 18456, 14); w.Done(0xFD, DONE_ERROR, 0, 0); return;
        }
        w.Token(0xE3, t => { t.B(1); t.BVarChar(csb.Database); t.BVarChar("master"); });
        w.Token(0xE3, t => { t.B(7); t.B(5); t.Bytes(Collation); t.B(0); });
        w.Token(0xE3, t => { t.B(4); t.BVarChar(packetSize.ToString()); t.BVarChar("4096"); });
        w.Token(0xAD, t => { t.B(1); t.Bytes(new byte[] { 0x74, 0, 0, 4 }); t.BVarChar("Microsoft SQL Server"); t.Bytes(new byte[] { 15, 0, 0x07, 0xD0 }); });
        w.Done(0xFD, 0, 0, 0);
    }

    // ---- SQL batches and RPCs

    NpgsqlConnection Connect() { db = new NpgsqlConnection(pgConn); db.Open(); return db; }

    void Batch(TdsWriter w, string text)
    {
        long mark = w.Buf.Length;
        try
        {
            using var c = Connect();
            int pos = 0;
            foreach (System.Text.RegularExpressions.Match m in Dialect.SetOption.Matches(text))
            {
                Execute(w, text[pos..m.Index], null, false);
                bool on = m.Groups[2].Value.Equals("ON", StringComparison.OrdinalIgnoreCase);
                if (m.Groups[1].Value.Equals("FMTONLY", StringComparison.OrdinalIgnoreCase)) fmtOnly = on; else browse = on;
                pos = m.Index + m.Length;
            }
            Execute(w, text[pos..], null, false);
            w.Done(0xFD, 0, 0, 0);
        }
        catch (Exception e) { fmtOnly = browse = false; Fail(w, mark, e, 0xFD); }   // the batch's own SET ... OFF did not run
    }

    void Rpc(TdsWriter w, byte[] m)
    {
        long mark = w.Buf.Length;
        try
        {
            using var c = Connect();
            var r = new RpcReader(m, BitConverter.ToInt32(m, 0));
            string proc = r.ProcName();
            r.U16();                                            // option flags
            var pars = new List<(string name, object value)>();
            while (r.More) pars.Add(r.Param());
            if (proc == "sp_executesql")
            {
                string stmt = (string)pars[0].value;
                Execute(w, stmt, pars.Skip(2).ToList(), true);
            }
            else
            {
                var (sql, noRows) = Dialect.ProcCall(db, proc, pars.Select((p, i) => "$" + (i + 1)));
                Run(w, sql, pars.Select(p => p.value).ToList(), true, noRows, proc);
            }
            w.B(0x79); w.I32(0);                                // RETURNSTATUS 0
            w.Done(0xFE, 0, 0xE0, 0);
        }
        catch (Exception e) { Fail(w, mark, e, 0xFE); }
    }

    void Fail(TdsWriter w, long mark, Exception e, int doneToken)
    {
        w.Buf.SetLength(mark);
        w.Error(e is PostgresException pe ? pe.MessageText : e.Message);
        w.Done(doneToken, DONE_ERROR, 0, 0);
    }

    /// <summary>Translates one piece of T-SQL and runs it, writing its result sets.</summary>
    void Execute(TdsWriter w, string tsql, List<(string name, object value)> pars, bool inProc)
    {
        if (string.IsNullOrWhiteSpace(tsql) || Dialect.Use.IsMatch(tsql)) return;
        var t = Dialect.Translate(db, tsql, pars?.Select(p => p.name).ToList());
        Run(w, t.Sql, t.Order.Select(i => pars[i].value).ToList(), inProc, t.NoRows, tsql);
    }

    void Run(TdsWriter w, string sql, List<object> values, bool inProc, bool noRows, string original)
    {
        using var cmd = new NpgsqlCommand(sql, db);
        foreach (var v in values)
            cmd.Parameters.Add(v is string || v == null || v is DBNull
                ? new NpgsqlParameter { Value = v ?? DBNull.Value, NpgsqlDbType = NpgsqlDbType.Unknown }
                : new NpgsqlParameter { Value = v });
        int done = inProc ? 0xFF : 0xFD;
        if (noRows) { int n = cmd.ExecuteNonQuery(); w.Done(done, DONE_MORE | DONE_COUNT, 0xC3, n); return; }
        var behavior = (fmtOnly ? CommandBehavior.SchemaOnly : 0) | (browse ? CommandBehavior.KeyInfo : 0);
        using var r = cmd.ExecuteReader(behavior);
        var names = Dialect.Spellings(original);
        do
        {
            if (r.FieldCount == 0) continue;
            var cols = r.GetColumnSchema().Select(c => new Column(c, names)).ToList();
            WriteMetadata(w, cols);
            long rows = 0;
            if (!fmtOnly)
                while (r.Read())
                {
                    w.B(0xD1);
                    for (int i = 0; i < cols.Count; i++) cols[i].Write(w, r.IsDBNull(i) ? null : r.GetValue(i));
                    rows++;
                }
            w.Done(done, DONE_MORE | DONE_COUNT, 0xC1, rows);
        } while (r.NextResult());
        if (r.RecordsAffected >= 0) w.Done(done, DONE_MORE | DONE_COUNT, 0xC3, r.RecordsAffected);
    }

    void WriteMetadata(TdsWriter w, List<Column> cols)
    {
        w.B(0x81); w.U16(cols.Count);
        foreach (var c in cols) c.WriteMeta(w);
        if (!browse) return;
        // browse mode (SqlCommandBuilder, FillSchema): base tables and key columns
        var tables = cols.Where(c => c.Table != null).Select(c => c.Table).Distinct().ToList();
        w.Token(0xA4, t => { foreach (var tb in tables) { t.B(1); t.USVarChar(tb); } });
        w.Token(0xA5, t =>
        {
            for (int i = 0; i < cols.Count; i++)
            {
                var c = cols[i];
                int tn = c.Table == null ? 0 : tables.IndexOf(c.Table) + 1;
                bool differs = c.BaseName != null && !c.BaseName.Equals(c.Name, StringComparison.OrdinalIgnoreCase);
                t.B(i + 1); t.B(tn); t.B((c.Key ? 0x08 : 0) | (tn == 0 ? 0x04 : 0) | (differs ? 0x20 : 0));
                if (differs) t.BVarChar(c.BaseName);
            }
        });
    }
}

/// <summary>A result column: its TDS type and how its values are written.</summary>
class Column
{
    public string Name, Table, BaseName;
    public bool Key, Identity;
    readonly char kind;   // i int, b bit, s nvarchar, S nvarchar(max), d datetime2, n decimal, f float, x varbinary(max), g guid
    readonly int size, precision, scale;

    public Column(NpgsqlDbColumn c, Dictionary<string, string> names)
    {
        Name = names.GetValueOrDefault(c.ColumnName.ToLowerInvariant(), c.ColumnName);
        if (c.BaseTableName != null && c.TableOID != 0)
        {
            Table = names.GetValueOrDefault(c.BaseTableName, c.BaseTableName);
            BaseName = names.GetValueOrDefault(c.BaseColumnName ?? "", c.BaseColumnName);
        }
        Key = c.IsKey == true; Identity = c.IsAutoIncrement == true || c.IsIdentity == true;
        var t = c.DataType;
        if (t == typeof(int) || t == typeof(short) || t == typeof(long)) { kind = 'i'; size = t == typeof(int) ? 4 : t == typeof(short) ? 2 : 8; }
        else if (t == typeof(bool)) kind = 'b';
        else if (t == typeof(DateTime) || t == typeof(DateTimeOffset)) kind = 'd';
        else if (t == typeof(decimal)) { kind = 'n'; precision = c.NumericPrecision is > 0 and <= 38 ? c.NumericPrecision.Value : 38; scale = c.NumericScale ?? 10; }
        else if (t == typeof(double) || t == typeof(float)) { kind = 'f'; size = t == typeof(double) ? 8 : 4; }
        else if (t == typeof(byte[])) kind = 'x';
        else if (t == typeof(Guid)) kind = 'g';
        else { kind = c.ColumnSize is > 0 and <= 4000 && t == typeof(string) ? 's' : 'S'; size = (c.ColumnSize ?? 0) * 2; }
    }

    public void WriteMeta(TdsWriter w)
    {
        w.I32(0); w.U16(0x01 | 0x08 | (Identity ? 0x10 : 0));   // nullable, updatability unknown
        switch (kind)
        {
            case 'i': w.B(0x26); w.B(size); break;
            case 'b': w.B(0x68); w.B(1); break;
            case 'd': w.B(0x2A); w.B(7); break;
            case 'n': w.B(0x6A); w.B(17); w.B(precision); w.B(scale); break;
            case 'f': w.B(0x6D); w.B(size); break;
            case 'x': w.B(0xA5); w.U16(0xFFFF); break;
            case 'g': w.B(0x24); w.B(16); break;
            default: w.B(0xE7); w.U16(kind == 's' ? size : 0xFFFF); w.Bytes(Session.Collation); break;
        }
        w.BVarChar(Name.Length > 128 ? Name[..128] : Name);
    }

    public void Write(TdsWriter w, object v)
    {
        bool plp = kind is 'S' or 'x';
        if (v == null) { if (plp) w.U64(ulong.MaxValue); else if (kind == 's') w.U16(0xFFFF); else w.B(0); return; }
        switch (kind)
        {
            case 'i': w.B(size); var l = Convert.ToInt64(v); for (int i = 0; i < size; i++) w.B((int)(l >> (8 * i))); break;
            case 'b': w.B(1); w.B((bool)v ? 1 : 0); break;
            case 'd':
                var d = v is DateTimeOffset o ? o.LocalDateTime : v is DateTime dt && dt.Kind == DateTimeKind.Utc ? dt.ToLocalTime() : (DateTime)v;
                w.B(8); long ticks = d.TimeOfDay.Ticks;
                for (int i = 0; i < 5; i++) w.B((int)(ticks >> (8 * i)));
                int days = (int)(d.Date - DateTime.MinValue).TotalDays; w.B(days); w.B(days >> 8); w.B(days >> 16); break;
            case 'n':
                var m = Math.Round((decimal)v, scale);
                var mag = System.Numerics.BigInteger.Abs(new System.Numerics.BigInteger(m * (decimal)Math.Pow(10, scale)));
                w.B(17); w.B(m < 0 ? 0 : 1);
                var bytes = mag.ToByteArray(); Array.Resize(ref bytes, 16); w.Bytes(bytes); break;
            case 'f': w.B(size); w.Bytes(size == 8 ? BitConverter.GetBytes(Convert.ToDouble(v)) : BitConverter.GetBytes(Convert.ToSingle(v))); break;
            case 'x': w.Plp((byte[])v); break;
            case 'g': w.B(16); w.Bytes(((Guid)v).ToByteArray()); break;
            default:
                var b = Encoding.Unicode.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                if (kind == 'S') w.Plp(b); else { w.U16(b.Length); w.Bytes(b); }
                break;
        }
    }
}

/// <summary>Reads an RPC request: the procedure and its parameters with their values.</summary>
class RpcReader
{
    readonly byte[] m;
    int p;
    public RpcReader(byte[] msg, int start) { m = msg; p = start; }
    public bool More => p < m.Length && m[p] != 0x80 && m[p] != 0xFF;
    int B() => m[p++];
    public int U16() { int v = BitConverter.ToUInt16(m, p); p += 2; return v; }
    int I32() { int v = BitConverter.ToInt32(m, p); p += 4; return v; }
    byte[] Take(int n) { var b = m[p..(p + n)]; p += n; return b; }
    string Str(int chars) => Encoding.Unicode.GetString(Take(chars * 2));

    public string ProcName()
    {
        int n = U16();
        if (n != 0xFFFF) return Str(n).Replace("[", "").Replace("]", "");
        int id = U16();
        return id == 10 ? "sp_executesql" : throw new NotSupportedException("RPC procedure id " + id);
    }

    public (string, object) Param()
    {
        string name = Str(B());
        B();                                                    // status flags (no output parameters are used)
        int type = B();
        switch (type)
        {
            case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:   // INTN BITN FLTN MONEYN DATETIMN GUID
                {
                    B(); int n = B();
                    if (n == 0) return (name, null);
                    var b = Take(n);
                    return (name, type switch
                    {
                        0x26 => n == 1 ? b[0] : n == 2 ? BitConverter.ToInt16(b) : n == 4 ? BitConverter.ToInt32(b) : (object)BitConverter.ToInt64(b),
                        0x68 => b[0] != 0,
                        0x6D => n == 4 ? BitConverter.ToSingle(b) : (object)BitConverter.ToDouble(b),
                        0x6E => (n == 4 ? BitConverter.ToInt32(b) : ((long)BitConverter.ToInt32(b) << 32) | BitConverter.ToUInt32(b, 4)) / 10000m,
                        0x6F => n == 4 ? new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2))
                                       : new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b)).AddTicks((BitConverter.ToUInt32(b, 4) * 100000L + 1) / 3),
                        _ => new Guid(b),
                    });
                }
            case 0x6A: case 0x6C:                                // DECIMALN NUMERICN
                {
                    B(); B(); int scale = B(); int n = B();
                    if (n == 0) return (name, null);
                    bool pos = B() == 1;
                    var mag = new System.Numerics.BigInteger(Take(n - 1), isUnsigned: true);
                    var d = (decimal)mag / (decimal)Math.Pow(10, scale);
                    return (name, pos ? d : -d);
                }
            case 0x28: case 0x29: case 0x2A: case 0x2B:          // DATE TIME DATETIME2 DATETIMEOFFSET
                {
                    int scale = type == 0x28 ? 0 : B(); int n = B();
                    if (n == 0) return (name, null);
                    var b = Take(n);
                    int tlen = type == 0x28 ? 0 : scale <= 2 ? 3 : scale <= 4 ? 4 : 5;
                    long t = 0; for (int i = tlen - 1; i >= 0; i--) t = t << 8 | b[i];
                    var time = TimeSpan.FromTicks(t * (long)Math.Pow(10, 7 - scale));
                    if (type == 0x29) return (name, time);
                    var date = DateTime.MinValue.AddDays(b[tlen] | b[tlen + 1] << 8 | b[tlen + 2] << 16).Add(time);
                    return (name, type == 0x2B ? new DateTimeOffset(date, TimeSpan.Zero).ToOffset(TimeSpan.FromMinutes(BitConverter.ToInt16(b, tlen + 3))) : date);
                }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:   // (N)VARCHAR (N)CHAR VARBINARY BINARY
                {
                    int max = U16();
                    bool text = type != 0xA5 && type != 0xAD;
                    if (text) Take(5);
                    byte[] b;
                    if (max == 0xFFFF) b = Plp();
                    else { int n = U16(); b = n == 0xFFFF ? null : Take(n); }
                    return (name, b == null ? null : !text ? b : Decode(type, b));
                }
            case 0x23: case 0x63: case 0x22:                     // TEXT NTEXT IMAGE
                {
                    I32(); if (type != 0x22) Take(5);
                    int n = I32();
                    if (n == -1) return (name, null);
                    var b = Take(n);
                    return (name, type == 0x22 ? b : Decode(type, b));
                }
            default: throw new NotSupportedException("parameter type 0x" + type.ToString("X2"));
        }
    }

    static string Decode(int type, byte[] b) => type is 0xE7 or 0xEF or 0x63 ? Encoding.Unicode.GetString(b) : Encoding.Latin1.GetString(b);

    byte[] Plp()
    {
        ulong total = BitConverter.ToUInt64(m, p); p += 8;
        if (total == ulong.MaxValue) return null;
        var all = new MemoryStream();
        for (int n; (n = I32()) != 0;) all.Write(Take(n));
        return all.ToArray();
    }
}
