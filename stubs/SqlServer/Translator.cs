// Stand-in for Microsoft SQL Server: the T-SQL -> MariaDB 10.11 translator, rule by rule.
// MariaDB runs with sql_mode MSSQL (so [brackets] and "quotes" need no rewrite), lower_case_table_names=1 and a
// case-insensitive utf8mb4 collation (so names and comparisons need none either). Everything else is below.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServer;

public enum Act { Sql, None, NoCount, Begin, Commit, Rollback, Save, Exec, DynExec, Print, Raise, Declare }

public sealed class Translated
{
    public Act Act = Act.Sql;
    public List<string> Sql = new();     // MariaDB statements, run in order
    public string Verb = "";             // SELECT / INSERT / UPDATE / DELETE / other
    public bool On;
    public string Name;
    public List<Node> Expr;              // PRINT / RAISERROR / EXEC (@sql) text
    public List<(string Name, List<Node> Value, bool Output)> Args;
}

public sealed class Translator
{
    // Parameter names (with @) whose values are strings: an operand of `+` that is one makes it a concatenation.
    public HashSet<string> StringParams = new(StringComparer.OrdinalIgnoreCase);

    static readonly HashSet<string> Hints = new(StringComparer.OrdinalIgnoreCase)
    {
        "NOLOCK", "READUNCOMMITTED", "UPDLOCK", "ROWLOCK", "PAGLOCK", "TABLOCK", "TABLOCKX", "HOLDLOCK", "READPAST",
        "XLOCK", "NOWAIT", "READCOMMITTED", "READCOMMITTEDLOCK", "REPEATABLEREAD", "SERIALIZABLE", "NOEXPAND", "FORCESEEK"
    };

    static readonly HashSet<string> Keywords = new(StringComparer.OrdinalIgnoreCase)
    {
        "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "AS", "ON", "CASE", "WHEN", "THEN", "ELSE", "END", "IS", "LIKE",
        "IN", "BETWEEN", "SET", "VALUES", "ORDER", "GROUP", "BY", "HAVING", "JOIN", "INNER", "LEFT", "RIGHT", "OUTER",
        "CROSS", "FULL", "UNION", "ALL", "INTO", "DISTINCT", "TOP", "EXISTS", "INSERT", "UPDATE", "DELETE", "WITH",
        "ASC", "DESC", "OVER", "PARTITION", "APPLY", "COLLATE", "ESCAPE", "FOR", "EXCEPT", "INTERSECT", "OUTPUT"
    };

    static readonly HashSet<string> StringFuncs = new(StringComparer.OrdinalIgnoreCase)
    {
        "LEFT", "RIGHT", "SUBSTRING", "REPLACE", "LTRIM", "RTRIM", "TRIM", "UPPER", "LOWER", "STR", "CONCAT", "FORMAT",
        "DATENAME", "QUOTENAME", "REPLICATE", "SPACE", "STUFF", "CHAR", "NCHAR", "REVERSE", "CONCAT_WS", "STRING_AGG"
    };

    // ---------------------------------------------------------------- statements

    public Translated Statement(List<Node> stmt)
    {
        var n = Trim(stmt);
        var r = new Translated();
        if (n.Count == 0) { r.Act = Act.None; return r; }
        string w0 = n[0].Kind == K.Word ? n[0].Up : "";
        string w1 = Word(n, 1);
        r.Verb = w0;

        // SET NOCOUNT ON|OFF  -> counts left out of DONE tokens (kept by the session)
        if (w0 == "SET" && w1 == "NOCOUNT") { r.Act = Act.NoCount; r.On = Word(n, 2) == "ON"; return r; }
        // SET ANSI_NULLS/QUOTED_IDENTIFIER/ARITHABORT/XACT_ABORT/IDENTITY_INSERT/DATEFORMAT/... -> nothing to do
        // (MariaDB takes explicit values for AUTO_INCREMENT columns without IDENTITY_INSERT)
        if (w0 == "SET" && w1 is "ANSI_NULLS" or "QUOTED_IDENTIFIER" or "ANSI_PADDING" or "ANSI_WARNINGS" or "ARITHABORT"
                or "XACT_ABORT" or "IDENTITY_INSERT" or "DATEFORMAT" or "CONCAT_NULL_YIELDS_NULL" or "DEADLOCK_PRIORITY"
                or "LOCK_TIMEOUT" or "TEXTSIZE" or "LANGUAGE" or "DATEFIRST" or "ROWCOUNT" or "NUMERIC_ROUNDABORT"
                or "ANSI_NULL_DFLT_ON" or "IMPLICIT_TRANSACTIONS" or "CURSOR_CLOSE_ON_COMMIT" or "STATISTICS" or "FMTONLY"
                or "NOEXEC" or "ANSI_DEFAULTS" or "CONTEXT_INFO")
        { r.Act = Act.None; return r; }
        // SET TRANSACTION ISOLATION LEVEL x  -> the same for the session (SNAPSHOT -> REPEATABLE READ)
        if (w0 == "SET" && w1 == "TRANSACTION")
        {
            var lvl = Lexer.Render(n.Skip(1).ToList()).ToUpperInvariant().Replace("SNAPSHOT", "REPEATABLE READ");
            r.Sql.Add("SET SESSION " + lvl);
            return r;
        }
        // BEGIN TRAN[SACTION] [name] / COMMIT [TRAN] / ROLLBACK [TRAN] [name] / SAVE TRAN name
        if (w0 == "BEGIN" && (w1 is "TRAN" or "TRANSACTION" or "DISTRIBUTED")) { r.Act = Act.Begin; return r; }
        if (w0 == "COMMIT") { r.Act = Act.Commit; return r; }
        if (w0 == "ROLLBACK")
        {
            r.Act = Act.Rollback;
            var rest = n.Skip(1).Where(x => !x.Trivia && !x.Is("TRAN") && !x.Is("TRANSACTION") && !x.Is("WORK")).ToList();
            if (rest.Count > 0) r.Name = rest[0].Text;
            return r;
        }
        if (w0 == "SAVE") { r.Act = Act.Save; r.Name = n.Where(x => !x.Trivia).Last().Text; return r; }
        // PRINT expr  -> an INFO message
        if (w0 == "PRINT") { r.Act = Act.Print; r.Expr = Expr(n.Skip(1).ToList()); return r; }
        // RAISERROR('msg', 16, 1) / THROW 50000, 'msg', 1  -> an ERROR token
        if (w0 == "RAISERROR" || w0 == "THROW")
        {
            r.Act = Act.Raise;
            var g = n.Skip(1).FirstOrDefault(x => x.Kind == K.Group);
            var args = g != null ? Args(g.Kids) : Args(n.Skip(1).ToList());
            // Only the message expression is kept in Expr. The number, severity and state
            // arguments of RAISERROR and THROW are not carried in the result.
            r.Expr = w0 == "THROW" ? (args.Count > 1 ? Expr(args[1]) : new List<Node> { Node.Str("") }) : Expr(args.Count > 0 ? args[0] : new List<Node>());
            return r;
        }
        // USE db / DBCC ... / GRANT ...  -> nothing (one database)
        if (w0 is "USE" or "DBCC" or "GRANT" or "DENY" or "REVOKE") { r.Act = Act.None; return r; }
        // DECLARE @x type [= value], ...  -> SET @x = value (MariaDB user variables); DECLARE c CURSOR: not supported
        if (w0 == "DECLARE") return Declare(n, r);
        // EXEC[UTE] proc @a = v, ... / EXEC (@sql) / EXEC sp_executesql @sql, ...
        if (w0 is "EXEC" or "EXECUTE") return Exec(n, r);
        // CREATE [OR ALTER] PROC[EDURE] ... -> a MariaDB procedure
        if ((w0 == "CREATE" || w0 == "ALTER") && IsProcDef(n))
        {
            var text = Lexer.Render(new List<Node> { Node.Str(Original(n)) });
            // No MariaDB routine is created: the T-SQL text is stored by name in the procedures
            // table. REPLACE overwrites an earlier entry, so a CREATE of an existing name succeeds
            // where SQL Server would fail.
            r.Sql.Add($"REPLACE INTO {Procedures.Table} (name, definition) VALUES ('{Procedures.NameOf(n).Replace("'", "''")}', {text})");
            r.Verb = "CREATE";
            return r;
        }
        // DROP PROC[EDURE] [IF EXISTS] name
        if (w0 == "DROP" && (w1 is "PROC" or "PROCEDURE"))
        {
            var nm = n.Where(t => t.IsName).Last().Text;
            r.Sql.Add($"DELETE FROM {Procedures.Table} WHERE name = '{nm.Replace("'", "''")}'");
            return r;
        }
        // CREATE / ALTER / DROP of tables, indexes and views
        if (w0 is "CREATE" or "ALTER" or "DROP") { r.Sql.AddRange(Ddl(n)); return r; }
        // IF/WHILE conditions and RETURN values come here as expressions only
        var x = Expr(n);
        x = Dml(x, r);
        if (x != null) r.Sql.Add(Lexer.Render(x).Trim());
        if (r.Verb == "WITH") r.Verb = x.FirstOrDefault(t => t.Is("SELECT") || t.Is("UPDATE") || t.Is("DELETE") || t.Is("INSERT"))?.Up ?? "SELECT";
        return r;
    }

    // An expression (IF/WHILE condition, RETURN value) as MariaDB text.
    public string Expression(List<Node> e) => Lexer.Render(Expr(Trim(e))).Trim();

    // The T-SQL text of nodes as written.
    static string Original(List<Node> n)
    {
        var sb = new StringBuilder();
        foreach (var t in n)
        {
            switch (t.Kind)
            {
                case K.Group: sb.Append('(').Append(Original(t.Kids)).Append(')'); break;
                case K.Str: sb.Append(t.National ? "N'" : "'").Append(t.Text.Replace("'", "''")).Append('\''); break;
                case K.QId: sb.Append('[').Append(t.Text.Replace("]", "]]")).Append(']'); break;
                default: sb.Append(t.Text); break;
            }
        }
        return sb.ToString();
    }

    static bool IsProcDef(List<Node> n)
    {
        foreach (var t in n.Skip(1))
        {
            if (t.Trivia || t.Is("OR") || t.Is("ALTER")) continue;
            return t.Is("PROC") || t.Is("PROCEDURE");
        }
        return false;
    }

    Translated Declare(List<Node> n, Translated r)
    {
        r.Act = Act.Sql;
        r.Verb = "DECLARE";
        foreach (var part in Args(n.Skip(1).ToList()))
        {
            var p = Trim(part);
            if (p.Count == 0 || p[0].Kind != K.Var) continue;
            int eq = p.FindIndex(t => t.IsOp("="));
            if (p.Any(t => t.Is("TABLE")))
            {
                // DECLARE @t TABLE (...)  -> a temporary table named `@t`
                var g = p.First(t => t.Kind == K.Group);
                // A table variable becomes a temporary table that lasts until it is dropped or the
                // connection ends, not just for the batch as in SQL Server. Declaring the same
                // name again drops the earlier table first.
                r.Sql.Add($"DROP TEMPORARY TABLE IF EXISTS `{p[0].Text}`");
                r.Sql.Add($"CREATE TEMPORARY TABLE `{p[0].Text}` " + Lexer.Render(new List<Node> { Node.Group(ColumnDefs(g.Kids)) }));
                continue;
            }
            var value = eq >= 0 ? Lexer.Render(Expr(p.Skip(eq + 1).ToList())).Trim() : "NULL";
            // Declared variables become MariaDB user variables. These carry no declared type and
            // keep their values for the whole connection, where T-SQL variables are typed and live
            // only for their batch.
            r.Sql.Add($"SET {p[0].Text} = {value}");
        }
        if (r.Sql.Count == 0) r.Act = Act.None;
        return r;
    }

    Translated Exec(List<Node> n, Translated r)
    {
        int i = 1;
        while (i < n.Count && n[i].Trivia) i++;
        if (i < n.Count && n[i].Kind == K.Group)
        {
            // EXEC ('text' + @x) / EXEC (@sql)  -> the text is run as a batch of its own
            r.Act = Act.DynExec;
            r.Expr = Expr(n[i].Kids);
            return r;
        }
        // EXEC @ret = proc ...
        if (i < n.Count && n[i].Kind == K.Var && i + 1 < n.Count && n.Skip(i + 1).FirstOrDefault(t => !t.Trivia)?.IsOp("=") == true)
        {
            i = n.FindIndex(i, t => t.IsOp("=")) + 1;
            while (i < n.Count && n[i].Trivia) i++;
        }
        var name = new StringBuilder();
        while (i < n.Count && (n[i].IsName || n[i].IsOp(".")))
        {
            name.Append(n[i].Text);
            i++;
        }
        r.Act = Act.Exec;
        r.Name = StripSchema(name.ToString());
        r.Args = new();
        foreach (var a in Args(n.Skip(i).ToList()))
        {
            var p = Trim(a);
            if (p.Count == 0) continue;
            bool output = p.Count > 1 && (p[^1].Is("OUTPUT") || p[^1].Is("OUT"));
            if (output) p = Trim(p.Take(p.Count - 1).ToList());
            string pname = null;
            if (p.Count > 2 && p[0].Kind == K.Var)
            {
                int eq = p.FindIndex(t => !t.Trivia && t != p[0]);
                if (eq >= 0 && p[eq].IsOp("=")) { pname = p[0].Text; p = Trim(p.Skip(eq + 1).ToList()); }
            }
            r.Args.Add((pname, Expr(p), output));
        }
        return r;
    }

    static string StripSchema(string name)
    {
        var parts = name.Split('.');
        return parts[^1];
    }

    // ---------------------------------------------------------------- DML at statement level

    List<Node> Dml(List<Node> n, Translated r)
    {
        string w0 = n.Count > 0 && n[0].Kind == K.Word ? n[0].Up : "";
        // WITH cte AS (...) DELETE/UPDATE/INSERT ...  -> the CTE inlined as a derived table (MariaDB 10.11 has
        // WITH only before SELECT)
        if (w0 == "WITH")
        {
            int i = Next(n, 1);
            var ctes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            while (i < n.Count && n[i].IsName && !(n[i].Is("SELECT") || n[i].Is("UPDATE") || n[i].Is("DELETE") || n[i].Is("INSERT")))
            {
                var name = n[i].Text;
                int j = Next(n, i + 1);
                if (j < n.Count && n[j].Kind == K.Group) j = Next(n, j + 1);   // column list
                if (j >= n.Count || !n[j].Is("AS")) break;
                int g = Next(n, j + 1);
                ctes[name] = Lexer.Render(n[g].Kids).Trim();
                i = Next(n, g + 1);
                if (i < n.Count && n[i].IsOp(",")) i = Next(n, i + 1);
            }
            if (i < n.Count && !n[i].Is("SELECT") && ctes.Count > 0)
            {
                var main = n.Skip(i).ToList();
                for (int k = 0; k < main.Count; k++)
                {
                    if (!main[k].IsName || !ctes.TryGetValue(main[k].Text, out var body)) continue;
                    int p = k - 1;
                    while (p >= 0 && main[p].Trivia) p--;
                    if (p >= 0 && (main[p].Is("FROM") || main[p].Is("JOIN") || main[p].IsOp(",")))
                        main[k] = Node.Raw($"({body}) `{main[k].Text}`");
                }
                r.Verb = main[0].Up;
                return Dml(main, r);
            }
            return n;
        }
        // DELETE t WHERE ...  -> DELETE FROM t WHERE ...
        // (DELETE a FROM t a JOIN ... and DELETE FROM t are MariaDB's own forms)
        if (w0 == "DELETE")
        {
            int j = Next(n, 1);
            if (j < n.Count && !n[j].Is("FROM"))
            {
                int k = Next(n, NameEnd(n, j));
                if (k >= n.Count || !n[k].Is("FROM"))
                    n.Insert(j, Node.Raw("FROM "));
            }
            return n;
        }
        // UPDATE a SET x = b.y FROM t a JOIN b ON ... WHERE ...  -> UPDATE t a JOIN b ON ... SET a.x = b.y WHERE ...
        if (w0 == "UPDATE") return UpdateFrom(n);
        // SELECT cols INTO t FROM ...  -> CREATE [TEMPORARY] TABLE t AS SELECT cols FROM ...
        if (w0 == "SELECT")
        {
            int into = TopIndex(n, "INTO");
            int from = TopIndex(n, "FROM");
            if (into > 0 && (from < 0 || into < from))
            {
                int t = Next(n, into + 1);
                if (t < n.Count && n[t].Kind != K.Var)
                {
                    int e = NameEnd(n, t);
                    var target = Lexer.Render(n.GetRange(t, e - t));
                    bool temp = n[t].Kind == K.Temp;
                    var rest = new List<Node>(n.GetRange(0, into));
                    rest.AddRange(n.Skip(e));
                    // An existing temporary table of that name is dropped first, where SQL
                    // Server's SELECT INTO fails if the table already exists.
                    if (temp) r.Sql.Add($"DROP TEMPORARY TABLE IF EXISTS {target}");
                    r.Sql.Add($"CREATE {(temp ? "TEMPORARY " : "")}TABLE {target} AS " + Lexer.Render(rest).Trim());
                    r.Verb = "INSERT";
                    return null;
                }
            }
            // SELECT @x = a, @y = b FROM ...  -> SELECT a, b INTO @x, @y FROM ...
            var items = SelectList(n, out int listEnd);
            if (items.Count > 0 && items.All(it => { var p = Trim(it); return p.Count > 2 && p[0].Kind == K.Var && p.Skip(1).First(t => !t.Trivia).IsOp("="); }))
            {
                var vars = new List<string>();
                var exprs = new List<string>();
                foreach (var it in items)
                {
                    var p = Trim(it);
                    int eq = p.FindIndex(t => t.IsOp("="));
                    vars.Add(p[0].Text);
                    exprs.Add(Lexer.Render(p.Skip(eq + 1).ToList()).Trim());
                }
                var tail = Lexer.Render(n.Skip(listEnd).ToList());
                r.Verb = "SET";
                if (tail.Trim().Length == 0)
                    return new List<Node> { Node.Raw("SET " + string.Join(", ", vars.Select((v, k) => v + " = " + exprs[k]))) };
                // T-SQL keeps the last row's values; LIMIT 1 keeps MariaDB from failing on several rows
                bool hasLimit = tail.Contains(" LIMIT ", StringComparison.OrdinalIgnoreCase);
                return new List<Node> { Node.Raw("SELECT " + string.Join(", ", exprs) + " INTO " + string.Join(", ", vars) + " " + tail + (hasLimit ? "" : " LIMIT 1")) };
            }
        }
        // INSERT [INTO] #t ... / INSERT t ... : MariaDB takes both forms
        return n;
    }

    // The items of a SELECT's list (after DISTINCT), and where the list ends (FROM/INTO/WHERE/...).
    static List<List<Node>> SelectList(List<Node> n, out int end)
    {
        int i = 1;
        while (i < n.Count && (n[i].Trivia || n[i].Is("DISTINCT") || n[i].Is("ALL"))) i++;
        int st = i;
        while (i < n.Count && !(n[i].Is("FROM") || n[i].Is("INTO") || n[i].Is("WHERE") || n[i].Is("ORDER") || n[i].Is("GROUP") || n[i].Is("UNION") || n[i].Is("HAVING") || (n[i].Kind == K.Raw && n[i].Text.TrimStart().StartsWith("LIMIT")))) i++;
        end = i;
        return Args(n.GetRange(st, i - st));
    }

    List<Node> UpdateFrom(List<Node> n)
    {
        int set = TopIndex(n, "SET");
        int from = TopIndex(n, "FROM");
        if (set < 0 || from < 0 || from < set) return n;
        int where = TopIndex(n, "WHERE", from);
        int tgtStart = Next(n, 1);
        var target = n.GetRange(tgtStart, NameEnd(n, tgtStart) - tgtStart);
        string tname = NameOf(target);
        var setList = n.GetRange(set + 1, from - set - 1);
        var fromList = n.GetRange(from + 1, (where < 0 ? n.Count : where) - from - 1);
        var tail = where < 0 ? new List<Node>() : n.Skip(where).ToList();
        // Is the target an alias or table named in FROM?
        bool named = fromList.Any(t => t.IsName && string.Equals(t.Text, tname, StringComparison.OrdinalIgnoreCase));
        var sets = new List<string>();
        foreach (var a in Args(setList))
        {
            var p = Trim(a);
            // SET col = ...  -> SET target.col = ... (unqualified names are the target's in T-SQL)
            if (p.Count > 1 && p[0].IsName && !p.Skip(1).First(t => !t.Trivia).IsOp("."))
                sets.Add("`" + tname + "`." + Lexer.Render(p));
            else sets.Add(Lexer.Render(p));
        }
        var sb = new StringBuilder("UPDATE ");
        if (!named) sb.Append(Lexer.Render(target)).Append(", ");
        sb.Append(Lexer.Render(fromList).Trim()).Append(" SET ").Append(string.Join(", ", sets)).Append(' ').Append(Lexer.Render(tail));
        return new List<Node> { Node.Raw(sb.ToString()) };
    }

    static string NameOf(List<Node> name)
    {
        var last = name.LastOrDefault(t => t.IsName || t.Kind == K.Temp);
        return last?.Text ?? "";
    }

    // ---------------------------------------------------------------- DDL

    static readonly Regex DateLiteral = new(@"^\s*(\d{1,2})/(\d{1,2})/(\d{4}|\d{2})(\s+(\d{1,2}):(\d{2})(:(\d{2})(\.\d+)?)?\s*([AaPp][Mm])?)?\s*$");

    List<string> Ddl(List<Node> n)
    {
        var r = new List<string>();
        string w0 = n[0].Up, w1 = Word(n, 1);
        n = Expr(n);
        // CREATE TABLE t (...) [ON [PRIMARY]] [TEXTIMAGE_ON ...]
        if (w0 == "CREATE" && w1 == "TABLE")
        {
            int g = n.FindIndex(t => t.Kind == K.Group);
            int tw = n.FindIndex(t => t.Is("TABLE"));
            var name = Trim(n.GetRange(tw + 1, g - tw - 1));
            bool temp = name.Any(t => t.Kind == K.Temp);
            var cols = ColumnDefs(n[g].Kids, out string autoStart);
            // #temp -> CREATE TEMPORARY TABLE `#temp`
            if (temp) r.Add("DROP TEMPORARY TABLE IF EXISTS " + Lexer.Render(name).Trim());
            r.Add($"CREATE {(temp ? "TEMPORARY " : "")}TABLE " + Lexer.Render(name).Trim() + " " + Lexer.Render(new List<Node> { Node.Group(cols) }) + (autoStart != null ? " AUTO_INCREMENT=" + autoStart : ""));
            return r;
        }
        // CREATE [UNIQUE] [NON]CLUSTERED INDEX ix ON t (c ASC) [INCLUDE (...)] [WITH (...)] [ON [PRIMARY]]
        if (w0 == "CREATE" && n.Any(t => t.Is("INDEX")))
        {
            var o = new List<Node>();
            bool afterCols = false;
            for (int i = 0; i < n.Count; i++)
            {
                var t = n[i];
                if (t.Is("CLUSTERED") || t.Is("NONCLUSTERED")) continue;
                if (afterCols && !t.Trivia) break;  // INCLUDE / WITH / ON [PRIMARY] / WHERE filters
                if (t.Kind == K.Group) { o.Add(Node.Group(IndexCols(t.Kids))); afterCols = true; continue; }
                o.Add(t);
            }
            r.Add(Lexer.Render(o).Trim());
            return r;
        }
        // CREATE VIEW v AS SELECT ...  (the SELECT translated like any other)
        if ((w0 == "CREATE" || w0 == "ALTER") && n.Any(t => t.Is("VIEW")))
        {
            int asAt = n.FindIndex(t => t.Is("AS"));
            var head = Lexer.Render(n.GetRange(0, asAt)).Trim();
            head = Regex.Replace(head, @"^(CREATE\s+OR\s+ALTER|ALTER|CREATE)\s+VIEW", "CREATE OR REPLACE VIEW", RegexOptions.IgnoreCase);
            // WITH SCHEMABINDING etc. dropped
            head = Regex.Replace(head, @"\s+WITH\s+\w+\s*$", "", RegexOptions.IgnoreCase);
            var body = Dml(Trim(n.Skip(asAt + 1).ToList()), new Translated());
            r.Add(head + " AS " + Lexer.Render(body).Trim());
            return r;
        }
        if (w0 == "ALTER" && w1 == "TABLE") return AlterTable(n);
        // DROP TABLE #t -> DROP TEMPORARY TABLE IF EXISTS; DROP TABLE IF EXISTS t as it is
        if (w0 == "DROP" && w1 == "TABLE" && n.Any(t => t.Kind == K.Temp))
        {
            r.Add("DROP TEMPORARY TABLE IF EXISTS " + Lexer.Render(n.Skip(2).Where(t => !t.Is("IF") && !t.Is("EXISTS")).ToList()).Trim());
            return r;
        }
        // DROP INDEX t.ix / DROP INDEX ix ON t
        if (w0 == "DROP" && w1 == "INDEX")
        {
            var rest = n.Skip(2).Where(t => !t.Trivia).ToList();
            if (rest.Count >= 3 && rest[1].IsOp(".")) { r.Add($"DROP INDEX `{rest[2].Text}` ON `{rest[0].Text}`"); return r; }
        }
        r.Add(Lexer.Render(n).Trim());
        return r;
    }

    static List<Node> IndexCols(List<Node> kids) => kids;

    List<Node> ColumnDefs(List<Node> kids) => ColumnDefs(kids, out _);

    // Column definitions: T-SQL types, IDENTITY, defaults, constraints -> MariaDB.
    List<Node> ColumnDefs(List<Node> kids, out string autoStart)
    {
        autoStart = null;
        var defs = Args(kids);
        var outp = new List<string>();
        string identityCol = null;
        bool hasPk = false;
        var pkCols = new List<string>();
        foreach (var d0 in defs)
        {
            var d = Trim(d0);
            if (d.Count == 0) continue;
            bool constraint = d[0].Is("CONSTRAINT") || d[0].Is("PRIMARY") || d[0].Is("UNIQUE") || d[0].Is("FOREIGN") || d[0].Is("CHECK") || d[0].Is("INDEX");
            if (constraint)
            {
                // CONSTRAINT PK_x PRIMARY KEY [CLUSTERED] (c ASC) WITH (...) ON [PRIMARY]
                var o = new List<Node>();
                bool afterCols = false;
                for (int i = 0; i < d.Count; i++)
                {
                    var t = d[i];
                    if (t.Is("CLUSTERED") || t.Is("NONCLUSTERED")) continue;
                    if (afterCols && (t.Is("WITH") || t.Is("ON") && i + 2 < d.Count && Next(d, i + 1) < d.Count && d[Next(d, i + 1)].IsName && !d[Next(d, i + 1)].Is("DELETE") && !d[Next(d, i + 1)].Is("UPDATE"))) break;
                    if (t.Kind == K.Group && !afterCols && (d.Take(i).Any(x => x.Is("KEY") || x.Is("UNIQUE")))) afterCols = true;
                    o.Add(t);
                }
                if (d.Any(t => t.Is("PRIMARY")))
                {
                    hasPk = true;
                    var g = d.FirstOrDefault(t => t.Kind == K.Group);
                    if (g != null) pkCols.AddRange(g.Kids.Where(t => t.IsName && !t.Is("ASC") && !t.Is("DESC")).Select(t => t.Text.ToLowerInvariant()));
                }
                // MariaDB has no CONSTRAINT name before CHECK-less DEFAULT; keep the rest
                outp.Add(Lexer.Render(o).Trim());
                continue;
            }
            var col = ColumnDef(d, out bool ident, out bool pk, out string seed);
            if (ident) { identityCol = d[0].Text; autoStart = seed != "1" ? seed : null; }
            if (pk) { hasPk = true; pkCols.Add(d[0].Text.ToLowerInvariant()); }
            outp.Add(col);
        }
        // an AUTO_INCREMENT column must be a key in MariaDB
        if (identityCol != null && !pkCols.Contains(identityCol.ToLowerInvariant()))
            outp.Add(hasPk ? $"KEY (`{identityCol}`)" : $"PRIMARY KEY (`{identityCol}`)");
        return new List<Node> { Node.Raw(string.Join(",\n  ", outp)) };
    }

    // One column: [name] [type](n) [IDENTITY(1,1)] [NOT] NULL [CONSTRAINT DF DEFAULT (x)] [PRIMARY KEY]
    string ColumnDef(List<Node> d, out bool identity, out bool pk, out string seed)
    {
        identity = false; pk = false; seed = "1";
        var sb = new StringBuilder();
        sb.Append('`').Append(d[0].Text).Append("` ");
        int i = Next(d, 1);
        // computed column: name AS (expr)
        if (i < d.Count && d[i].Is("AS"))
        {
            sb.Append(TypeOf("varchar", null, out _)).Append(" AS ").Append(Lexer.Render(d.Skip(i + 1).ToList()).Trim()).Append(" VIRTUAL");
            return sb.ToString();
        }
        string typeName = i < d.Count ? d[i].Text : "int";
        i++;
        Node args = null;
        int j = Next(d, i);
        if (j < d.Count && d[j].Kind == K.Group) { args = d[j]; i = j + 1; }
        sb.Append(TypeOf(typeName, args, out bool isText));
        for (; i < d.Count; i++)
        {
            var t = d[i];
            if (t.Trivia) continue;
            if (t.Is("IDENTITY"))
            {
                // IDENTITY(1,1) -> AUTO_INCREMENT (the seed becomes the table's AUTO_INCREMENT start)
                identity = true;
                int g = Next(d, i + 1);
                // Only the seed of IDENTITY(seed, increment) is used. The increment is ignored,
                // because MariaDB steps AUTO_INCREMENT by its own auto_increment_increment
                // setting.
                if (g < d.Count && d[g].Kind == K.Group) { var a = Args(d[g].Kids); if (a.Count > 0) seed = Lexer.Render(a[0]).Trim(); i = g; }
                sb.Append(" AUTO_INCREMENT");
                continue;
            }
            if (t.Is("CONSTRAINT")) { i = Next(d, i + 1); continue; }       // CONSTRAINT DF_x DEFAULT ... -> DEFAULT ...
            if (t.Is("DEFAULT"))
            {
                int g = Next(d, i + 1);
                var v = d[g];
                // DEFAULT -1
                if ((v.IsOp("-") || v.IsOp("+")) && Next(d, g + 1) < d.Count)
                {
                    int k = Next(d, g + 1);
                    sb.Append(" DEFAULT (").Append(v.Text).Append(Lexer.Render(new List<Node> { d[k] })).Append(')');
                    i = k;
                    continue;
                }
                // DEFAULT ((0)) / ('') / (getdate()) -> DEFAULT (0) / ('') / (NOW(3))
                sb.Append(" DEFAULT ").Append(DefaultValue(v));
                i = g;
                continue;
            }
            if (t.Is("PRIMARY")) { pk = true; sb.Append(" PRIMARY KEY"); i = Next(d, i + 1); continue; }
            if (t.Is("CLUSTERED") || t.Is("NONCLUSTERED") || t.Is("ROWGUIDCOL") || t.Is("SPARSE") || t.Is("FILESTREAM")) continue;
            if (t.Is("NOT") && Word(d.Skip(i).ToList(), 1) == "FOR")
            {   // NOT FOR REPLICATION
                i = Next(d, Next(d, i + 1) + 1);
                continue;
            }
            if (t.Is("COLLATE")) { i = Next(d, i + 1); continue; }
            if (t.Is("NOT")) { sb.Append(" NOT"); continue; }
            if (t.Is("NULL")) { sb.Append(" NULL"); continue; }
            if (t.Is("UNIQUE")) { sb.Append(" UNIQUE"); continue; }
            sb.Append(' ').Append(Lexer.Render(new List<Node> { t }));
        }
        return sb.ToString();
    }

    string DefaultValue(Node v)
    {
        var x = v;
        while (x.Kind == K.Group && x.Kids.Count(k => !k.Trivia) == 1) x = x.Kids.First(k => !k.Trivia);
        var txt = Lexer.Render(new List<Node> { x }).Trim();
        if (x.Kind == K.Group) return "(" + Lexer.Render(x.Kids).Trim() + ")";
        if (x.Kind == K.Num || x.Kind == K.Str) return txt;
        return "(" + txt + ")";
    }

    // T-SQL type -> MariaDB type
    public string TypeOf(string type, Node args, out bool isText)
    {
        isText = false;
        string a = args == null ? null : Lexer.Render(args.Kids).Trim();
        bool max = a != null && a.Equals("max", StringComparison.OrdinalIgnoreCase);
        switch (type.ToLowerInvariant())
        {
            case "int": case "integer": return "INT";
            case "bigint": return "BIGINT";
            case "smallint": return "SMALLINT";
            case "tinyint": return "TINYINT UNSIGNED";
            case "bit": return "TINYINT(1)";                                   // bit -> tinyint(1), read back as BIT
            case "money": return "DECIMAL(19,4)";                              // money -> decimal(19,4)
            case "smallmoney": return "DECIMAL(10,4)";
            case "decimal": case "numeric": case "dec": return "DECIMAL" + (a != null ? "(" + a + ")" : "(18,0)");
            case "float": return a != null && int.TryParse(a, out var fp) && fp <= 24 ? "FLOAT" : "DOUBLE";
            case "real": return "FLOAT";
            case "datetime": return "DATETIME(3)";                             // datetime -> datetime(3)
            case "smalldatetime": return "DATETIME";
            // datetime2 and time are capped at 6 fractional digits, MariaDB's maximum, where SQL
            // Server allows 7. datetimeoffset loses its offset.
            case "datetime2": return "DATETIME(" + Math.Min(6, a != null && int.TryParse(a, out var p2) ? p2 : 6) + ")";
            case "datetimeoffset": return "DATETIME(6)";
            case "date": return "DATE";
            case "time": return "TIME(" + Math.Min(6, a != null && int.TryParse(a, out var p3) ? p3 : 6) + ")";
            case "char": case "nchar": return "CHAR(" + (a ?? "1") + ")";
            case "varchar": case "nvarchar": case "sysname":
                {
                    // varchar(max)/nvarchar(max) -> longtext; long varchars -> text (MariaDB's row size limit)
                    if (max) { isText = true; return "LONGTEXT"; }
                    int len = a != null && int.TryParse(a, out var l) ? l : (type.Equals("sysname", StringComparison.OrdinalIgnoreCase) ? 128 : 1);
                    if (len > 2000) { isText = true; return "MEDIUMTEXT"; }
                    return "VARCHAR(" + len + ")";
                }
            case "text": case "ntext": case "xml": isText = true; return "LONGTEXT";
            case "image": isText = true; return "LONGBLOB";                   // image/varbinary(max) -> longblob
            case "varbinary": if (max || a == null) { isText = true; return "LONGBLOB"; } return "VARBINARY(" + a + ")";
            case "binary": return "BINARY(" + (a ?? "1") + ")";
            // rowversion becomes a plain BINARY(8) column that MariaDB neither fills nor changes,
            // where SQL Server sets a new value on every insert and update.
            case "timestamp": case "rowversion": return "BINARY(8)";
            case "uniqueidentifier": return "CHAR(36)";                        // uniqueidentifier -> char(36), read back as a Guid
            case "sql_variant": return "LONGTEXT";
            default: return type + (a != null ? "(" + a + ")" : "");
        }
    }

    // ALTER TABLE t ADD c1 int, c2 int / ALTER COLUMN c type / ADD CONSTRAINT DF DEFAULT (x) FOR c / DROP COLUMN c
    List<string> AlterTable(List<Node> n)
    {
        var r = new List<string>();
        int tstart = Next(n, 2);
        int tend = NameEnd(n, tstart);
        var table = Lexer.Render(n.GetRange(tstart, tend - tstart)).Trim();
        var rest = Trim(n.Skip(tend).ToList());
        // WITH CHECK / WITH NOCHECK before ADD CONSTRAINT ... FOREIGN KEY
        if (rest.Count > 0 && rest[0].Is("WITH")) rest = Trim(rest.Skip(Next(rest, 1) + 1).ToList());
        string verb = rest.Count > 0 ? rest[0].Up : "";
        // CHECK CONSTRAINT x / NOCHECK CONSTRAINT x -> nothing
        if (verb is "CHECK" or "NOCHECK" or "ENABLE" or "DISABLE" or "SET") return r;
        if (verb == "ADD")
        {
            var items = Args(rest.Skip(1).ToList());
            foreach (var it0 in items)
            {
                var it = Trim(it0);
                if (it.Count == 0) continue;
                if (it[0].Is("CONSTRAINT") && it.Any(t => t.Is("DEFAULT")))
                {
                    // ADD CONSTRAINT DF_x DEFAULT (v) FOR col -> ALTER COLUMN col SET DEFAULT (v)
                    int di = it.FindIndex(t => t.Is("DEFAULT"));
                    int fi = it.FindIndex(t => t.Is("FOR"));
                    var v = it[Next(it, di + 1)];
                    var col = it[Next(it, fi + 1)].Text;
                    r.Add($"ALTER TABLE {table} ALTER COLUMN `{col}` SET DEFAULT {DefaultValue(v)}");
                    continue;
                }
                if (it[0].Is("CONSTRAINT") || it[0].Is("PRIMARY") || it[0].Is("FOREIGN") || it[0].Is("UNIQUE") || it[0].Is("CHECK"))
                {
                    var c = ColumnDefs(it);
                    r.Add($"ALTER TABLE {table} ADD " + Lexer.Render(c));
                    continue;
                }
                var cd = ColumnDef(it, out bool ident, out _, out _);
                r.Add($"ALTER TABLE {table} ADD COLUMN " + cd + (ident ? ", ADD KEY (`" + it[0].Text + "`)" : ""));
            }
            return r;
        }
        if (verb == "ALTER")
        {
            // ALTER COLUMN c type [NOT] NULL -> MODIFY COLUMN c type [NOT] NULL
            int c = Next(rest, 1);
            if (rest[c].Is("COLUMN")) c = Next(rest, c + 1);
            var cd = ColumnDef(rest.Skip(c).ToList(), out _, out _, out _);
            r.Add($"ALTER TABLE {table} MODIFY COLUMN " + cd);
            return r;
        }
        if (verb == "DROP")
        {
            // DROP COLUMN a, b / DROP CONSTRAINT DF_x (defaults have no name in MariaDB: nothing to do)
            int c = Next(rest, 1);
            if (rest[c].Is("CONSTRAINT"))
            {
                var name = rest[Next(rest, c + 1)].Text;
                // What to drop is chosen by the name's prefix, not by the constraint's kind. A
                // name starting with DF is ignored, and one starting with PK drops the primary
                // key. SQL Server drops whatever constraint has that name.
                if (name.StartsWith("DF", StringComparison.OrdinalIgnoreCase)) return r;
                if (name.StartsWith("PK", StringComparison.OrdinalIgnoreCase)) { r.Add($"ALTER TABLE {table} DROP PRIMARY KEY"); return r; }
                r.Add($"ALTER TABLE {table} DROP CONSTRAINT IF EXISTS `{name}`");
                return r;
            }
            if (rest[c].Is("COLUMN")) c = Next(rest, c + 1);
            foreach (var it in Args(rest.Skip(c).ToList()))
                r.Add($"ALTER TABLE {table} DROP COLUMN " + Lexer.Render(it).Trim());
            return r;
        }
        r.Add($"ALTER TABLE {table} " + Lexer.Render(rest));
        return r;
    }

    // ---------------------------------------------------------------- expressions (every level, groups first)

    public List<Node> Expr(List<Node> level)
    {
        var n = new List<Node>(level.Count);
        foreach (var t in level)
        {
            if (t.Kind == K.Group) n.Add(Node.Group(Expr(t.Kids)));
            else n.Add(t);
        }
        n = Tokens(n);
        n = Concat(n);
        n = Functions(n);
        n = Top(n);
        n = Star(n);
        n = Apply(n);
        return n;
    }

    // SELECT x, * FROM t a  -> SELECT x, a.* FROM t a (MariaDB takes a bare * only first in the list)
    static List<Node> Star(List<Node> n)
    {
        int sel = n.FindIndex(t => t.Is("SELECT"));
        if (sel < 0) return n;
        int from = n.FindIndex(sel, t => t.Is("FROM"));
        if (from < 0) return n;
        int star = -1;
        bool first = true;
        for (int i = sel + 1; i < from; i++)
        {
            if (n[i].Trivia || n[i].Is("DISTINCT")) continue;
            if (n[i].IsOp("*") && !first)
            {
                int p = i - 1;
                while (p > sel && n[p].Trivia) p--;
                if (n[p].IsOp(",")) { star = i; break; }
            }
            first = false;
        }
        if (star < 0) return n;
        int t0 = Next(n, from + 1);
        if (t0 >= n.Count || !(n[t0].IsName || n[t0].Kind == K.Temp)) return n;
        int e = NameEnd(n, t0);
        int al = Next(n, e);
        if (al < n.Count && n[al].Is("AS")) al = Next(n, al + 1);
        string q = al < n.Count && n[al].IsName && !Keywords.Contains(n[al].Text) && !n[al].Is("LEFT") ? n[al].Text : n[e - 1].Text;
        n[star] = Node.Raw($"`{q}`.*");
        return n;
    }

    // CROSS APPLY (SELECT TOP 1 a, b FROM t WHERE t.x = o.x ORDER BY ...) al / OUTER APPLY (...) al
    //   -> al.a becomes (SELECT a FROM t WHERE t.x = o.x ORDER BY ... LIMIT 1), the APPLY goes; CROSS APPLY also
    //      keeps only the rows for which the subquery has a row (EXISTS), unless it aggregates
    List<Node> Apply(List<Node> n)
    {
        var applies = new List<(bool Cross, List<Node> Kids, string Alias)>();
        for (int i = 0; i < n.Count; i++)
        {
            if (!(n[i].Is("CROSS") || n[i].Is("OUTER"))) continue;
            int a = Next(n, i + 1);
            if (a >= n.Count || !n[a].Is("APPLY")) continue;
            int g = Next(n, a + 1);
            if (g >= n.Count || n[g].Kind != K.Group) continue;
            int al = Next(n, g + 1);
            if (al < n.Count && n[al].Is("AS")) al = Next(n, al + 1);
            if (al >= n.Count || !n[al].IsName) continue;
            applies.Add((n[i].Is("CROSS"), Trim(n[g].Kids), n[al].Text));
            n.RemoveRange(i, al - i + 1);
            n.Insert(i, Node.Sp());
        }
        if (applies.Count == 0) return n;
        var subs = new List<string>();
        string Hold(string sql) { subs.Add(sql); return "\u0001" + (subs.Count - 1) + "\u0001"; }
        var exists = new List<string>();
        var maps = new List<(string Alias, Dictionary<string, string> Items, string Sub)>();
        foreach (var ap in applies)
        {
            var q = ap.Kids;
            int from = q.FindIndex(t => t.Is("FROM"));
            if (q.Count == 0 || !q[0].Is("SELECT") || from < 0) continue;
            var rest = Lexer.Render(q.Skip(from).ToList()).Trim();
            var items = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            bool aggregate = false;
            foreach (var it0 in Args(q.GetRange(1, from - 1)))
            {
                var it = Trim(it0);
                if (it.Count > 0 && it[0].Is("DISTINCT")) it = Trim(it.Skip(1).ToList());
                if (it.Count == 0) continue;
                string name; List<Node> expr;
                int asAt = it.FindLastIndex(t => t.Is("AS"));
                var last = it[^1];
                if (asAt > 0) { name = it[Next(it, asAt + 1)].Text; expr = Trim(it.Take(asAt).ToList()); }
                else if (it.Count > 1 && last.IsName && !it[it.Count - 2].IsOp(".") && !it.Take(it.Count - 1).All(t => t.Trivia)) { name = last.Text; expr = Trim(it.Take(it.Count - 1).ToList()); }
                else { name = last.Text; expr = it; }
                var e = Lexer.Render(expr).Trim();
                if (Regex.IsMatch(e, @"^(SUM|MAX|MIN|COUNT|AVG)\s*\(", RegexOptions.IgnoreCase)) aggregate = true;
                items[name] = e;
            }
            maps.Add((ap.Alias, items, rest));
            if (ap.Cross && !aggregate) exists.Add(Hold($"EXISTS (SELECT 1 {rest})"));
        }
        if (exists.Count > 0)
        {
            // ... WHERE cond -> ... WHERE EXISTS (...) AND (cond); no WHERE: one before GROUP/ORDER BY or at the end
            var cond = string.Join(" AND ", exists);
            int w = n.FindIndex(t => t.Is("WHERE"));
            int end = n.FindIndex(Math.Max(w, 0), t => t.Is("GROUP") || t.Is("ORDER") || t.Is("HAVING") || t.Is("UNION") || (t.Kind == K.Raw && t.Text.StartsWith(" LIMIT")));
            if (end < 0) end = n.Count;
            if (w >= 0)
            {
                n.Insert(end, Node.Raw(") "));
                n.Insert(w + 1, Node.Raw(" " + cond + " AND ("));
            }
            else n.Insert(end, Node.Raw(" WHERE " + cond + " "));
        }
        var text = Lexer.Render(n);
        foreach (var (aliasName, items, rest) in maps)
        {
            var alias = Regex.Escape(aliasName);
            var src = text;
            text = Regex.Replace(src, $@"(?<![\w`.])`?{alias}`?\s*\.\s*`?(\w+)`?", m =>
            {
                var col = m.Groups[1].Value;
                var e = items.TryGetValue(col, out var x) ? x : "`" + col + "`";
                // a bare select item keeps its column name
                var before = src.Substring(0, m.Index).TrimEnd();
                var after = src.Substring(m.Index + m.Length).TrimStart();
                bool item = Depth(src, 0, m.Index) == 0 && (before.EndsWith(",") || before.EndsWith("SELECT", StringComparison.OrdinalIgnoreCase)) &&
                            (after.StartsWith(",") || after.StartsWith("FROM", StringComparison.OrdinalIgnoreCase) || after.Length == 0);
                return Hold($"(SELECT {e} {rest})" + (item ? $" AS `{col}`" : ""));
            }, RegexOptions.IgnoreCase);
        }
        for (int k = subs.Count - 1; k >= 0; k--) text = text.Replace("\u0001" + k + "\u0001", subs[k]);
        // placeholders inside placeholders
        for (int k = subs.Count - 1; k >= 0; k--) text = text.Replace("\u0001" + k + "\u0001", subs[k]);
        return new List<Node> { Node.Raw(text) };
    }

    static int Depth(string s, int from, int to)
    {
        int d = 0;
        for (int i = from; i < to; i++) { if (s[i] == '(') d++; else if (s[i] == ')') d--; }
        return d;
    }

    // Rules on single tokens and hint groups.
    List<Node> Tokens(List<Node> n)
    {
        // Table hints and OPTION clauses are removed outright, so locking and plan hints take no
        // effect, where SQL Server applies them.
        var o = new List<Node>(n.Count);
        for (int i = 0; i < n.Count; i++)
        {
            var t = n[i];
            // dbo.t / [dbo].[t] / Excise.dbo.t  -> t
            if (t.IsName && t.Text.Equals("dbo", StringComparison.OrdinalIgnoreCase) && i + 1 < n.Count && n[i + 1].IsOp("."))
            {
                if (o.Count > 0 && o[^1].IsOp(".")) { o.RemoveAt(o.Count - 1); if (o.Count > 0 && o[^1].IsName) o.RemoveAt(o.Count - 1); }
                i++;
                continue;
            }
            // x..y (default schema) -> y
            if (t.IsOp(".") && i + 1 < n.Count && n[i + 1].IsOp(".")) { if (o.Count > 0 && o[^1].IsName) o.RemoveAt(o.Count - 1); i++; continue; }
            // WITH (NOLOCK) / WITH (NOLOCK, READUNCOMMITTED) / (NOLOCK) / (UPDLOCK) ...  -> dropped
            if (t.Kind == K.Group && IsHint(t))
            {
                while (o.Count > 0 && o[^1].Trivia) o.RemoveAt(o.Count - 1);
                if (o.Count > 0 && o[^1].Is("WITH")) o.RemoveAt(o.Count - 1);
                o.Add(Node.Sp());
                continue;
            }
            // OPTION (RECOMPILE / MAXDOP n ...) -> dropped
            if (t.Is("OPTION") && Next(n, i + 1) < n.Count && n[Next(n, i + 1)].Kind == K.Group) { i = Next(n, i + 1); continue; }
            // bit = 'true' / bit <> 'false' -> bit = 1 / bit <> 0 (MariaDB would read the text as 0)
            if (t.Kind == K.Str && (t.Text.Equals("true", StringComparison.OrdinalIgnoreCase) || t.Text.Equals("false", StringComparison.OrdinalIgnoreCase)))
            {
                var sig = o.Where(x => !x.Trivia).TakeLast(2).ToList();
                if (sig.Count == 2 && sig[0].IsName && (sig[1].IsOp("=") || sig[1].IsOp("<>") || sig[1].IsOp("!=")))
                {
                    o.Add(Node.Raw(t.Text.Equals("true", StringComparison.OrdinalIgnoreCase) ? "1" : "0"));
                    continue;
                }
            }
            // 'm/d/yyyy [h:mm[:ss] [AM]]' text (spliced US dates) -> 'yyyy-mm-dd hh:mm:ss'
            if (t.Kind == K.Str) { o.Add(DateText(t)); continue; }
            // LIKE 'a[%]b' (T-SQL's bracket escape) -> LIKE 'a!%b' ESCAPE '!'
            if (t.Is("LIKE") && Next(n, i + 1) < n.Count && n[Next(n, i + 1)].Kind == K.Str && n[Next(n, i + 1)].Text.Contains('['))
            {
                var s = n[Next(n, i + 1)];
                // Only one-character bracket sets such as [%] or [x] lose their brackets. A range
                // like [a-c] or a negated set stays as written, and MariaDB's LIKE matches it as
                // literal characters, unlike SQL Server's pattern classes.
                var esc = Regex.Replace(Regex.Replace(s.Text.Replace("!", "!!"), @"\[([%_\[])\]", "!$1"), @"\[([^\]\^\-!])\]", "$1");
                o.Add(t); o.Add(Node.Sp()); o.Add(new Node(K.Str, esc) { National = s.National }); o.Add(Node.Raw(" ESCAPE '!'"));
                i = Next(n, i + 1);
                continue;
            }
            // @@IDENTITY -> like SCOPE_IDENTITY(); @@ROWCOUNT/@@TRANCOUNT -> filled in by the session; @@ERROR -> 0
            if (t.Kind == K.SysVar)
            {
                switch (t.Text.ToUpperInvariant())
                {
                    case "@@IDENTITY": o.Add(Node.Raw(ScopeIdentity)); continue;
                    case "@@ROWCOUNT": o.Add(Node.Raw("__ROWCOUNT__")); continue;
                    case "@@TRANCOUNT": o.Add(Node.Raw("__TRANCOUNT__")); continue;
                    // @@ERROR is always 0 and @@FETCH_STATUS always -1, where SQL Server reports
                    // the last statement's error number and the last FETCH's result.
                    case "@@ERROR": o.Add(Node.Raw("0")); continue;
                    case "@@SPID": o.Add(Node.Raw("CONNECTION_ID()")); continue;
                    case "@@VERSION": o.Add(Node.Raw("'Microsoft SQL Server 2019 (stand-in over MariaDB)'")); continue;
                    case "@@SERVERNAME": o.Add(Node.Raw("'localhost'")); continue;
                    case "@@FETCH_STATUS": o.Add(Node.Raw("-1")); continue;
                }
            }
            // FULL [OUTER] JOIN (not in MariaDB) -> LEFT JOIN: the rows only the right side has are left out
            // (PenaltyFlagMaintenance.aspx.vb:102 filters on the left side's columns, so it loses nothing)
            if (t.Is("FULL") && Next(n, i + 1) < n.Count && (n[Next(n, i + 1)].Is("OUTER") || n[Next(n, i + 1)].Is("JOIN")))
            { o.Add(Node.Word("LEFT")); continue; }
            // niladic USER / SYSTEM_USER / SESSION_USER (COUNT(USER)) -> 'dbo'
            if (t.Kind == K.Word && (t.Is("USER") || t.Is("SYSTEM_USER") || t.Is("SESSION_USER") || t.Is("CURRENT_USER"))
                && !(o.Count > 0 && o[^1].IsOp(".")) && !(i + 1 < n.Count && (n[i + 1].IsOp(".") || n[i + 1].Kind == K.Group)))
            { o.Add(Node.Raw("'dbo'")); continue; }
            o.Add(t);
        }
        return o;
    }

    static bool IsHint(Node g)
    {
        var ws = g.Kids.Where(k => !k.Trivia && !k.IsOp(",")).ToList();
        return ws.Count > 0 && ws.All(k => k.Kind == K.Word && Hints.Contains(k.Text));
    }

    // A US date text as a parameter value ('1/15/2026' from ToShortDateString) -> ISO text MariaDB reads.
    public static object DateParam(object v) => v is string s && DateLiteral.IsMatch(s) ? DateText(Node.Str(s)).Text : v;

    static Node DateText(Node s)
    {
        var m = DateLiteral.Match(s.Text);
        if (!m.Success) return s;
        int mo = int.Parse(m.Groups[1].Value), d = int.Parse(m.Groups[2].Value), y = int.Parse(m.Groups[3].Value);
        if (mo < 1 || mo > 12 || d < 1 || d > 31) return s;
        if (y < 100) y += y < 50 ? 2000 : 1900;
        int h = m.Groups[5].Success ? int.Parse(m.Groups[5].Value) : 0;
        int mi = m.Groups[6].Success ? int.Parse(m.Groups[6].Value) : 0;
        int se = m.Groups[8].Success ? int.Parse(m.Groups[8].Value) : 0;
        if (m.Groups[10].Success)
        {
            bool pm = char.ToUpperInvariant(m.Groups[10].Value[0]) == 'P';
            if (pm && h < 12) h += 12;
            if (!pm && h == 12) h = 0;
        }
        var text = m.Groups[4].Success ? $"{y:0000}-{mo:00}-{d:00} {h:00}:{mi:00}:{se:00}" : $"{y:0000}-{mo:00}-{d:00}";
        return new Node(K.Str, text);
    }

    // 'a' + b + 'c' -> CONCAT('a', b, 'c') where an operand is a string (literal, string function,
    // CAST/CONVERT to a character type, string parameter); number + number stays as it is.
    List<Node> Concat(List<Node> n)
    {
        var o = new List<Node>();
        int i = 0;
        while (i < n.Count)
        {
            int e = Primary(n, i);
            if (e < 0) { o.Add(n[i]); i++; continue; }
            var operands = new List<List<Node>> { n.GetRange(i, e - i) };
            int k = e;
            while (true)
            {
                int p = Next(n, k);
                if (p >= n.Count || !n[p].IsOp("+")) break;
                int s = Next(n, p + 1);
                // "a + + 'b'": the second + is a unary plus on the next operand
                while (s < n.Count && n[s].IsOp("+")) s = Next(n, s + 1);
                if (s >= n.Count) break;
                int e2 = Primary(n, s);
                if (e2 < 0) break;
                operands.Add(n.GetRange(s, e2 - s));
                k = e2;
            }
            if (operands.Count > 1 && operands.Any(Stringish))
            {
                var kids = new List<Node>();
                for (int j = 0; j < operands.Count; j++)
                {
                    if (j > 0) kids.Add(Node.Raw(", "));
                    kids.AddRange(operands[j]);
                }
                o.Add(Node.Word("CONCAT"));
                o.Add(Node.Group(Functions(kids)));
                i = k;
            }
            else
            {
                o.AddRange(n.GetRange(i, k - i));
                i = k;
            }
        }
        return o;
    }

    // End of the operand starting at i, or -1: literal, variable, name[.name], function call, (group), CASE..END.
    static int Primary(List<Node> n, int i)
    {
        var t = n[i];
        switch (t.Kind)
        {
            case K.Str: case K.Num: case K.Var: case K.SysVar: case K.Group: return i + 1;
            case K.Raw: return t.Text.StartsWith("CONCAT(") || t.Text.StartsWith("'") ? i + 1 : -1;
            case K.Word:
                if (t.Is("NULL")) return i + 1;
                if (t.Is("CASE"))
                {
                    int depth = 0;
                    for (int j = i; j < n.Count; j++)
                    {
                        if (n[j].Is("CASE")) depth++;
                        else if (n[j].Is("END") && --depth == 0) return j + 1;
                    }
                    return -1;
                }
                if (Keywords.Contains(t.Text)) return -1;
                goto case K.QId;
            case K.QId:
            case K.Temp:
                {
                    int j = i + 1;
                    while (j + 1 < n.Count && n[j].IsOp(".") && (n[j + 1].IsName || n[j + 1].IsOp("*"))) j += 2;
                    int g = Next(n, j);
                    if (t.Kind == K.Word && g < n.Count && n[g].Kind == K.Group && j == i + 1) j = g + 1;
                    return j;
                }
        }
        return -1;
    }

    bool Stringish(List<Node> operand)
    {
        var t = operand.FirstOrDefault(x => !x.Trivia);
        if (t == null) return false;
        switch (t.Kind)
        {
            case K.Str: return true;
            case K.Var: return StringParams.Contains(t.Text);
            case K.Raw: return t.Text.StartsWith("CONCAT(") || t.Text.StartsWith("'");
            case K.Group:
                {
                    var inner = t.Kids.Where(x => !x.Trivia).ToList();
                    return inner.Count > 0 && (inner[0].Is("CONCAT") || Stringish(t.Kids));
                }
            case K.Word:
                {
                    var g = operand.FirstOrDefault(x => x.Kind == K.Group);
                    if (g == null) return false;
                    var name = t.Text.ToUpperInvariant();
                    if (StringFuncs.Contains(name)) return true;
                    if (name is "CAST" or "TRY_CAST")
                    {
                        int a = g.Kids.FindLastIndex(x => x.Is("AS"));
                        return a >= 0 && IsCharType(g.Kids.Skip(a + 1).FirstOrDefault(x => !x.Trivia));
                    }
                    if (name is "CONVERT" or "TRY_CONVERT") return IsCharType(g.Kids.FirstOrDefault(x => !x.Trivia));
                    if (name is "ISNULL" or "COALESCE" or "IFNULL") return Args(g.Kids).Any(Stringish);
                    return false;
                }
        }
        return false;
    }

    static bool IsCharType(Node t) => t != null && t.IsName && t.Text.ToLowerInvariant() is "varchar" or "nvarchar" or "char" or "nchar" or "text" or "ntext" or "sysname";

    // Functions: T-SQL name and arguments -> MariaDB.
    List<Node> Functions(List<Node> n)
    {
        var o = new List<Node>(n.Count);
        for (int i = 0; i < n.Count; i++)
        {
            var t = n[i];
            int g = t.Kind == K.Word ? Next(n, i + 1) : -1;
            if (g < 0 || g >= n.Count || n[g].Kind != K.Group || (o.Count > 0 && o[^1].IsOp(".")))
            {
                // CURRENT_TIMESTAMP (no parentheses) -> NOW(3)
                if (t.Is("CURRENT_TIMESTAMP")) { o.Add(Node.Raw("NOW(3)")); continue; }
                o.Add(t);
                continue;
            }
            if ((t.Is("CHAR") || t.Is("NCHAR")) && !ExprContext(o)) { o.Add(t); continue; }
            var rep = Function(t.Up, n[g]);
            if (rep == null) { o.Add(t); continue; }
            o.Add(Node.Raw(rep));
            i = g;
        }
        return o;
    }

    // CHAR(n) is a function after an operator or a keyword like SELECT/THEN; after a name or AS it is a type.
    static bool ExprContext(List<Node> before)
    {
        for (int k = before.Count - 1; k >= 0; k--)
        {
            var p = before[k];
            if (p.Trivia) continue;
            if (p.Kind == K.Op) return p.Text != "(";
            if (p.Kind == K.Raw) return p.Text == ", ";
            if (p.Kind == K.Word) return Keywords.Contains(p.Text) && !p.Is("AS");
            return false;
        }
        return false;
    }

    const string ScopeIdentity = "CAST(NULLIF(LAST_INSERT_ID(), 0) AS DECIMAL(38,0))";

    string Function(string name, Node g)
    {
        var a = Args(g.Kids).Select(x => Lexer.Render(x).Trim()).ToList();
        var raw = Args(g.Kids);
        string A(int k) => k < a.Count ? a[k] : "NULL";
        switch (name)
        {
            case "ISNULL": return $"IFNULL({A(0)}, {A(1)})";                              // ISNULL(a,b) -> IFNULL(a,b)
            case "GETDATE": return "NOW(3)";                                              // GETDATE() -> NOW(3)
            case "GETUTCDATE": return "UTC_TIMESTAMP(3)";                                 // GETUTCDATE() -> UTC_TIMESTAMP(3)
            case "SYSDATETIME": return "NOW(6)";
            case "SYSUTCDATETIME": return "UTC_TIMESTAMP(6)";
            case "LEN": return $"CHAR_LENGTH(RTRIM({A(0)}))";                            // LEN(x): no trailing blanks counted
            case "CHARINDEX": return a.Count > 2 ? $"LOCATE({A(0)}, {A(1)}, {A(2)})" : $"LOCATE({A(0)}, {A(1)})";
            case "SUBSTRING":                                                           // SUBSTRING(x,0,n) -> SUBSTRING(x,1,n-1)
                if (int.TryParse(A(1), out var st) && st < 1) return $"SUBSTRING({A(0)}, 1, ({A(2)}) - {1 - st})";
                return null;
            case "DATALENGTH": return $"LENGTH({A(0)})";                                  // DATALENGTH(x) -> LENGTH(x) (bytes)
            case "NEWID": return "UUID()";
            case "IIF": return $"IF({A(0)}, {A(1)}, {A(2)})";
            case "EOMONTH": return a.Count > 1 ? $"LAST_DAY(DATE_ADD({A(0)}, INTERVAL ({A(1)}) MONTH))" : $"LAST_DAY({A(0)})";
            case "REPLICATE": return $"REPEAT({A(0)}, {A(1)})";
            case "CHAR": return a.Count == 1 && !A(0).Contains(" USING ", StringComparison.OrdinalIgnoreCase) ? $"CHAR({A(0)} USING utf8mb4)" : null;
            case "NCHAR": return $"CHAR({A(0)} USING utf8mb4)";
            case "SQUARE": return $"POW({A(0)}, 2)";
            case "ROUND": return a.Count > 2 && A(2) != "0" ? $"TRUNCATE({A(0)}, {A(1)})" : null;
            case "DB_NAME": return "DATABASE()";
            case "SUSER_SNAME": case "SUSER_NAME": case "USER_NAME": return "'dbo'";
            case "HOST_NAME": return "'localhost'";
            case "APP_NAME": return "''";
            case "SCOPE_IDENTITY": return ScopeIdentity;                                 // SCOPE_IDENTITY() -> LAST_INSERT_ID()
            case "IDENT_CURRENT":                                                       // IDENT_CURRENT('t') -> AUTO_INCREMENT - 1
                // For a table with no rows inserted yet this gives the start value minus 1, where
                // SQL Server's IDENT_CURRENT gives the seed itself.
                return $"(SELECT CAST(AUTO_INCREMENT - 1 AS DECIMAL(38,0)) FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = LOWER({ObjName(A(0))}))";
            case "OBJECT_ID":                                                           // OBJECT_ID('t'[,'U']) -> non-NULL when it exists
                {
                    var on = ObjName(A(0));
                    if (on.Contains('#')) return "NULL";
                    // A name containing # always gives NULL, even 'tempdb..#t', which SQL Server
                    // resolves for an existing temp table. The object type argument is ignored, so
                    // a table or a stored procedure of that name both count as found.
                    return $"(SELECT 1 FROM (SELECT TABLE_NAME AS n FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() UNION ALL SELECT name FROM _tsql_procedure) o WHERE o.n = LOWER({on}) LIMIT 1)";
                }
            case "COL_LENGTH":                                                          // COL_LENGTH('t','c') -> its byte length or NULL
                // Columns without a character octet length report 8 whatever their type, where SQL
                // Server gives the column's own size, for example 4 for int.
                return $"(SELECT IFNULL(CHARACTER_OCTET_LENGTH, 8) FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = LOWER({ObjName(A(0))}) AND COLUMN_NAME = {A(1)})";
            // AES_ENCRYPT's output is not in EncryptByPassPhrase's format, so data encrypted by a
            // real SQL Server cannot be decrypted here, nor the other way round.
            case "ENCRYPTBYPASSPHRASE": return $"AES_ENCRYPT({A(1)}, {A(0)})";          // EncryptByPassPhrase(p, x) -> AES_ENCRYPT(x, p)
            case "DECRYPTBYPASSPHRASE": return $"AES_DECRYPT({A(1)}, {A(0)})";          // DecryptByPassPhrase(p, x) -> AES_DECRYPT(x, p)
            case "DATEADD": return DateAdd(A(0), A(1), A(2));
            case "DATEDIFF": return DateDiff(A(0), A(1), A(2));
            case "DATEPART": return DatePart(A(0), A(1));
            case "DATENAME":
                {
                    var p = A(0).ToLowerInvariant();
                    if (p is "month" or "mm" or "m") return $"MONTHNAME({A(1)})";
                    if (p is "weekday" or "dw" or "w") return $"DAYNAME({A(1)})";
                    return $"CAST({DatePart(A(0), A(1))} AS CHAR)";
                }
            case "CAST":
            case "TRY_CAST":
                {
                    // CAST(x AS varchar(n)) -> CAST(x AS CHAR(n)); AS int -> SIGNED; AS money -> DECIMAL(19,4) ...
                    var kids = g.Kids;
                    int asAt = kids.FindLastIndex(x => x.Is("AS"));
                    if (asAt < 0) return null;
                    var x = Lexer.Render(kids.Take(asAt).ToList()).Trim();
                    var tn = kids.Skip(asAt + 1).Where(k => !k.Trivia).ToList();
                    return Cast(x, kids.Take(asAt).Where(k => !k.Trivia).ToList(), tn[0].Text, tn.Count > 1 && tn[1].Kind == K.Group ? tn[1] : null, null, name == "TRY_CAST");
                }
            case "CONVERT":
            case "TRY_CONVERT":
                {
                    // CONVERT(type, x[, style]) -> CAST / DATE_FORMAT / STR_TO_DATE
                    if (raw.Count < 2) return null;
                    var tn = raw[0].Where(k => !k.Trivia).ToList();
                    return Cast(A(1), raw[1].Where(k => !k.Trivia).ToList(), tn[0].Text, tn.Count > 1 && tn[1].Kind == K.Group ? tn[1] : null, a.Count > 2 ? A(2) : null, name == "TRY_CONVERT");
                }
            case "FORMAT": return Format(A(0), raw.Count > 1 ? raw[1].FirstOrDefault(k => !k.Trivia) : null);
            case "STUFF": return Stuff(raw, a);
            case "ISDATE": return $"(tsql_date({A(0)}) IS NOT NULL)";
            // Only plain decimal numerals count, where SQL Server's ISNUMERIC also accepts forms
            // such as currency symbols, exponents and thousands separators.
            case "ISNUMERIC": return $"(TRIM({A(0)}) REGEXP '^[-+]?[0-9]*[.]?[0-9]+$')";
            case "QUOTENAME": return $"CONCAT('[', {A(0)}, ']')";
            case "ERROR_MESSAGE": return "@__error_message";                          // inside BEGIN CATCH
            case "ERROR_NUMBER": return "@__error_number";
            // Severity, state and line are constants and ERROR_PROCEDURE is always NULL, whatever
            // error was caught.
            case "ERROR_SEVERITY": return "16";
            case "ERROR_STATE": return "1";
            case "ERROR_LINE": return "1";
            case "ERROR_PROCEDURE": return "NULL";
            // MariaDB cuts GROUP_CONCAT results at group_concat_max_len, where SQL Server's
            // STRING_AGG does not truncate.
            case "STRING_AGG": return $"GROUP_CONCAT({A(0)} SEPARATOR {A(1)})";
        }
        return null;
    }

    static string ObjName(string lit)
    {
        // 'dbo.tblX' / '[dbo].[tblX]' -> 'tblX'
        if (!lit.StartsWith("'") && !lit.StartsWith("N'")) return lit;
        var s = lit.Substring(lit.IndexOf('\'') + 1).TrimEnd('\'');
        s = s.Replace("[", "").Replace("]", "");
        if (s.Contains('.')) s = s.Substring(s.LastIndexOf('.') + 1);
        return "'" + s + "'";
    }

    static string Unit(string part)
    {
        switch (part.ToLowerInvariant().Trim('\'', '"'))
        {
            case "year": case "yy": case "yyyy": return "YEAR";
            case "quarter": case "qq": case "q": return "QUARTER";
            case "month": case "mm": case "m": return "MONTH";
            case "dayofyear": case "dy": case "y": case "day": case "dd": case "d": case "weekday": case "dw": case "w": return "DAY";
            case "week": case "wk": case "ww": return "WEEK";
            case "hour": case "hh": return "HOUR";
            case "minute": case "mi": case "n": return "MINUTE";
            case "second": case "ss": case "s": return "SECOND";
            case "millisecond": case "ms": return "MILLISECOND";
        }
        return part.ToUpperInvariant();
    }

    // DATEADD(day, n, d) -> DATE_ADD(d, INTERVAL (n) DAY)
    static string DateAdd(string part, string n, string d)
    {
        var u = Unit(part);
        if (u == "MILLISECOND") return $"DATE_ADD({d}, INTERVAL ({n}) * 1000 MICROSECOND)";
        return $"DATE_ADD({d}, INTERVAL ({n}) {u})";
    }

    // DATEDIFF(month, a, b) -> boundaries crossed, as SQL Server counts them
    static string DateDiff(string part, string a, string b)
    {
        switch (Unit(part))
        {
            case "YEAR": return $"(YEAR({b}) - YEAR({a}))";
            case "QUARTER": return $"((YEAR({b}) * 4 + QUARTER({b})) - (YEAR({a}) * 4 + QUARTER({a})))";
            case "MONTH": return $"((YEAR({b}) * 12 + MONTH({b})) - (YEAR({a}) * 12 + MONTH({a})))";
            case "DAY": return $"DATEDIFF({b}, {a})";
            case "WEEK": return $"FLOOR((DATEDIFF({b}, {a}) + DAYOFWEEK({a}) - 1) / 7)";
            case "HOUR": return $"TIMESTAMPDIFF(HOUR, DATE_FORMAT({a}, '%Y-%m-%d %H:00:00'), DATE_FORMAT({b}, '%Y-%m-%d %H:00:00'))";
            case "MINUTE": return $"TIMESTAMPDIFF(MINUTE, DATE_FORMAT({a}, '%Y-%m-%d %H:%i:00'), DATE_FORMAT({b}, '%Y-%m-%d %H:%i:00'))";
            case "SECOND": return $"TIMESTAMPDIFF(SECOND, DATE_FORMAT({a}, '%Y-%m-%d %H:%i:%s'), DATE_FORMAT({b}, '%Y-%m-%d %H:%i:%s'))";
            case "MILLISECOND": return $"(TIMESTAMPDIFF(MICROSECOND, {a}, {b}) DIV 1000)";
        }
        return $"TIMESTAMPDIFF({Unit(part)}, {a}, {b})";
    }

    // DATEPART(year, d) -> YEAR(d) ...
    static string DatePart(string part, string d)
    {
        switch (part.ToLowerInvariant())
        {
            case "year": case "yy": case "yyyy": return $"YEAR({d})";
            case "quarter": case "qq": case "q": return $"QUARTER({d})";
            case "month": case "mm": case "m": return $"MONTH({d})";
            case "dayofyear": case "dy": case "y": return $"DAYOFYEAR({d})";
            case "day": case "dd": case "d": return $"DAYOFMONTH({d})";
            // DAYOFWEEK counts Sunday as 1. This matches SQL Server only under its default
            // DATEFIRST of 7, and Statement ignores SET DATEFIRST.
            case "weekday": case "dw": case "w": return $"DAYOFWEEK({d})";
            case "week": case "wk": case "ww": return $"FLOOR((DAYOFYEAR({d}) + DAYOFWEEK(MAKEDATE(YEAR({d}), 1)) - 2) / 7) + 1";
            case "hour": case "hh": return $"HOUR({d})";
            case "minute": case "mi": case "n": return $"MINUTE({d})";
            case "second": case "ss": case "s": return $"SECOND({d})";
            case "millisecond": case "ms": return $"FLOOR(MICROSECOND({d}) / 1000)";
        }
        return $"EXTRACT({part} FROM {d})";
    }

    // CONVERT styles -> DATE_FORMAT patterns
    static string StyleFormat(string style)
    {
        switch (style?.Trim())
        {
            case "1": return "%m/%d/%y";
            case "101": return "%m/%d/%Y";
            case "2": return "%y.%m.%d";
            case "102": return "%Y.%m.%d";
            case "3": return "%d/%m/%y";
            case "103": return "%d/%m/%Y";
            case "4": return "%d.%m.%y";
            case "104": return "%d.%m.%Y";
            case "5": return "%d-%m-%y";
            case "105": return "%d-%m-%Y";
            case "6": return "%d %b %y";
            case "106": return "%d %b %Y";
            case "7": return "%b %d, %y";
            case "107": return "%b %d, %Y";
            case "8": case "108": case "24": return "%H:%i:%s";
            case "10": return "%m-%d-%y";
            case "110": return "%m-%d-%Y";
            case "11": return "%y/%m/%d";
            case "111": return "%Y/%m/%d";
            case "12": return "%y%m%d";
            case "112": return "%Y%m%d";
            case "20": case "120": return "%Y-%m-%d %H:%i:%s";
            case "21": case "121": case "25": return "%Y-%m-%d %H:%i:%s.%f";
            case "23": return "%Y-%m-%d";
            case "126": case "127": return "%Y-%m-%dT%H:%i:%s.%f";
            case "0": case "100": return "%b %e %Y %l:%i%p";
            case "9": case "109": return "%b %e %Y %l:%i:%s:%f%p";
            case "13": case "113": return "%d %b %Y %H:%i:%s:%f";
            case "14": case "114": return "%H:%i:%s:%f";
            case "130": case "131": return "%d/%m/%Y %l:%i:%s:%f%p";   // Hijri styles: shown as Gregorian
        }
        return null;
    }

    string Cast(string x, List<Node> xNodes, string type, Node args, string style, bool tryCast)
    {
        var tl = type.ToLowerInvariant();
        bool xIsLiteral = xNodes.Count == 1 && xNodes[0].Kind == K.Str;
        bool xIsName = xNodes.Count > 0 && xNodes.All(k => k.IsName || k.IsOp("."));
        string len = args == null ? null : Lexer.Render(args.Kids).Trim();
        switch (tl)
        {
            case "varchar": case "nvarchar": case "char": case "nchar": case "text": case "ntext": case "sysname": case "xml":
                {
                    string fmt = StyleFormat(style);
                    string v = fmt != null ? $"DATE_FORMAT({x}, '{fmt}')" : x;
                    // CAST(x AS varchar) without a length: 30 characters
                    if (len == null) len = tl is "char" or "nchar" ? "1" : "30";
                    if (len.Equals("max", StringComparison.OrdinalIgnoreCase) || tl is "text" or "ntext" or "xml") return $"CAST({v} AS CHAR)";
                    return $"LEFT(CAST({v} AS CHAR), {len})";
                }
            case "int": case "integer": case "bigint": case "smallint": case "tinyint":
                if (tryCast) return $"(CASE WHEN TRIM({x}) REGEXP '^[-+]?[0-9]+$' THEN CAST({x} AS SIGNED) END)";
                return $"CAST({x} AS SIGNED)";
            case "bit": return $"(CASE WHEN {x} IS NULL THEN NULL WHEN {x} IN ('true', 'TRUE') THEN 1 WHEN {x} IN ('false', 'FALSE') THEN 0 WHEN {x} <> 0 THEN 1 ELSE 0 END)";
            case "money": case "smallmoney": case "decimal": case "numeric": case "float": case "real":
                {
                    string t = tl switch
                    {
                        "money" => "DECIMAL(19,4)",
                        "smallmoney" => "DECIMAL(10,4)",
                        "float" => "DOUBLE",
                        "real" => "FLOAT",
                        _ => "DECIMAL" + (len != null ? "(" + len + ")" : "(18,0)")
                    };
                    if (tryCast) return $"(CASE WHEN TRIM({x}) REGEXP '^[-+]?[0-9]*[.]?[0-9]+$' THEN CAST({x} AS {t}) END)";
                    return $"CAST({x} AS {t})";
                }
            case "datetime": case "smalldatetime": case "datetime2": case "date": case "time": case "datetimeoffset":
                {
                    // datetime2, datetimeoffset and smalldatetime all become DATETIME(3), and time
                    // becomes TIME(3). Fractions beyond milliseconds are cut and offsets dropped,
                    // where SQL Server keeps up to seven digits.
                    string t = tl == "date" ? "DATE" : tl == "time" ? "TIME(3)" : "DATETIME(3)";
                    string fmt = StyleFormat(style);
                    if (xIsLiteral)
                    {
                        var lit = DateText(xNodes[0]);
                        if (fmt != null && lit == xNodes[0]) return $"CAST(STR_TO_DATE({x}, '{fmt}') AS {t})";
                        return $"CAST({Lexer.Render(new List<Node> { lit })} AS {t})";
                    }
                    if (fmt != null && !xIsName) return $"CAST(IFNULL(STR_TO_DATE({x}, '{fmt}'), tsql_date({x})) AS {t})";
                    if (xIsName && !tryCast) return $"CAST({x} AS {t})";
                    // parameters, expressions, text: m/d/yyyy as well as ISO
                    return $"CAST(tsql_date({x}) AS {t})";
                }
            case "uniqueidentifier": return $"CAST({x} AS CHAR(36))";
            case "varbinary": case "binary": case "image": return $"CAST({x} AS BINARY)";
        }
        return null;
    }

    // FORMAT(x, 'c') / FORMAT(x, 'N2') / FORMAT(d, 'yyyyMMdd')
    static string Format(string x, Node f)
    {
        if (f == null || f.Kind != K.Str) return null;
        var p = f.Text;
        // Currency always uses a dollar sign with two decimals, and a culture argument is ignored,
        // where SQL Server formats by the given or session culture.
        if (p is "c" or "C" or "C2" or "c2") return $"CONCAT(IF({x} < 0, '-', ''), '$', FORMAT(ABS({x}), 2))";
        var m = Regex.Match(p, @"^[NnFf](\d)?$");
        if (m.Success)
        {
            var d = m.Groups[1].Success ? m.Groups[1].Value : "2";
            return char.ToUpperInvariant(p[0]) == 'N' ? $"FORMAT({x}, {d})" : $"CAST(ROUND({x}, {d}) AS CHAR)";
        }
        var sb = new StringBuilder();
        for (int i = 0; i < p.Length;)
        {
            int run = 1;
            while (i + run < p.Length && p[i + run] == p[i]) run++;
            var tok = p.Substring(i, run);
            sb.Append(tok switch
            {
                "yyyy" => "%Y", "yy" => "%y", "MM" => "%m", "M" => "%c", "dd" => "%d", "d" => "%e", "MMM" => "%b", "MMMM" => "%M",
                "HH" => "%H", "H" => "%k", "hh" => "%h", "h" => "%l", "mm" => "%i", "ss" => "%s", "tt" => "%p", "fff" => "%f",
                "dddd" => "%W", "ddd" => "%a",
                _ => tok.Replace("%", "%%")
            });
            i += run;
        }
        return $"DATE_FORMAT({x}, '{sb}')";
    }

    // STUFF((SELECT ',' + x FROM t ... FOR XML PATH('')), 1, 1, '') -> (SELECT GROUP_CONCAT(x SEPARATOR ',') FROM t ...)
    // STUFF(s, start, len, r) -> INSERT(s, start, len, r)
    string Stuff(List<List<Node>> raw, List<string> a)
    {
        if (a.Count != 4) return null;
        var first = Trim(raw[0]);
        if (first.Count == 1 && first[0].Kind == K.Group)
        {
            var q = Trim(first[0].Kids);
            int forAt = q.FindIndex(t => t.Is("FOR"));
            if (q.Count > 0 && q[0].Is("SELECT") && forAt > 0 && q.Skip(forAt).Any(t => t.Is("XML")))
            {
                int from = q.FindIndex(t => t.Is("FROM"));
                var item = Trim(q.GetRange(1, (from < 0 ? forAt : from) - 1));
                string distinct = "";
                if (item.Count > 0 && item[0].Is("DISTINCT")) { distinct = "DISTINCT "; item = Trim(item.Skip(1).ToList()); }
                // the item was CONCAT(sep, x) after the + rule
                string sep = "','", expr = Lexer.Render(item);
                if (item.Count >= 2 && item[0].Is("CONCAT") && item[1].Kind == K.Group)
                {
                    var parts = Args(item[1].Kids);
                    sep = Lexer.Render(parts[0]).Trim();
                    expr = parts.Count == 2 ? Lexer.Render(parts[1]).Trim() : "CONCAT(" + string.Join(", ", parts.Skip(1).Select(x => Lexer.Render(x).Trim())) + ")";
                }
                var rest = from < 0 ? "" : Lexer.Render(q.GetRange(from, forAt - from)).Trim();
                // ORDER BY inside the subquery goes inside GROUP_CONCAT
                var ob = Regex.Match(rest, @"\sORDER\s+BY\s+(.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                string order = "";
                if (ob.Success) { order = " ORDER BY " + ob.Groups[1].Value; rest = rest.Substring(0, ob.Index); }
                                return $"INSERT((SELECT CONCAT({sep}, GROUP_CONCAT({distinct}{expr}{order} SEPARATOR {sep})) {rest}), {a[1]}, {a[2]}, {a[3]})";
            }
        }
        return $"INSERT({a[0]}, {a[1]}, {a[2]}, {a[3]})";
    }

    // SELECT [DISTINCT] TOP n / TOP (n) [PERCENT] ... -> ... LIMIT n at the end of the same (sub)query
    // UPDATE TOP (n) / DELETE TOP (n) -> LIMIT n
    List<Node> Top(List<Node> n)
    {
        for (int i = 0; i < n.Count; i++)
        {
            if (!(n[i].Is("SELECT") || n[i].Is("UPDATE") || n[i].Is("DELETE"))) continue;
            int j = Next(n, i + 1);
            if (j < n.Count && (n[j].Is("DISTINCT") || n[j].Is("ALL"))) j = Next(n, j + 1);
            if (j >= n.Count || !n[j].Is("TOP")) continue;
            int v = Next(n, j + 1);
            if (v >= n.Count) continue;
            string count = n[v].Kind == K.Group ? Lexer.Render(n[v].Kids).Trim() : n[v].Text;
            int end = v + 1;
            bool percent = false;
            int p = Next(n, end);
            if (p < n.Count && n[p].Is("PERCENT")) { percent = true; end = p + 1; p = Next(n, end); }
            // WITH TIES is removed, so rows tied with the last counted row are not returned as SQL
            // Server would return them.
            if (p < n.Count && n[p].Is("WITH") && Next(n, p + 1) < n.Count && n[Next(n, p + 1)].Is("TIES")) end = Next(n, p + 1) + 1;
            n.RemoveRange(j, end - j);
            // the (sub)query ends at the end of this level, or at a ; / set operator that follows
            int stop = n.Count;
            if (percent && count == "100") continue;
            n.Insert(stop, Node.Raw(percent ? $" LIMIT __TOPPERCENT_{count}__" : $" LIMIT {count}"));
        }
        return n;
    }

    // ---------------------------------------------------------------- helpers

    public static List<Node> Trim(List<Node> n)
    {
        int s = 0, e = n.Count;
        while (s < e && (n[s].Trivia || n[s].IsOp(";"))) s++;
        while (e > s && (n[e - 1].Trivia || n[e - 1].IsOp(";"))) e--;
        return n.GetRange(s, e - s);
    }

    public static int Next(List<Node> n, int i)
    {
        while (i < n.Count && n[i].Trivia) i++;
        return i;
    }

    static string Word(List<Node> n, int k)
    {
        int c = 0;
        foreach (var t in n)
        {
            if (t.Trivia) continue;
            if (c++ == k) return t.Kind == K.Word ? t.Up : t.Text.ToUpperInvariant();
        }
        return "";
    }

    static int TopIndex(List<Node> n, string word, int from = 0)
    {
        for (int i = from; i < n.Count; i++) if (n[i].Is(word)) return i;
        return -1;
    }

    // End (exclusive) of a possibly dotted name starting at i.
    static int NameEnd(List<Node> n, int i)
    {
        int j = i + 1;
        while (j + 1 < n.Count && n[j].IsOp(".") && (n[j + 1].IsName || n[j + 1].Kind == K.Temp)) j += 2;
        return j;
    }

    public static List<List<Node>> Args(List<Node> kids)
    {
        var r = new List<List<Node>>();
        var cur = new List<Node>();
        foreach (var k in kids)
        {
            if (k.IsOp(",")) { r.Add(cur); cur = new List<Node>(); continue; }
            if (k.Kind == K.Raw && k.Text == ", ") { r.Add(cur); cur = new List<Node>(); continue; }
            cur.Add(k);
        }
        if (cur.Count > 0 || r.Count > 0) r.Add(cur);
        return r;
    }
}
