// Stand-in for Microsoft SQL Server: splits a T-SQL batch into statements and control-of-flow blocks.
namespace SqlServer;

public abstract class Stmt { }
public sealed class SimpleStmt : Stmt { public List<Node> Nodes; }
public sealed class BlockStmt : Stmt { public List<Stmt> Body = new(); }
public sealed class IfStmt : Stmt { public List<Node> Cond; public Stmt Then; public Stmt Else; }
public sealed class WhileStmt : Stmt { public List<Node> Cond; public Stmt Body; }
public sealed class TryStmt : Stmt { public BlockStmt Try; public BlockStmt Catch; }
public sealed class ReturnStmt : Stmt { public List<Node> Value; }

public static class Batch
{
    static readonly HashSet<string> Starters = new(StringComparer.OrdinalIgnoreCase)
    {
        "SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "EXEC", "EXECUTE", "CREATE", "ALTER", "DROP",
        "TRUNCATE", "PRINT", "RETURN", "IF", "WHILE", "BEGIN", "RAISERROR", "THROW", "USE", "GRANT", "DBCC",
        "COMMIT", "ROLLBACK", "SAVE", "WITH", "MERGE", "BREAK", "CONTINUE", "GOTO", "OPEN", "CLOSE", "FETCH", "DEALLOCATE"
    };

    // "GO" on a line of its own separates batches in scripts.
    public static List<string> SplitGo(string script)
    {
        var batches = new List<string>();
        var cur = new System.Text.StringBuilder();
        foreach (var line in script.Replace("\r\n", "\n").Split('\n'))
        {
            var t = line.Trim();
            // A count after GO, as in GO 5, is dropped and the batch is kept once, where sqlcmd
            // would run it that many times.
            if (t.Equals("GO", StringComparison.OrdinalIgnoreCase) || t.StartsWith("GO ", StringComparison.OrdinalIgnoreCase) && t.Length < 12)
            {
                if (cur.ToString().Trim().Length > 0) batches.Add(cur.ToString());
                cur.Clear();
            }
            else cur.Append(line).Append('\n');
        }
        if (cur.ToString().Trim().Length > 0) batches.Add(cur.ToString());
        return batches;
    }

    public static List<Stmt> Parse(string sql) => ParseList(Lexer.Parse(sql));

    public static List<Stmt> ParseList(List<Node> nodes)
    {
        int i = 0;
        var list = new List<Stmt>();
        while (true)
        {
            var s = ParseOne(nodes, ref i, false);
            if (s == null) break;
            list.Add(s);
        }
        return list;
    }

    static int Skip(List<Node> n, int i)
    {
        while (i < n.Count && (n[i].Trivia || n[i].IsOp(";"))) i++;
        return i;
    }

    static int SkipTrivia(List<Node> n, int i)
    {
        while (i < n.Count && n[i].Trivia) i++;
        return i;
    }

    static Stmt ParseOne(List<Node> n, ref int i, bool inBlock)
    {
        i = Skip(n, i);
        if (i >= n.Count) return null;
        var t = n[i];
        if (inBlock && t.Is("END")) return null;
        if (t.Is("IF"))
        {
            i++;
            var cond = Until(n, ref i, stopAtStarter: true);
            var st = new IfStmt { Cond = cond, Then = ParseOne(n, ref i, inBlock) };
            int j = Skip(n, i);
            if (j < n.Count && n[j].Is("ELSE")) { i = j + 1; st.Else = ParseOne(n, ref i, inBlock); }
            return st;
        }
        if (t.Is("WHILE"))
        {
            i++;
            var cond = Until(n, ref i, stopAtStarter: true);
            return new WhileStmt { Cond = cond, Body = ParseOne(n, ref i, inBlock) };
        }
        if (t.Is("BEGIN"))
        {
            int j = SkipTrivia(n, i + 1);
            bool tran = j < n.Count && (n[j].Is("TRAN") || n[j].Is("TRANSACTION") || n[j].Is("DISTRIBUTED"));
            bool isTry = j < n.Count && n[j].Is("TRY");
            if (isTry)
            {
                i = j + 1;
                var tryBlock = Block(n, ref i);
                EndWord(n, ref i, "TRY");
                int k = Skip(n, i);
                var ts = new TryStmt { Try = tryBlock, Catch = new BlockStmt() };
                // A TRY block with no BEGIN CATCH after it is taken with an empty catch, where SQL
                // Server rejects it as a syntax error.
                if (k < n.Count && n[k].Is("BEGIN") && SkipTrivia(n, k + 1) < n.Count && n[SkipTrivia(n, k + 1)].Is("CATCH"))
                {
                    i = SkipTrivia(n, k + 1) + 1;
                    ts.Catch = Block(n, ref i);
                    EndWord(n, ref i, "CATCH");
                }
                return ts;
            }
            if (!tran)
            {
                i++;
                return Block(n, ref i);
            }
        }
        if (t.Is("RETURN"))
        {
            i++;
            var v = Until(n, ref i, stopAtStarter: true);
            return new ReturnStmt { Value = v };
        }
        return new SimpleStmt { Nodes = Simple(n, ref i) };
    }

    static BlockStmt Block(List<Node> n, ref int i)
    {
        var b = new BlockStmt();
        while (true)
        {
            var s = ParseOne(n, ref i, true);
            if (s == null) break;
            b.Body.Add(s);
        }
        i = Skip(n, i);
        // A block that reaches the end of the batch without END is taken as closed, where SQL
        // Server reports a syntax error.
        if (i < n.Count && n[i].Is("END")) i++;
        return b;
    }

    static void EndWord(List<Node> n, ref int i, string w)
    {
        int j = SkipTrivia(n, i);
        if (j < n.Count && n[j].Is(w)) i = j + 1;
    }

    // The condition of IF/WHILE, or the value of RETURN: up to the next statement keyword.
    static List<Node> Until(List<Node> n, ref int i, bool stopAtStarter)
    {
        var r = new List<Node>();
        int caseDepth = 0;
        while (i < n.Count)
        {
            var t = n[i];
            if (t.IsOp(";")) break;
            if (t.Is("CASE")) caseDepth++;
            else if (t.Is("END")) { if (caseDepth == 0) break; caseDepth--; }
            else if (caseDepth == 0 && t.Kind == K.Word && (Starters.Contains(t.Text) || t.Is("ELSE")) && stopAtStarter && r.Any(x => !x.Trivia)) break;
            r.Add(t);
            i++;
        }
        return r;
    }

    static string FirstWord(List<Node> s)
    {
        foreach (var x in s) if (!x.Trivia) return x.Kind == K.Word ? x.Up : "";
        return "";
    }

    // One plain statement: up to ';', END/ELSE of a block, or the keyword that starts the next statement.
    static List<Node> Simple(List<Node> n, ref int i)
    {
        var r = new List<Node>();
        int caseDepth = 0;
        string main = null;          // the statement's verb (after a CTE: the verb that follows it)
        bool valuesSeen = false, setSeen = false, wholeBatch = false;
        Node prev = null;
        while (i < n.Count)
        {
            var t = n[i];
            if (t.Trivia) { r.Add(t); i++; continue; }
            if (wholeBatch) { r.Add(t); i++; continue; }
            if (t.IsOp(";")) { i++; break; }
            if (t.Kind == K.Word)
            {
                var u = t.Up;
                if (u == "CASE") caseDepth++;
                else if (u == "END")
                {
                    if (caseDepth == 0) break;
                    caseDepth--;
                }
                else if (u == "ELSE" && caseDepth == 0) break;
                else if (caseDepth == 0 && r.Count > 0 && main != null && Starters.Contains(u) && NewStatement(u, main, prev, valuesSeen, setSeen, n, i))
                    break;
                if (main == null)
                {
                    if (r.All(x => x.Trivia))
                    {
                        main = u == "WITH" ? null : u;
                        // Any CREATE or ALTER of a procedure, view, function or trigger takes the
                        // rest of the batch as its body, even after other statements, while SQL
                        // Server rejects such a statement unless it is the first in its batch.
                        if (u == "CREATE" || u == "ALTER")
                        {
                            int j = SkipTrivia(n, i + 1);
                            if (j < n.Count && n[j].Is("OR")) j = SkipTrivia(n, SkipTrivia(n, j + 1) + 1);
                            if (j < n.Count && (n[j].Is("PROC") || n[j].Is("PROCEDURE") || n[j].Is("VIEW") || n[j].Is("FUNCTION") || n[j].Is("TRIGGER")))
                                wholeBatch = true;
                        }
                    }
                    else if (u is "SELECT" or "INSERT" or "UPDATE" or "DELETE" or "MERGE") main = u;
                }
                if (u == "VALUES") valuesSeen = true;
                if (u == "SET") setSeen = true;
            }
            else if (main == null && r.All(x => x.Trivia)) main = "?";
            r.Add(t);
            prev = t;
            i++;
        }
        return r;
    }

    static bool NewStatement(string u, string main, Node prev, bool valuesSeen, bool setSeen, List<Node> n, int i)
    {
        bool afterOn = prev != null && (prev.Is("ON") || prev.Is("FOR"));
        switch (u)
        {
            case "SELECT":
                if (prev != null && (prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT") || prev.Is("AS"))) return false;
                if (main == "INSERT") return valuesSeen;
                return true;
            case "UPDATE":
            case "DELETE":
            case "INSERT":
                return !afterOn;
            case "SET":
                if (main == "UPDATE" && !setSeen) return false;
                if (afterOn || (prev != null && (prev.Is("DELETE") || prev.Is("UPDATE")))) return false;
                if (main == "ALTER") return false;
                return true;
            case "WITH":
                {
                    int j = SkipTrivia(n, i + 1);
                    return j < n.Count && n[j].IsName && !n[j].Is("CHECK") && !n[j].Is("NOCHECK");
                }
            case "BEGIN":
            case "SAVE":
            case "CREATE":
                return !afterOn;
            case "DROP":
            case "ALTER":
                return main != "ALTER";
            case "COMMIT":
            case "ROLLBACK":
                return true;
            case "CLOSE":
            case "OPEN":
            case "FETCH":
            case "USE":
                return main != "DECLARE";
            default:
                return true;
        }
    }
}
