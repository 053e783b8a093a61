// Stand-in for Microsoft SQL Server: stored procedures. CREATE PROCEDURE keeps the T-SQL text in the table
// _tsql_procedure; a call runs the body through the same interpreter and translator as any batch, with the
// parameters as user variables @name (OUTPUT ones read back at the end, RETURN n as the return status).
namespace SqlServer;

public sealed class ProcParam
{
    public string Name;          // with @
    public List<Node> Default;   // null: none
    public bool Output;
}

public static class Procedures
{
    public const string Table = "_tsql_procedure";
    public const string Setup = "CREATE TABLE IF NOT EXISTS _tsql_procedure (name VARCHAR(128) NOT NULL PRIMARY KEY, definition LONGTEXT NOT NULL)";

    // CREATE [OR ALTER] PROC[EDURE] name ... -> the procedure's name
    public static string NameOf(List<Node> n)
    {
        int i = 0;
        while (!(n[i].Is("PROC") || n[i].Is("PROCEDURE"))) i++;
        i = Translator.Next(n, i + 1);
        string last = null;
        while (i < n.Count && (n[i].IsName || n[i].IsOp(".")))
        {
            if (n[i].IsName) last = n[i].Text;
            i++;
        }
        return last;
    }

    // Parameters and body of a stored CREATE PROCEDURE text.
    public static (List<ProcParam> Params, List<Node> Body) Parse(string definition)
    {
        var n = Lexer.Parse(definition);
        int i = 0;
        while (!(n[i].Is("PROC") || n[i].Is("PROCEDURE"))) i++;
        i = Translator.Next(n, i + 1);
        while (i < n.Count && (n[i].IsName || n[i].IsOp("."))) i++;
        var pnodes = new List<Node>();
        while (i < n.Count)
        {
            var t = n[i];
            if (t.Is("AS") && LastSig(pnodes)?.Kind != K.Var) break;
            if (t.Is("WITH") && !pnodes.Any(x => x.IsOp("="))) { while (i < n.Count && !n[i].Is("AS")) i++; break; }
            pnodes.Add(t);
            i++;
        }
        var body = n.Skip(i + 1).ToList();
        var tp = Translator.Trim(pnodes);
        if (tp.Count == 1 && tp[0].Kind == K.Group) tp = tp[0].Kids;
        var ps = new List<ProcParam>();
        foreach (var a in Translator.Args(tp))
        {
            var p = Translator.Trim(a);
            if (p.Count == 0 || p[0].Kind != K.Var) continue;
            var pp = new ProcParam { Name = p[0].Text, Output = p.Any(t => t.Is("OUTPUT") || t.Is("OUT")) };
            int eq = p.FindIndex(t => t.IsOp("="));
            if (eq >= 0) pp.Default = p.Skip(eq + 1).TakeWhile(t => !t.Is("OUTPUT") && !t.Is("OUT") && !t.Is("READONLY")).ToList();
            ps.Add(pp);
        }
        return (ps, body);
    }

    static Node LastSig(List<Node> l)
    {
        for (int i = l.Count - 1; i >= 0; i--) if (!l[i].Trivia) return l[i];
        return null;
    }
}
