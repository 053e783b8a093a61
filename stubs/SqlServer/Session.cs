// Stand-in for Microsoft SQL Server: one client connection. Reads TDS requests, runs them on its own MariaDB
// connection (so #temp tables, variables, transactions and LAST_INSERT_ID stay per client) and answers in TDS.
using System.Buffers.Binary;
using System.Collections.Concurrent;
using System.Data;
using System.Net.Sockets;
using System.Text;
using MySqlConnector;

namespace SqlServer;

public sealed class SqlError : Exception
{
    public int Number;
    public SqlError(int number, string msg) : base(msg) { Number = number; }
}

public sealed class Session
{
    readonly Stream net;
    readonly string connString;
    int packetSize = 4096;
    public MySqlConnection Db;
    readonly Executor exec;
    readonly BlockingCollection<(byte Type, byte Status, byte[] Data)> inbox = new();
    volatile int attnPending;
    int attnAcked;

    public Session(TcpClient client, string connString)
    {
        if (client != null)
        {
            client.NoDelay = true;
            net = client.GetStream();
        }
        this.connString = connString;
        exec = new Executor(this);
    }

    public void Run()
    {
        var reader = new Thread(ReadLoop) { IsBackground = true };
        reader.Start();
        try
        {
            foreach (var m in inbox.GetConsumingEnumerable())
            {
                if (m.Type == 0x06)
                {
                    // an attention already answered at the end of a request, or one that came between requests
                    if (attnAcked > 0) attnAcked--;
                    else { if (attnPending > 0) Interlocked.Decrement(ref attnPending); Ack(); }
                    continue;
                }
                Handle(m.Type, m.Status, m.Data);
            }
        }
        catch (IOException) { }
        catch (ObjectDisposedException) { }
        catch (Exception e) { Console.Error.WriteLine(e); }
        finally
        {
            try { Db?.Dispose(); } catch { }
            try { net.Dispose(); } catch { }
        }
    }

    void Ack()
    {
        var w = new TdsWriter();
        w.DoneToken(TdsWriter.Done, TdsWriter.DoneAttn, 0, 0);
        TdsWriter.Send(net, w.ToArray(), packetSize);
    }

    public bool Attention => attnPending > 0;

    public int Script(string text, TextWriter log) => exec.RunScript(text, log);

    void ReadLoop()
    {
        var hdr = new byte[8];
        var msg = new MemoryStream();
        byte type = 0, status = 0;
        try
        {
            while (true)
            {
                if (!ReadFull(hdr)) break;
                int len = BinaryPrimitives.ReadUInt16BigEndian(hdr.AsSpan(2)) - 8;
                var body = new byte[len];
                if (!ReadFull(body)) break;
                if (hdr[0] == 0x06)
                {
                    Interlocked.Increment(ref attnPending);
                    exec.Cancel();
                    inbox.Add((0x06, hdr[1], Array.Empty<byte>()));
                    continue;
                }
                if (msg.Length == 0) { type = hdr[0]; status = hdr[1]; }
                msg.Write(body);
                if ((hdr[1] & 0x01) != 0)
                {
                    inbox.Add((type, status, msg.ToArray()));
                    msg.SetLength(0);
                }
            }
        }
        catch (Exception) { }
        inbox.CompleteAdding();
    }

    bool ReadFull(byte[] buf)
    {
        int off = 0;
        while (off < buf.Length)
        {
            int n = net.Read(buf, off, buf.Length - off);
            if (n <= 0) return false;
            off += n;
        }
        return true;
    }

    void Handle(byte type, byte status, byte[] data)
    {
        var w = new TdsWriter();
        try
        {
            switch (type)
            {
                case 0x12: PreLogin(w); break;
                case 0x10: Login(w, data); break;
                case 0x01:
                    {
                        if ((status & 0x08) != 0 || (status & 0x10) != 0) exec.Reset(w);
                        var r = new TdsReader(data);
                        r.SkipAllHeaders();
                        var sql = Encoding.Unicode.GetString(data, r.Pos, data.Length - r.Pos);
                        exec.RunBatch(w, sql, null, TdsWriter.Done);
                        w.EndResponse(TdsWriter.Done);
                        break;
                    }
                case 0x03:
                    if ((status & 0x08) != 0 || (status & 0x10) != 0) exec.Reset(w);
                    exec.Rpc(w, data);
                    break;
                case 0x0E:
                    if ((status & 0x08) != 0 || (status & 0x10) != 0) exec.Reset(w);
                    exec.TransactionManager(w, data);
                    break;
                default:
                    w.Error(50000, 16, $"Unsupported TDS message type {type}");
                    w.DoneToken(TdsWriter.Done, TdsWriter.DoneError, 0, 0);
                    break;
            }
        }
        catch (Exception e) when (e is not IOException)
        {
            Console.Error.WriteLine(e);
            w.Error(50000, 16, e.Message);
            w.DoneToken(TdsWriter.Done, TdsWriter.DoneError, 0, 0);
        }
        if (attnPending > 0 && type != 0x12 && type != 0x10)
        {
            Interlocked.Decrement(ref attnPending);
            attnAcked++;
            w.DoneToken(TdsWriter.Done, TdsWriter.DoneAttn, 0, 0);
        }
        TdsWriter.Send(net, w.ToArray(), packetSize);
    }

    /// <summary>
    /// The answer offers no encryption, so the login and all later traffic stay plain TDS, while
    /// SQL Server itself can negotiate TLS at this step.
    /// </summary>
    void PreLogin(TdsWriter w)
    {
        // VERSION, ENCRYPTION = NOT_SUP, INSTOPT, THREADID, MARS, terminator
        var opts = new (byte Tok, byte[] Data)[]
        {
            (0x00, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }),
            (0x01, new byte[] { 0x02 }),
            (0x02, new byte[] { 0x00 }),
            (0x03, new byte[] { 0, 0, 0, 0 }),
            (0x04, new byte[] { 0x00 }),
        };
        int off = opts.Length * 5 + 1;
        foreach (var o in opts)
        {
            w.B(o.Tok);
            w.B((byte)(off >> 8)); w.B((byte)off);
            w.B((byte)(o.Data.Length >> 8)); w.B((byte)o.Data.Length);
            off += o.Data.Length;
        }
        w.B(0xFF);
        foreach (var o in opts) w.Bytes(o.Data);
    }

    void Login(TdsWriter w, byte[] d)
    {
        // Only the requested packet size and the database name are read from the login record. The
        // user name and password are never checked, where SQL Server authenticates the login. A
        // request for master or tempdb keeps the configured MariaDB database.
        int requested = BinaryPrimitives.ReadInt32LittleEndian(d.AsSpan(8));
        if (requested >= 512 && requested <= 32767) packetSize = requested;
        int ibDb = BinaryPrimitives.ReadUInt16LittleEndian(d.AsSpan(68));
        int cchDb = BinaryPrimitives.ReadUInt16LittleEndian(d.AsSpan(70));
        string db = cchDb > 0 ? Encoding.Unicode.GetString(d, ibDb, cchDb * 2) : null;
        var csb = new MySqlConnectionStringBuilder(connString);
        if (string.IsNullOrEmpty(db)) db = csb.Database;
        else if (!db.Equals("master", StringComparison.OrdinalIgnoreCase) && !db.Equals("tempdb", StringComparison.OrdinalIgnoreCase)) csb.Database = db;
        try
        {
            dbConnString = csb.ConnectionString;
            Db = Open(dbConnString);
        }
        catch (MySqlException e)
        {
            w.Error(4060, 11, $"Cannot open database \"{db}\" requested by the login. The login failed. ({e.Message})");
            w.DoneToken(TdsWriter.Done, TdsWriter.DoneError, 0, 0);
            return;
        }
        w.EnvString(1, db, "master");
        w.Error(5701, 0, $"Changed database context to '{db}'.", info: true);
        w.EnvBytes(7, TdsType.Collation, Array.Empty<byte>());
        w.EnvString(2, "us_english", "");
        w.LoginAck();
        w.EnvString(4, packetSize.ToString(), "4096");
        w.DoneToken(TdsWriter.Done, 0, 0, 0);
    }

    string dbConnString;

    public void Reopen()
    {
        try { Db.Dispose(); } catch { }
        Db = Open(dbConnString ?? connString);
    }

    public static MySqlConnection Open(string cs)
    {
        var b = new MySqlConnectionStringBuilder(cs)
        {
            AllowUserVariables = true,
            GuidFormat = MySqlGuidFormat.Char36,
            ConvertZeroDateTime = true,
            TreatTinyAsBoolean = true,
            DefaultCommandTimeout = 0,
            IgnoreCommandTransaction = true,
            AllowLoadLocalInfile = false,
            Pooling = false,
            CharacterSet = "utf8mb4",
            NoBackslashEscapes = true,   // the server runs with NO_BACKSLASH_ESCAPES, as T-SQL literals need
        };
        var c = new MySqlConnection(b.ConnectionString);
        c.Open();
        return c;
    }
}
