// Stand-in for Microsoft SQL Server: runs batches, RPC calls and transaction requests on MariaDB and writes the
// answers (result sets with SQL Server column types, row counts, return values, errors) as TDS tokens.
using System.Text.RegularExpressions;
using MySqlConnector;

namespace SqlServer;

sealed class ReturnSignal : Exception
{
    public int Value;
    public ReturnSignal(int v) { Value = v; }
}

public sealed class Executor
{
    readonly Session s;
    bool nocount;
    int trancount;
    long lastRowCount;
    long tranId;
    readonly HashSet<string> savepoints = new(StringComparer.OrdinalIgnoreCase);
    volatile MySqlCommand current;
    readonly Dictionary<int, string> prepared = new();
    int nextHandle = 1;
    static readonly object setupLock = new();
    static bool setupDone;

    public Executor(Session s) { this.s = s; }

    // A MariaDB connection lost (server restarted) is opened again for the next statement.
    MySqlConnection Db
    {
        get
        {
            if (s.Db.State != System.Data.ConnectionState.Open) s.Reopen();
            return s.Db;
        }
    }

    public void Cancel()
    {
        try { current?.Cancel(); } catch { }
    }

    // Reset of a pooled connection: what the last user left goes.
    public void Reset(TdsWriter w)
    {
        if (s.Db == null) return;
        Db.ResetConnectionAsync().GetAwaiter().GetResult();
        nocount = false;
        trancount = 0;
        savepoints.Clear();
        prepared.Clear();
        w.EnvBytes(18, Array.Empty<byte>(), Array.Empty<byte>());
    }

    void EnsureSetup()
    {
        if (setupDone) return;
        lock (setupLock)
        {
            if (setupDone) return;
            using (var c = new MySqlCommand("SELECT COUNT(*) FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = 'tsql_date'", Db))
                if (Convert.ToInt64(c.ExecuteScalar()) == 0)
                {
                    using var m = new MySqlCommand("SET @__mode = @@sql_mode; SET sql_mode = ''", Db); m.ExecuteNonQuery();
                    using var f = new MySqlCommand(Functions.TsqlDate, Db); f.ExecuteNonQuery();
                    using var b = new MySqlCommand("SET sql_mode = @__mode", Db); b.ExecuteNonQuery();
                }
            using (var t = new MySqlCommand(Procedures.Setup, Db)) t.ExecuteNonQuery();
            setupDone = true;
        }
    }

    // ------------------------------------------------------------------ batches

    sealed class Ctx
    {
        public List<RpcParam> Params;
        public byte DoneToken;
        public Translator Tr;
    }

    public void RunBatch(TdsWriter w, string sql, List<RpcParam> ps, byte doneToken)
    {
        EnsureSetup();
        var ctx = new Ctx { Params = ps ?? new List<RpcParam>(), DoneToken = doneToken, Tr = new Translator() };
        foreach (var p in ctx.Params) if (p.IsString) ctx.Tr.StringParams.Add(Name(p.Name));
        List<Stmt> stmts;
        try
        {
            stmts = Batch.Parse(sql);
        }
        catch (Exception e)
        {
            WriteError(w, doneToken, 102, "Incorrect syntax: " + e.Message, sql, null);
            return;
        }
        try
        {
            foreach (var st in stmts)
            {
                if (s.Attention) return;
                Exec(w, st, ctx);
            }
        }
        catch (ReturnSignal) { }
        catch (SqlError e)
        {
            // The first error ends the whole batch here, even errors such as 2627, 547 or 515,
            // which SQL Server by default treats as ending only their statement before going on
            // with the next; a procedure run by CallProc likewise stops at its first error.
            WriteError(w, doneToken, e.Number, e.Message, sql, null);
        }
    }

    static string Name(string n) => string.IsNullOrEmpty(n) ? n : (n.StartsWith("@") ? n : "@" + n);

    void Exec(TdsWriter w, Stmt st, Ctx ctx)
    {
        switch (st)
        {
            case BlockStmt b:
                foreach (var x in b.Body) Exec(w, x, ctx);
                break;
            case IfStmt i:
                if (Condition(i.Cond, ctx)) Exec(w, i.Then, ctx);
                else if (i.Else != null) Exec(w, i.Else, ctx);
                break;
            case WhileStmt wh:
                while (Condition(wh.Cond, ctx) && !s.Attention) Exec(w, wh.Body, ctx);
                break;
            case TryStmt t:
                {
                    var mark = w.Length;
                    try { Exec(w, t.Try, ctx); }
                    catch (SqlError e)
                    {
                        using (var c = Command("SET @__error_message = @m, @__error_number = @n", ctx, false))
                        {
                            c.Parameters.AddWithValue("@m", e.Message);
                            c.Parameters.AddWithValue("@n", e.Number);
                            c.ExecuteNonQuery();
                        }
                        Exec(w, t.Catch, ctx);
                    }
                    break;
                }
            case ReturnStmt r:
                {
                    var v = Translator.Trim(r.Value);
                    int value = v.Count == 0 ? 0 : Convert.ToInt32(Scalar("SELECT " + ctx.Tr.Expression(v), ctx) ?? 0);
                    throw new ReturnSignal(value);
                }
            case SimpleStmt ss:
                Simple(w, ss, ctx);
                break;
        }
    }

    bool Condition(List<Node> cond, Ctx ctx)
    {
        var v = Scalar("SELECT CASE WHEN " + ctx.Tr.Expression(cond) + " THEN 1 ELSE 0 END", ctx);
        return Convert.ToInt32(v) == 1;
    }

    object Scalar(string sql, Ctx ctx)
    {
        using var c = Command(Fill(sql), ctx, true);
        try
        {
            var v = c.ExecuteScalar();
            return v is DBNull ? null : v;
        }
        catch (MySqlException e) { throw Map(e, sql); }
    }

    void Simple(TdsWriter w, SimpleStmt ss, Ctx ctx)
    {
        Translated t;
        try { t = ctx.Tr.Statement(ss.Nodes); }
        catch (Exception e) when (e is not SqlError)
        {
            throw new SqlError(102, $"Incorrect syntax ({e.Message}) near '{Lexer.Render(ss.Nodes).Trim()}'");
        }
        switch (t.Act)
        {
            case Act.None:
                return;
            case Act.NoCount:
                nocount = t.On;
                return;
            case Act.Begin:
                if (trancount == 0) { Run("START TRANSACTION", ctx); w.EnvBytes(8, BitConverter.GetBytes(++tranId), Array.Empty<byte>()); }
                trancount++;
                return;
            case Act.Commit:
                if (trancount == 0) throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                if (--trancount == 0) { Run("COMMIT", ctx); savepoints.Clear(); w.EnvBytes(9, Array.Empty<byte>(), BitConverter.GetBytes(tranId)); }
                return;
            case Act.Rollback:
                if (t.Name != null && savepoints.Contains(t.Name)) { Run($"ROLLBACK TO SAVEPOINT `{t.Name}`", ctx); return; }
                if (trancount == 0) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
                RollbackAll(w, ctx);
                return;
            case Act.Save:
                // No trancount check is made before the savepoint, while SQL Server refuses SAVE
                // TRANSACTION outside a transaction with error 628.
                Run($"SAVEPOINT `{t.Name}`", ctx);
                savepoints.Add(t.Name);
                return;
            case Act.Print:
                {
                    var msg = Scalar("SELECT " + Lexer.Render(t.Expr), ctx)?.ToString() ?? "";
                    w.Error(0, 0, msg, info: true);
                    return;
                }
            case Act.Raise:
                {
                    var msg = Scalar("SELECT " + Lexer.Render(t.Expr), ctx)?.ToString() ?? "";
                    // The error always has number 50000, and when written it gets severity 16,
                    // whatever the statement named; SQL Server keeps a THROW's own number and
                    // treats a RAISERROR of severity 10 or less as an information message that
                    // ends nothing.
                    throw new SqlError(50000, msg);
                }
            case Act.DynExec:
                {
                    var text = Scalar("SELECT " + Lexer.Render(t.Expr), ctx)?.ToString() ?? "";
                    // A RETURN in the dynamic text throws ReturnSignal past this loop, so it also
                    // ends the calling batch or procedure; in SQL Server a RETURN inside EXEC of a
                    // string ends only that dynamic batch.
                    foreach (var st in Batch.Parse(text)) Exec(w, st, new Ctx { Params = new(), DoneToken = ctx.DoneToken, Tr = new Translator() });
                    return;
                }
            case Act.Exec:
                ExecFromBatch(w, t, ctx);
                return;
        }
        foreach (var q in t.Sql) Query(w, q, t.Verb, ctx);
        if (t.Verb is "CREATE" or "ALTER" or "DROP") SchemaChanged();
    }

    void RollbackAll(TdsWriter w, Ctx ctx)
    {
        Run("ROLLBACK", ctx);
        trancount = 0;
        savepoints.Clear();
        w.EnvBytes(10, Array.Empty<byte>(), BitConverter.GetBytes(tranId));
    }

    void Run(string sql, Ctx ctx)
    {
        using var c = Command(sql, ctx, false);
        try { c.ExecuteNonQuery(); }
        catch (MySqlException e) { throw Map(e, sql); }
    }

    string Fill(string sql) => sql.Replace("__ROWCOUNT__", lastRowCount.ToString()).Replace("__TRANCOUNT__", trancount.ToString());

    static readonly bool Trace = Environment.GetEnvironmentVariable("EXCISE_SQL_TRACE") == "1";

    MySqlCommand Command(string sql, Ctx ctx, bool withParams)
    {
        if (Trace) Console.Error.WriteLine("[trace] " + sql);
        var c = new MySqlCommand(sql, Db) { CommandTimeout = 0 };
        if (withParams && ctx?.Params != null)
            foreach (var p in ctx.Params)
            {
                if (p.Output || string.IsNullOrEmpty(p.Name)) continue;
                c.Parameters.Add(new MySqlParameter(Name(p.Name), Translator.DateParam(p.Value) ?? DBNull.Value));
            }
        return c;
    }

    static readonly Regex Percent = new(@" LIMIT __TOPPERCENT_([0-9.]+)__");

    // One MariaDB statement: its result sets and its DONE.
    void Query(TdsWriter w, string sql, string verb, Ctx ctx)
    {
        sql = Fill(sql);
        var pm = Percent.Match(sql);
        if (pm.Success)
        {
            // TOP n PERCENT: count the rows first
            var inner = sql.Remove(pm.Index, pm.Length);
            var total = Convert.ToDouble(Scalar("SELECT COUNT(*) FROM (" + inner + ") __pct", ctx));
            var n = (long)Math.Ceiling(total * double.Parse(pm.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture) / 100.0);
            sql = inner.Insert(pm.Index, " LIMIT " + n);
        }
        LoadBigints();
        using var c = Command(sql, ctx, true);
        current = c;
        try
        {
            using var r = c.ExecuteReader();
            bool any = false;
            do
            {
                if (r.FieldCount > 0)
                {
                    any = true;
                    long rows = Results(w, r, ctx.DoneToken);
                    lastRowCount = rows;
                }
            } while (r.NextResult());
            if (!any)
            {
                long n = r.RecordsAffected;
                bool dml = verb is "INSERT" or "UPDATE" or "DELETE" or "MERGE";
                lastRowCount = n < 0 ? 0 : n;
                int curCmd = verb switch { "INSERT" => 0xC3, "UPDATE" => 0xC5, "DELETE" => 0xC4, _ => 0 };
                int status = TdsWriter.DoneMore | (dml && !nocount ? TdsWriter.DoneCount : 0) | (trancount > 0 ? TdsWriter.DoneInxact : 0);
                w.DoneToken(ctx.DoneToken, status, curCmd, dml ? lastRowCount : 0);
            }
        }
        catch (MySqlException e)
        {
            throw Map(e, sql);
        }
        finally { current = null; }
    }

    SqlError Map(MySqlException e, string sql)
    {
        Console.Error.WriteLine($"[sql] error {e.Number}: {e.Message}\n  {(sql.Length > 2000 ? sql.Substring(0, 2000) + " ..." : sql)}");
        int n = e.Number switch
        {
            1062 => 2627,
            1146 => 208,
            1054 => 207,
            1048 or 1364 => 515,
            1451 or 1452 => 547,
            1213 => 1205,
            1205 => 1222,
            1064 => 102,
            1305 => 2812,
            1406 or 1265 => 8152,
            1292 or 1366 => 245,
            1317 => 3617,
            1644 => 50000,
            1050 => 2714,
            _ => 50000
        };
        // Only the number is translated: the message stays MariaDB's own text rather than SQL
        // Server's wording, and a MariaDB number with no entry above becomes 50000.
        return new SqlError(n, e.Message);
    }

    void WriteError(TdsWriter w, byte doneToken, int number, string msg, string tsql, string proc)
    {
        // Every error goes out with severity 16, where SQL Server sends each error's own class,
        // such as 14 for 2627 or 13 for 1205.
        if (number != 3617) w.Error(number, 16, msg, proc ?? "");
        w.DoneToken(doneToken, TdsWriter.DoneError | TdsWriter.DoneMore, 0, 0);
    }

    // ------------------------------------------------------------------ result sets

    long Results(TdsWriter w, MySqlDataReader r, byte doneToken)
    {
        var schema = r.GetColumnSchema();
        var rows = new List<object[]>();
        while (r.Read())
        {
            var v = new object[r.FieldCount];
            for (int i = 0; i < v.Length; i++)
            {
                try { v[i] = r.GetValue(i); }
                catch (FormatException) { v[i] = r.GetString(i); }
                catch (InvalidCastException) { v[i] = r.GetString(i); }
            }
            rows.Add(v);
            if (s.Attention) break;
        }
        var cols = new List<Col>();
        for (int i = 0; i < schema.Count; i++) cols.Add(ColumnOf(schema[i], rows, i));
        w.ColMetadata(cols);
        foreach (var row in rows) w.Row(cols, row);
        w.DoneToken(doneToken, TdsWriter.DoneMore | (nocount ? 0 : TdsWriter.DoneCount) | (trancount > 0 ? TdsWriter.DoneInxact : 0), 0xC1, rows.Count);
        return rows.Count;
    }

    static HashSet<string> bigints;
    static readonly object bigintLock = new();
    public static void SchemaChanged() { lock (bigintLock) bigints = null; }

    // The table columns that are bigint; read before a query runs (the connection is busy while its reader is open).
    void LoadBigints()
    {
        if (bigints != null) return;
        var set = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        using (var c = new MySqlCommand("SELECT TABLE_NAME, COLUMN_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND DATA_TYPE = 'bigint'", Db))
        using (var r = c.ExecuteReader())
            while (r.Read()) set.Add(r.GetString(0) + "." + r.GetString(1));
        lock (bigintLock) bigints = set;
    }

    // Is the column a bigint column of a table (not an expression or a derived table's column)?
    static bool BigintColumn(System.Data.Common.DbColumn dc)
    {
        if (string.IsNullOrEmpty(dc.BaseColumnName) || string.IsNullOrEmpty(dc.BaseTableName)) return false;
        // temporary tables are not in information_schema: their bigint columns stay bigint
        var set = bigints;
        return set == null || set.Contains(dc.BaseTableName + "." + dc.BaseColumnName) || dc.BaseTableName.StartsWith("#");
    }

    static readonly Regex ExprName = new(@"[()'+\-*/ ,]|^\d+$|^NULL$", RegexOptions.IgnoreCase);

    // MariaDB column -> the SQL Server type the same column would have.
    Col ColumnOf(System.Data.Common.DbColumn dc, List<object[]> rows, int i)
    {
        var mc = (MySqlDbColumn)dc;
        var c = new Col { Name = dc.ColumnName, Nullable = dc.AllowDBNull ?? true };
        bool expression = string.IsNullOrEmpty(dc.BaseColumnName);
        if (expression && ExprName.IsMatch(c.Name ?? "")) c.Name = "";
        int size = dc.ColumnSize ?? 0;
        switch (mc.ProviderType)
        {
            case MySqlDbType.Bool: c.Type = TdsType.BitN; c.Len = 1; break;
            case MySqlDbType.Bit: if (size <= 1) { c.Type = TdsType.BitN; c.Len = 1; } else { c.Type = TdsType.IntN; c.Len = 8; } break;
            case MySqlDbType.UByte: c.Type = TdsType.IntN; c.Len = 1; break;
            case MySqlDbType.Byte: case MySqlDbType.Int16: case MySqlDbType.Year: c.Type = TdsType.IntN; c.Len = 2; break;
            case MySqlDbType.UInt16: case MySqlDbType.Int24: case MySqlDbType.UInt24: case MySqlDbType.Int32: c.Type = TdsType.IntN; c.Len = 4; break;
            case MySqlDbType.UInt32: c.Type = TdsType.IntN; c.Len = 8; break;
            case MySqlDbType.Int64: case MySqlDbType.UInt64:
                c.Type = TdsType.IntN; c.Len = 8;
                // COUNT(*), ROW_NUMBER(), CAST(x AS SIGNED), literals: int in SQL Server; bigint columns stay bigint
                if (!BigintColumn(dc) && rows.All(r => r[i] is DBNull || Convert.ToDecimal(r[i]) is >= int.MinValue and <= int.MaxValue)) c.Len = 4;
                break;
            case MySqlDbType.Decimal: case MySqlDbType.NewDecimal:
                // SUM(int) comes as DECIMAL(n,0) from MariaDB, int from SQL Server (numeric(38,0) stays numeric)
                if (expression && (dc.NumericScale ?? 0) == 0 && (dc.NumericPrecision ?? 0) != 38
                    && rows.All(r => r[i] is DBNull || Convert.ToDecimal(r[i]) is >= int.MinValue and <= int.MaxValue))
                { c.Type = TdsType.IntN; c.Len = 4; break; }
                {
                    int p = Math.Min(38, Math.Max(1, dc.NumericPrecision ?? 18));
                    int sc = Math.Min(Math.Max(0, dc.NumericScale ?? 0), p);
                    c.Type = TdsType.DecimalN; c.Prec = (byte)p; c.Scale = (byte)sc; c.Len = 17;
                    break;
                }
            case MySqlDbType.Double: c.Type = TdsType.FltN; c.Len = 8; break;
            case MySqlDbType.Float: c.Type = TdsType.FltN; c.Len = 4; break;
            case MySqlDbType.DateTime: case MySqlDbType.Timestamp: case MySqlDbType.Newdate: c.Type = TdsType.DateTimeN; c.Len = 8; break;
            case MySqlDbType.Date: c.Type = TdsType.DateN; break;
            case MySqlDbType.Time: c.Type = TdsType.TimeN; c.Scale = 7; break;
            case MySqlDbType.Guid: c.Type = TdsType.Guid; c.Len = 16; break;
            case MySqlDbType.Binary: case MySqlDbType.VarBinary: case MySqlDbType.TinyBlob: case MySqlDbType.Blob:
            case MySqlDbType.MediumBlob: case MySqlDbType.LongBlob:
                c.Type = TdsType.BigVarBinary; c.Len = size > 0 && size <= 8000 && mc.ProviderType is MySqlDbType.Binary or MySqlDbType.VarBinary ? size : 0xFFFF;
                break;
            case MySqlDbType.Null: c.Type = TdsType.IntN; c.Len = 4; break;
            default:
                c.Type = TdsType.NVarChar;
                c.Len = size > 0 && size <= 4000 && mc.ProviderType is not (MySqlDbType.Text or MySqlDbType.MediumText or MySqlDbType.LongText or MySqlDbType.TinyText or MySqlDbType.JSON) ? size * 2 : 0xFFFF;
                break;
        }
        return c;
    }

    // ------------------------------------------------------------------ RPC

    public void Rpc(TdsWriter w, byte[] data)
    {
        EnsureSetup();
        var r = new TdsReader(data);
        r.SkipAllHeaders();
        while (!r.End)
        {
            string name;
            int procId = 0;
            int nl = r.U16();
            if (nl == 0xFFFF) { procId = r.U16(); name = null; }
            else name = r.Unicode(nl);
            r.U16(); // option flags
            var ps = new List<RpcParam>();
            while (!r.End && data[r.Pos] != 0xFF && data[r.Pos] != 0x80 && data[r.Pos] != 0xFE) ps.Add(r.Param());
            if (!r.End) r.B();
            bool more = !r.End;
            name = procId switch
            {
                10 => "sp_executesql", 11 => "sp_prepare", 12 => "sp_execute", 13 => "sp_prepexec", 15 => "sp_unprepare",
                _ => name ?? $"proc{procId}"
            };
            OneRpc(w, name, ps);
            if (!more) break;
        }
        w.EndResponse(TdsWriter.DoneProc);
    }

    void OneRpc(TdsWriter w, string name, List<RpcParam> ps)
    {
        var proc = name.Split('.')[^1].Trim('[', ']');
        int status = 0;
        var outputs = new List<(int Ordinal, RpcParam P, object Value)>();
        try
        {
            switch (proc.ToLowerInvariant())
            {
                case "sp_executesql":
                    {
                        var sql = ps.Count > 0 ? ps[0].Value?.ToString() ?? "" : "";
                        // @stmt, then @params (the declarations) when there are parameters, then the values
                        var values = ps.Skip(1).ToList();
                        if (values.Count > 0 && values[0].IsString && (values[0].Name is null or "" || values[0].Name.Equals("@params", StringComparison.OrdinalIgnoreCase))
                            && (values[0].Value is DBNull || LooksLikeDecl(values[0].Value?.ToString() ?? "")))
                            values.RemoveAt(0);
                        ExecuteWithParams(w, sql, values, ps, outputs);
                        break;
                    }
                case "sp_prepexec":
                    {
                        var sql = ps[2].Value?.ToString() ?? "";
                        int h = nextHandle++;
                        prepared[h] = sql;
                        outputs.Add((0, ps[0], h));
                        ExecuteWithParams(w, sql, ps.Skip(3).ToList(), ps, outputs);
                        break;
                    }
                case "sp_prepare":
                    {
                        int h = nextHandle++;
                        prepared[h] = ps[2].Value?.ToString() ?? "";
                        outputs.Add((0, ps[0], h));
                        break;
                    }
                case "sp_execute":
                    {
                        var sql = prepared[Convert.ToInt32(ps[0].Value)];
                        ExecuteWithParams(w, sql, ps.Skip(1).ToList(), ps, outputs);
                        break;
                    }
                case "sp_unprepare":
                    prepared.Remove(Convert.ToInt32(ps[0].Value));
                    break;
                default:
                    status = CallProc(w, proc, ps.Select(p => new Arg { Name = p.Name, Value = p.Value, Output = p.Output, P = p }).ToList(), outputs, ps);
                    break;
            }
        }
        catch (ReturnSignal rs) { status = rs.Value; }
        catch (SqlError e)
        {
            WriteError(w, TdsWriter.DoneInProc, e.Number, e.Message, null, proc);
            status = -6;
        }
        w.ReturnStatus(status);
        foreach (var o in outputs) ReturnValue(w, o.Ordinal, o.P, o.Value);
        w.DoneToken(TdsWriter.DoneProc, TdsWriter.DoneMore | (trancount > 0 ? TdsWriter.DoneInxact : 0), 0, 0);
    }

    static bool LooksLikeDecl(string s) => Regex.IsMatch(s, @"^\s*@\w+\s+\w+");

    void ExecuteWithParams(TdsWriter w, string sql, List<RpcParam> values, List<RpcParam> all, List<(int, RpcParam, object)> outputs)
    {
        // OUTPUT parameters live as user variables while the text runs
        var outs = values.Where(p => p.Output && !string.IsNullOrEmpty(p.Name)).ToList();
        foreach (var p in outs)
        {
            using var c = new MySqlCommand($"SET {Name(p.Name)} = @__v", Db);
            c.Parameters.AddWithValue("@__v", p.Value ?? DBNull.Value);
            c.ExecuteNonQuery();
        }
        bool outerNoCount = nocount;   // so does SET NOCOUNT inside sp_executesql
        try
        {
            RunBatch(w, sql, values, TdsWriter.DoneInProc);
        }
        finally
        {
            nocount = outerNoCount;
            foreach (var p in outs)
            {
                using var c = new MySqlCommand($"SELECT {Name(p.Name)}", Db);
                outputs.Add((all.IndexOf(p), p, c.ExecuteScalar()));
            }
        }
    }

    sealed class Arg
    {
        public string Name;
        public object Value;
        public bool Output;
        public RpcParam P;
        public string Var;      // EXEC from a batch: the @variable that takes an OUTPUT value
    }

    // EXEC proc @a = 1, @b OUTPUT from inside a batch
    void ExecFromBatch(TdsWriter w, Translated t, Ctx ctx)
    {
        var args = new List<Arg>();
        foreach (var a in t.Args)
        {
            var expr = Lexer.Render(a.Value).Trim();
            var v = Scalar("SELECT " + expr, ctx);
            args.Add(new Arg { Name = a.Name, Value = v ?? DBNull.Value, Output = a.Output, Var = a.Output ? expr : null });
        }
        if (t.Name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var sql = args.Count > 0 ? args[0].Value?.ToString() : "";
            // OUTPUT arguments of this call get no step that copies their values back into the
            // batch's variables, which SQL Server's sp_executesql does.
            var ps = args.Skip(2).Select(a => new RpcParam { Name = a.Name, Value = a.Value, Type = a.Value is string ? TdsType.NVarChar : TdsType.IntN }).ToList();
            RunBatch(w, sql, ps, ctx.DoneToken);
            return;
        }
        var outputs = new List<(int, RpcParam, object)>();
        CallProc(w, t.Name, args, outputs, null);
    }


    int CallProc(TdsWriter w, string proc, List<Arg> args, List<(int, RpcParam, object)> outputs, List<RpcParam> all)
    {
        switch (proc.ToLowerInvariant())
        {
            // documentation and renames of the migration scripts
            case "sp_addextendedproperty": case "sp_updateextendedproperty": case "sp_dropextendedproperty":
            case "sp_reset_connection":
                // The extended-property procedures end here with status 0 and store nothing, where
                // SQL Server records, changes or drops the property.
                return 0;
            case "sp_rename":
                {
                    var from = args[0].Value.ToString().Replace("[", "").Replace("]", "").Split('.');
                    var to = args[1].Value.ToString();
                    var kind = args.Count > 2 ? args[2].Value?.ToString() : "";
                    var sql = kind != null && kind.Equals("COLUMN", StringComparison.OrdinalIgnoreCase)
                        ? $"ALTER TABLE `{from[^2]}` RENAME COLUMN `{from[^1]}` TO `{to}`"
                        : $"RENAME TABLE `{from[^1]}` TO `{to}`";
                    Run(sql, null);
                    return 0;
                }
        }
        string def;
        using (var c = new MySqlCommand($"SELECT definition FROM {Procedures.Table} WHERE name = @n", Db))
        {
            c.Parameters.AddWithValue("@n", proc);
            def = c.ExecuteScalar() as string;
        }
        if (def == null) throw new SqlError(2812, $"Could not find stored procedure '{proc}'.");
        var (pars, body) = Procedures.Parse(def);
        var ctx = new Ctx { Params = new(), DoneToken = TdsWriter.DoneInProc, Tr = new Translator() };
        int positional = 0;
        var unnamed = args.Where(a => string.IsNullOrEmpty(a.Name)).ToList();
        var outMap = new List<(ProcParam P, Arg A)>();
        foreach (var pp in pars)
        {
            var a = args.FirstOrDefault(x => !string.IsNullOrEmpty(x.Name) && Name(x.Name).Equals(pp.Name, StringComparison.OrdinalIgnoreCase))
                    ?? (positional < unnamed.Count ? unnamed[positional++] : null);
            // SQL Server rejects a call naming a parameter the procedure lacks (8145), passing too
            // many values (8144) or leaving out a parameter that has no default (201); here such
            // names and surplus values are ignored and a missing parameter is NULL.
            object v = a?.Value ?? DBNull.Value;
            if (a == null && pp.Default != null) v = Scalar("SELECT " + ctx.Tr.Expression(pp.Default), ctx) ?? DBNull.Value;
            // Parameters become MariaDB user variables, which belong to the whole session: they
            // keep their values after the call, and a nested or recursive call with a parameter of
            // the same name overwrites the caller's value, where SQL Server gives each procedure
            // call its own parameters.
            using (var c = new MySqlCommand($"SET {pp.Name} = @__v", Db)) { c.Parameters.AddWithValue("@__v", Translator.DateParam(v)); c.ExecuteNonQuery(); }
            // An argument marked OUTPUT whose parameter is not declared OUTPUT is passed as a
            // plain value here, where SQL Server raises error 8162.
            if (a is { Output: true } && pp.Output) outMap.Add((pp, a));
        }
        int status = 0;
        var stmts = Batch.ParseList(body);
        bool outerNoCount = nocount;   // SET NOCOUNT inside a procedure ends with it
        try
        {
            foreach (var st in stmts)
            {
                if (s.Attention) break;
                Exec(w, st, ctx);
            }
        }
        catch (ReturnSignal rs) { status = rs.Value; }
        finally { nocount = outerNoCount; }
        foreach (var (pp, a) in outMap)
        {
            object v;
            using (var c = new MySqlCommand($"SELECT {pp.Name}", Db)) v = c.ExecuteScalar();
            if (a.P != null) outputs.Add((all.IndexOf(a.P), a.P, v));
            else if (a.Var != null && a.Var.StartsWith("@") && !a.Var.Equals(pp.Name, StringComparison.OrdinalIgnoreCase))
            {
                using var c = new MySqlCommand($"SET {a.Var} = @__v", Db);
                c.Parameters.AddWithValue("@__v", v);
                c.ExecuteNonQuery();
            }
        }
        return status;
    }

    void ReturnValue(TdsWriter w, int ordinal, RpcParam p, object value)
    {
        var c = new Col { Nullable = true };
        switch (p.Type)
        {
            case TdsType.IntN: case TdsType.Int1: case TdsType.Int2: case TdsType.Int4: case TdsType.Int8:
                c.Type = TdsType.IntN; c.Len = p.Len; break;
            case TdsType.BitN: case TdsType.Bit: c.Type = TdsType.BitN; c.Len = 1; break;
            case TdsType.FltN: case TdsType.Flt8: case TdsType.Flt4: c.Type = TdsType.FltN; c.Len = p.Len; break;
            case TdsType.MoneyN: case TdsType.Money: case TdsType.Money4: c.Type = TdsType.MoneyN; c.Len = p.Len; break;
            case TdsType.DecimalN: case TdsType.NumericN: c.Type = TdsType.DecimalN; c.Prec = Math.Max((byte)1, p.Prec); c.Scale = p.Scale; c.Len = 17; break;
            case TdsType.DateTimeN: case TdsType.DateTime: case TdsType.DateTime4: case TdsType.DateTime2N: case TdsType.DateTimeOffsetN:
                c.Type = TdsType.DateTimeN; c.Len = 8; break;
            case TdsType.DateN: c.Type = TdsType.DateN; break;
            case TdsType.TimeN: c.Type = TdsType.TimeN; c.Scale = 7; break;
            case TdsType.Guid: c.Type = TdsType.Guid; c.Len = 16; break;
            case TdsType.BigVarChar: case TdsType.BigChar: c.Type = TdsType.BigVarChar; c.Len = p.Len; break;
            case TdsType.BigVarBinary: case TdsType.BigBinary: case TdsType.Image: c.Type = TdsType.BigVarBinary; c.Len = p.Type == TdsType.Image ? 0xFFFF : p.Len; break;
            default: c.Type = TdsType.NVarChar; c.Len = p.Type is TdsType.NVarChar or TdsType.NChar ? p.Len : 0xFFFF; break;
        }
        if (c.Type == TdsType.IntN && c.Len == 0) c.Len = 4;
        if (c.Type is TdsType.BigVarChar && value is string str && c.Len != 0xFFFF && str.Length > c.Len) value = str.Substring(0, c.Len);
        w.B(0xAC);
        w.U16(ordinal);
        w.BVarChar(p.Name);
        w.B(1);
        w.U32(0);
        w.U16(0x0001);
        w.TypeInfo(c);
        if (value is DBNull) value = null;
        w.Value(c, value);
    }

    // ------------------------------------------------------------------ transaction manager requests (SqlTransaction)

    public void TransactionManager(TdsWriter w, byte[] data)
    {
        var r = new TdsReader(data);
        r.SkipAllHeaders();
        int type = r.U16();
        var ctx = new Ctx { Params = new(), DoneToken = TdsWriter.Done, Tr = new Translator() };
        try
        {
            switch (type)
            {
                case 5: // TM_BEGIN_XACT
                    {
                        int iso = r.End ? 0 : r.B();
                        Begin(w, iso, ctx);
                        break;
                    }
                case 7: // TM_COMMIT_XACT
                    {
                        if (!r.End) TmName(r);
                        int flags = r.End ? 0 : r.B();
                        if (trancount > 0) { Run("COMMIT", ctx); w.EnvBytes(9, Array.Empty<byte>(), BitConverter.GetBytes(tranId)); }
                        trancount = 0;
                        savepoints.Clear();
                        if ((flags & 1) != 0)
                        {
                            int iso = r.End ? 0 : r.B();
                            Begin(w, iso, ctx);
                        }
                        break;
                    }
                case 8: // TM_ROLLBACK_XACT
                    {
                        string name = r.End ? "" : TmName(r);
                        int flags = r.End ? 0 : r.B();
                        if (name.Length > 0 && savepoints.Contains(name)) Run($"ROLLBACK TO SAVEPOINT `{name}`", ctx);
                        else if (trancount > 0) RollbackAll(w, ctx);
                        if ((flags & 1) != 0)
                        {
                            int iso = r.End ? 0 : r.B();
                            Begin(w, iso, ctx);
                        }
                        break;
                    }
                case 9: // TM_SAVE_XACT
                    {
                        string name = TmName(r);
                        Run($"SAVEPOINT `{name}`", ctx);
                        savepoints.Add(name);
                        break;
                    }
                // The DTC requests only get a DONE here, while SQL Server answers
                // TM_GET_DTC_ADDRESS with the DTC address and enlists the session in the
                // distributed transaction on TM_PROPAGATE_XACT.
                default: break;   // DTC requests: nothing to do
            }
            w.DoneToken(TdsWriter.Done, trancount > 0 ? TdsWriter.DoneInxact : 0, 0, 0);
        }
        catch (SqlError e)
        {
            w.Error(e.Number, 16, e.Message);
            w.DoneToken(TdsWriter.Done, TdsWriter.DoneError, 0, 0);
        }
    }

    // Transaction names in TM requests: a byte count, then UCS-2 text.
    static string TmName(TdsReader r) => r.Unicode(r.B() / 2);

    void Begin(TdsWriter w, int iso, Ctx ctx)
    {
        // TDS isolation level 5 is SNAPSHOT, which runs here as MariaDB REPEATABLE READ.
        var level = iso switch { 1 => "READ UNCOMMITTED", 2 => "READ COMMITTED", 3 => "REPEATABLE READ", 4 => "SERIALIZABLE", 5 => "REPEATABLE READ", _ => null };
        if (level != null) Run("SET TRANSACTION ISOLATION LEVEL " + level, ctx);
        Run("START TRANSACTION", ctx);
        trancount = 1;
        w.EnvBytes(8, BitConverter.GetBytes(++tranId), Array.Empty<byte>());
    }

    // ------------------------------------------------------------------ scripts (db.sh loads the schema this way)

    public int RunScript(string text, TextWriter log)
    {
        EnsureSetup();
        int failed = 0;
        foreach (var b in Batch.SplitGo(text))
        {
            var w = new TdsWriter();
            var ctx = new Ctx { Params = new(), DoneToken = TdsWriter.Done, Tr = new Translator() };
            try
            {
                foreach (var st in Batch.Parse(b)) Exec(w, st, ctx);
            }
            catch (ReturnSignal) { }
            catch (SqlError e)
            {
                failed++;
                var head = b.Trim();
                if (head.Length > 300) head = head.Substring(0, 300) + " ...";
                log.WriteLine($"error {e.Number}: {e.Message}\n  in: {head}\n");
            }
        }
        return failed;
    }
}
