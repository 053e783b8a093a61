// Stand-in for Microsoft SQL Server: the T-SQL lexer and the node tree the translator works on.
using System.Text;

namespace SqlServer;

public enum K { Space, Comment, Str, Word, QId, Num, Var, SysVar, Temp, Op, Group, Raw }

public sealed class Node
{
    public K Kind;
    public string Text;          // Word: as written; QId: the name inside [..] or ".."; Str: the value; Raw: output text
    public bool National;        // N'..'
    public List<Node> Kids;      // Group: what stands between ( and )

    public Node(K kind, string text) { Kind = kind; Text = text; }
    public static Node Group(List<Node> kids) => new Node(K.Group, "()") { Kids = kids };
    public static Node Raw(string s) => new Node(K.Raw, s);
    public static Node Word(string s) => new Node(K.Word, s);
    public static Node Op(string s) => new Node(K.Op, s);
    public static Node Str(string s) => new Node(K.Str, s);
    public static Node Sp() => new Node(K.Space, " ");

    public bool Is(string word) => (Kind == K.Word) && string.Equals(Text, word, StringComparison.OrdinalIgnoreCase);
    public bool IsOp(string op) => Kind == K.Op && Text == op;
    public bool IsName => Kind == K.Word || Kind == K.QId;
    public bool Trivia => Kind == K.Space || Kind == K.Comment;
    public string Up => Text.ToUpperInvariant();

    public override string ToString() => Lexer.Render(new List<Node> { this });
}

public static class Lexer
{
    // Splits T-SQL text into tokens and nests parenthesised parts into Group nodes.
    public static List<Node> Parse(string sql)
    {
        var toks = Tokens(sql);
        int i = 0;
        return Nest(toks, ref i, false);
    }

    static List<Node> Nest(List<Node> toks, ref int i, bool inGroup)
    {
        var list = new List<Node>();
        while (i < toks.Count)
        {
            var t = toks[i++];
            if (t.IsOp("(")) { list.Add(Node.Group(Nest(toks, ref i, true))); continue; }
            // A closing parenthesis with no open group is dropped, and text that ends inside a
            // group closes it silently, whereas SQL Server rejects unbalanced parentheses with a
            // syntax error.
            if (t.IsOp(")")) { if (inGroup) return list; continue; }
            list.Add(t);
        }
        return list;
    }

    public static List<Node> Tokens(string s)
    {
        var r = new List<Node>();
        int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            int st = i;
            if (char.IsWhiteSpace(c))
            {
                while (i < n && char.IsWhiteSpace(s[i])) i++;
                r.Add(new Node(K.Space, s.Substring(st, i - st)));
            }
            else if (c == '-' && i + 1 < n && s[i + 1] == '-')
            {
                while (i < n && s[i] != '\n') i++;
                r.Add(new Node(K.Comment, s.Substring(st, i - st)));
            }
            else if (c == '/' && i + 1 < n && s[i + 1] == '*')
            {
                int depth = 0;
                // A block comment left open runs to the end of the text without error, whereas SQL
                // Server reports a missing end comment mark.
                while (i < n)
                {
                    if (s[i] == '/' && i + 1 < n && s[i + 1] == '*') { depth++; i += 2; }
                    else if (s[i] == '*' && i + 1 < n && s[i + 1] == '/') { depth--; i += 2; if (depth == 0) break; }
                    else i++;
                }
                r.Add(new Node(K.Comment, s.Substring(st, i - st)));
            }
            else if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\''))
            {
                bool nat = c != '\'';
                if (nat) i++;
                i++;
                var sb = new StringBuilder();
                // A string with no closing quote runs to the end of the text without error,
                // whereas SQL Server reports an unclosed quotation mark.
                while (i < n)
                {
                    if (s[i] == '\'') { if (i + 1 < n && s[i + 1] == '\'') { sb.Append('\''); i += 2; continue; } i++; break; }
                    sb.Append(s[i++]);
                }
                r.Add(new Node(K.Str, sb.ToString()) { National = nat });
            }
            else if (c == '[' || c == '"')
            {
                // Double quotes always delimit an identifier here, unlike SQL Server, where with
                // QUOTED_IDENTIFIER OFF they delimit a string literal.
                char close = c == '[' ? ']' : '"';
                i++;
                var sb = new StringBuilder();
                while (i < n)
                {
                    if (s[i] == close) { if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; continue; } i++; break; }
                    sb.Append(s[i++]);
                }
                r.Add(new Node(K.QId, sb.ToString()));
            }
            else if (c == '@' || c == '#')
            {
                i++;
                bool two = i < n && s[i] == c;
                if (two) i++;
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                var text = s.Substring(st, i - st);
                r.Add(new Node(c == '#' ? K.Temp : (two ? K.SysVar : K.Var), text));
            }
            else if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
                {
                    i += 2;
                    while (i < n && Uri.IsHexDigit(s[i])) i++;
                }
                else
                {
                    while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                    if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || s[i + 1] == '-' || s[i + 1] == '+'))
                    {
                        i += 2;
                        while (i < n && char.IsDigit(s[i])) i++;
                    }
                }
                r.Add(new Node(K.Num, s.Substring(st, i - st)));
            }
            else if (char.IsLetter(c) || c == '_')
            {
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '$' || s[i] == '#' || s[i] == '@')) i++;
                r.Add(new Node(K.Word, s.Substring(st, i - st)));
            }
            else
            {
                string two = i + 1 < n ? s.Substring(i, 2) : null;
                if (two is "<>" or "!=" or "<=" or ">=" or "!<" or "!>" or "::" or "+=" or "-=" or "*=" or "/=" or "||")
                {
                    i += 2;
                    r.Add(new Node(K.Op, two));
                }
                else
                {
                    i++;
                    r.Add(new Node(K.Op, c.ToString()));
                }
            }
        }
        return r;
    }

    // MariaDB text of a node list.
    public static string Render(List<Node> nodes)
    {
        var sb = new StringBuilder();
        Render(nodes, sb);
        return sb.ToString();
    }

    static void Render(List<Node> nodes, StringBuilder sb)
    {
        foreach (var t in nodes)
        {
            switch (t.Kind)
            {
                case K.Group:
                    sb.Append('(');
                    Render(t.Kids, sb);
                    sb.Append(')');
                    break;
                case K.Str:
                    if (t.National) sb.Append('N');
                    sb.Append('\'').Append(t.Text.Replace("'", "''")).Append('\'');
                    break;
                case K.QId:
                case K.Temp:
                    sb.Append('`').Append(t.Text.Replace("`", "``")).Append('`');
                    break;
                case K.Comment:
                    // -- comments need a space after the dashes in MariaDB; keep line structure
                    if (t.Text.StartsWith("--")) sb.Append("/*").Append(t.Text.Substring(2).Replace("*/", "* /")).Append("*/");
                    else sb.Append(t.Text);
                    break;
                case K.Op:
                    if (sb.Length > 0 && t.Text == "-" && sb[sb.Length - 1] == '-') sb.Append(' ');
                    sb.Append(t.Text);
                    break;
                default:
                    sb.Append(t.Text);
                    break;
            }
        }
    }
}
