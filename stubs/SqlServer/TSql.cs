// Stand-in for Microsoft SQL Server (reached through TDS, handed to MariaDB): the T-SQL to MariaDB
// translator. It splits a batch into statements and rewrites only the T-SQL forms the project's
// inline SQL and SqlCommandBuilder use:
//   [bracketed names] and "quoted names" -> `backquoted`;  dbo. / [dbo]. prefixes and db..t dropped;
//   SELECT [DISTINCT] TOP n / TOP (n) ...  -> ... LIMIT n;   DELETE t WHERE -> DELETE FROM t WHERE;
//   N'..' -> '..';  GETDATE() -> NOW();  GETUTCDATE() -> UTC_TIMESTAMP();  ISNULL( -> IFNULL(;
//   LEN( -> CHAR_LENGTH(;  DATALENGTH( -> LENGTH(;  CHARINDEX( -> LOCATE(;  NEWID() -> UUID();
//   @@IDENTITY, SCOPE_IDENTITY() -> LAST_INSERT_ID();  @@ROWCOUNT -> ROW_COUNT();
//   a + 'x' + b (a chain of + with a string literal in it) -> CONCAT(a, 'x', b);
//   CONVERT(type, x[, style]) -> CAST(x AS type);  CAST(x AS varchar(n)/int/money/datetime/...) with
//   MariaDB type names;  WITH (NOLOCK)-style table hints dropped;  -- and /* */ comments dropped.
// String literals stay as they are ('' inside them too); the session runs with NO_BACKSLASH_ESCAPES,
// so a backslash in a literal is a plain character as in T-SQL. @name parameters stay @name.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    enum TK { Word, Ident, Str, Num, Param, Op }

    sealed class Token
    {
        public TK Kind;
        public string Text;   // Ident: the bare name; Str: the literal with its quotes (no N prefix)
        public bool Space;    // whitespace before it
        public Token(TK k, string t, bool sp = false) { Kind = k; Text = t; Space = sp; }
        public bool Is(string word) => (Kind == TK.Word || Kind == TK.Ident && word == "dbo") && Text.Equals(word, StringComparison.OrdinalIgnoreCase);
        public bool IsOp(string op) => Kind == TK.Op && Text == op;
    }

    sealed class Statement
    {
        public List<Token> Toks;
        public string Kw(int i) => i < Toks.Count && Toks[i].Kind == TK.Word ? Toks[i].Text.ToUpperInvariant() : "";
        public string Text(int from = 0) => TSql.Render(Toks.Skip(from).ToList());
    }

    static class TSql
    {
        static readonly HashSet<string> Reserved = new(StringComparer.OrdinalIgnoreCase)
        { "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "IN", "LIKE", "AS", "ON", "SET", "VALUES", "BY", "IS", "WHEN", "THEN",
          "ELSE", "CASE", "END", "ORDER", "GROUP", "HAVING", "JOIN", "UNION", "INTO", "RETURN", "DISTINCT", "TOP", "BETWEEN" };

        public static List<Token> Lex(string s)
        {
            var r = new List<Token>();
            bool sp = false;
            int i = 0, n = s.Length;
            while (i < n)
            {
                char c = s[i];
                int j = i + 1;
                if (char.IsWhiteSpace(c)) { sp = true; i++; continue; }
                if (c == '-' && j < n && s[j] == '-') { while (i < n && s[i] != '\n') i++; sp = true; continue; }
                if (c == '/' && j < n && s[j] == '*') { int e = s.IndexOf("*/", j + 1, StringComparison.Ordinal); i = e < 0 ? n : e + 2; sp = true; continue; }
                Token t;
                if (c == '\'' || (c == 'N' || c == 'n') && j < n && s[j] == '\'')
                {
                    int k = c == '\'' ? i + 1 : i + 2;
                    while (k < n && !(s[k] == '\'' && (k + 1 >= n || s[k + 1] != '\''))) k += s[k] == '\'' ? 2 : 1;
                    int start = c == '\'' ? i : i + 1;
                    t = new Token(TK.Str, s.Substring(start, Math.Min(k + 1, n) - start));
                    j = k + 1;
                }
                else if (c == '[' || c == '"' || c == '`')
                {
                    char close = c == '[' ? ']' : c;
                    var sb = new StringBuilder();
                    int k = i + 1;
                    for (; k < n; k++)
                    {
                        if (s[k] == close) { if (k + 1 < n && s[k + 1] == close) { sb.Append(close); k++; } else break; }
                        else sb.Append(s[k]);
                    }
                    t = new Token(TK.Ident, sb.ToString());
                    j = k + 1;
                }
                else if (c == '@')
                {
                    while (j < n && (s[j] == '@' || char.IsLetterOrDigit(s[j]) || s[j] == '_' || s[j] == '#' || s[j] == '$')) j++;
                    t = new Token(TK.Param, s.Substring(i, j - i));
                }
                else if (char.IsLetter(c) || c == '_' || c == '#')
                {
                    while (j < n && (char.IsLetterOrDigit(s[j]) || s[j] == '_' || s[j] == '#' || s[j] == '$')) j++;
                    t = new Token(TK.Word, s.Substring(i, j - i));
                }
                else if (char.IsDigit(c) || c == '.' && j < n && char.IsDigit(s[j]))
                {
                    while (j < n && (char.IsLetterOrDigit(s[j]) || s[j] == '.' || (s[j] == '+' || s[j] == '-') && (s[j - 1] == 'e' || s[j - 1] == 'E') && !s.Substring(i, 2).Equals("0x", StringComparison.OrdinalIgnoreCase))) j++;
                    t = new Token(TK.Num, s.Substring(i, j - i));
                }
                else
                {
                    string two = j < n ? s.Substring(i, 2) : "";
                    if (two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "!<" || two == "!>") j++;
                    t = new Token(TK.Op, s.Substring(i, j - i));
                }
                t.Space = sp;
                sp = false;
                r.Add(t);
                i = j;
            }
            return r;
        }

        // Splits a batch at ';', before the SET FMTONLY/NO_BROWSETABLE/NOCOUNT options that SqlClient
        // appends to a statement without a ';', and after a SET option's ON/OFF.
        public static List<Statement> Split(string batch)
        {
            var all = new List<Statement>();
            var cur = new List<Token>();
            int depth = 0;
            var toks = Lex(batch);
            for (int i = 0; i < toks.Count; i++)
            {
                var t = toks[i];
                if (t.IsOp("(")) depth++;
                else if (t.IsOp(")")) depth--;
                bool setOpt = t.Is("SET") && depth == 0 && cur.Count > 0 && i + 1 < toks.Count
                              && (toks[i + 1].Is("FMTONLY") || toks[i + 1].Is("NO_BROWSETABLE") || toks[i + 1].Is("NOCOUNT"));
                // "SET NOCOUNT ON SELECT ..." without a ';': the SET option ends at its ON/OFF
                setOpt |= cur.Count == 3 && cur[0].Is("SET") && (cur[2].Is("ON") || cur[2].Is("OFF")) && !t.IsOp(";");
                if (t.IsOp(";") && depth == 0 || setOpt)
                {
                    if (cur.Count > 0) all.Add(new Statement { Toks = cur });
                    cur = new List<Token>();
                    if (!setOpt) continue;
                }
                cur.Add(t);
            }
            if (cur.Count > 0) all.Add(new Statement { Toks = cur });
            return all;
        }

        public static string Render(List<Token> t)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < t.Count; i++)
            {
                if (i > 0 && t[i].Space) sb.Append(' ');
                sb.Append(t[i].Kind == TK.Ident ? "`" + t[i].Text.Replace("`", "``") + "`" : t[i].Text);
            }
            return sb.ToString();
        }

        static int Match(List<Token> t, int open)
        {
            for (int d = 0, i = open; i < t.Count; i++)
            {
                if (t[i].IsOp("(")) d++;
                else if (t[i].IsOp(")") && --d == 0) return i;
            }
            return t.Count - 1;
        }

        static int MatchBack(List<Token> t, int close)
        {
            for (int d = 0, i = close; i >= 0; i--)
            {
                if (t[i].IsOp(")")) d++;
                else if (t[i].IsOp("(") && --d == 0) return i;
            }
            return 0;
        }

        static bool Next(List<Token> t, int i, string op) => i + 1 < t.Count && t[i + 1].IsOp(op);

        // Translates one statement to MariaDB; limitZero adds LIMIT 0 (SET FMTONLY ON: metadata only).
        public static string Translate(Statement st, bool limitZero = false)
        {
            var t = new List<Token>(st.Toks);
            string limit = null;
            for (int i = 0; i < t.Count; i++)
            {
                var k = t[i];
                if (k.Is("dbo") && Next(t, i, ".")) { t.RemoveRange(i, 2); if (i < t.Count) t[i].Space = k.Space; i--; continue; }
                if (k.IsOp(".") && Next(t, i, ".")) { t.RemoveAt(i + 1); continue; }
                if (k.Kind == TK.Param)
                {
                    string u = k.Text.ToUpperInvariant();
                    if (u == "@@IDENTITY") t[i] = new Token(TK.Word, "LAST_INSERT_ID()", k.Space);
                    else if (u == "@@ROWCOUNT") t[i] = new Token(TK.Word, "ROW_COUNT()", k.Space);
                    continue;
                }
                if (k.Kind != TK.Word) continue;
                string w = k.Text.ToUpperInvariant();
                if (Next(t, i, "("))
                {
                    string f = w switch
                    {
                        "GETDATE" => "NOW", "GETUTCDATE" => "UTC_TIMESTAMP", "ISNULL" => "IFNULL", "LEN" => "CHAR_LENGTH",
                        "DATALENGTH" => "LENGTH", "CHARINDEX" => "LOCATE", "NEWID" => "UUID", "SCOPE_IDENTITY" => "LAST_INSERT_ID", _ => null
                    };
                    if (f != null) { t[i] = new Token(TK.Word, f, k.Space); continue; }
                    if (w == "CONVERT") { Convert(t, i); continue; }
                    if (w == "CAST") { CastType(t, i); continue; }
                }
                if (w == "TOP" && limit == null && i > 0 && (t[i - 1].Is("SELECT") || t[i - 1].Is("DISTINCT") || t[i - 1].Is("ALL")) && Depth(t, i) == 0)
                {
                    int end = i + 1;
                    if (end < t.Count && t[end].IsOp("(")) end = Match(t, end);
                    limit = Render(t.GetRange(i + 1, end - i));
                    if (limit.StartsWith("(")) limit = limit.Substring(1, limit.Length - 2);
                    t.RemoveRange(i, end - i + 1);
                    if (i < t.Count) t[i].Space = true;
                    i--;
                    continue;
                }
                if (w == "WITH" && Next(t, i, "(") && i + 2 < t.Count && t[i + 2].Kind == TK.Word
                    && new[] { "NOLOCK", "ROWLOCK", "UPDLOCK", "READUNCOMMITTED", "HOLDLOCK", "READPAST", "PAGLOCK", "TABLOCK", "TABLOCKX", "XLOCK" }.Contains(t[i + 2].Text.ToUpperInvariant()))
                { t.RemoveRange(i, Match(t, i + 1) - i + 1); i--; continue; }
            }
            if (st.Kw(0) == "DELETE" && t.Count > 1 && !t[1].Is("FROM") && !t.Skip(1).Any(x => x.Is("FROM")))
                t.Insert(1, new Token(TK.Word, "FROM", true));
            Concat(t);
            if (limitZero) limit = "0";
            string sql = Render(t);
            return limit == null ? sql : sql + " LIMIT " + limit;
        }

        static int Depth(List<Token> t, int upTo)
        {
            int d = 0;
            for (int i = 0; i < upTo; i++) { if (t[i].IsOp("(")) d++; else if (t[i].IsOp(")")) d--; }
            return d;
        }

        static List<Token> MapType(List<Token> type)
        {
            if (type.Count == 0 || type[0].Kind != TK.Word && type[0].Kind != TK.Ident) return type;
            var args = type.Skip(1).ToList();
            bool max = args.Any(a => a.Is("max"));
            string m = type[0].Text.ToLowerInvariant() switch
            {
                "varchar" or "nvarchar" or "char" or "nchar" or "text" or "ntext" or "sysname" => "CHAR",
                "int" or "integer" or "smallint" or "tinyint" or "bigint" => "SIGNED",
                "bit" => "UNSIGNED",
                "money" or "smallmoney" => "DECIMAL(19,4)",
                "float" => "DOUBLE",
                "real" => "FLOAT",
                "datetime" or "smalldatetime" or "datetime2" => "DATETIME",
                "uniqueidentifier" => "CHAR(36)",
                "varbinary" or "binary" or "image" => "BINARY",
                _ => null
            };
            if (m == null) return type;
            var r = new List<Token> { new Token(TK.Word, m, true) };
            if (!max && (m == "CHAR" || m == "BINARY")) r.AddRange(args);
            return r;
        }

        static void CastType(List<Token> t, int i)
        {
            int close = Match(t, i + 1);
            for (int a = close - 1; a > i + 1; a--)
                if (t[a].Is("AS") && Depth(t, a) == Depth(t, i) + 1)
                {
                    var mapped = MapType(t.GetRange(a + 1, close - a - 1));
                    t.RemoveRange(a + 1, close - a - 1);
                    t.InsertRange(a + 1, mapped);
                    return;
                }
        }

        static void Convert(List<Token> t, int i)
        {
            int close = Match(t, i + 1), d = Depth(t, i) + 1;
            var commas = new List<int>();
            for (int a = i + 2; a < close; a++) if (t[a].IsOp(",") && Depth(t, a) == d) commas.Add(a);
            if (commas.Count == 0) return;
            var type = MapType(t.GetRange(i + 2, commas[0] - i - 2));
            int exprEnd = commas.Count > 1 ? commas[1] : close;
            var expr = t.GetRange(commas[0] + 1, exprEnd - commas[0] - 1);
            var r = new List<Token> { new Token(TK.Word, "CAST", t[i].Space), new Token(TK.Op, "(") };
            r.AddRange(expr);
            r.Add(new Token(TK.Word, "AS", true));
            r.AddRange(type);
            r.Add(new Token(TK.Op, ")"));
            t.RemoveRange(i, close - i + 1);
            t.InsertRange(i, r);
        }

        // A chain a + b + ... with a string literal among its operands becomes CONCAT(a, b, ...).
        static void Concat(List<Token> t)
        {
            for (int i = 1; i < t.Count - 1; i++)
            {
                if (!t[i].IsOp("+")) continue;
                int s = OperandStart(t, i - 1), e = OperandEnd(t, i + 1);
                if (s < 0 || e < 0) continue;
                var ops = new List<(int s, int e)> { (s, i - 1), (i + 1, e) };
                int k = e + 1;
                while (k + 1 < t.Count && t[k].IsOp("+") && OperandEnd(t, k + 1) is int e2 && e2 >= 0) { ops.Add((k + 1, e2)); k = e2 + 1; }
                if (!ops.Any(o => o.s == o.e && t[o.s].Kind == TK.Str)) { i = k - 1; continue; }
                var r = new List<Token> { new Token(TK.Word, "CONCAT", t[s].Space), new Token(TK.Op, "(") };
                for (int o = 0; o < ops.Count; o++)
                {
                    if (o > 0) r.Add(new Token(TK.Op, ","));
                    var part = t.GetRange(ops[o].s, ops[o].e - ops[o].s + 1);
                    part[0] = new Token(part[0].Kind, part[0].Text, o > 0);
                    r.AddRange(part);
                }
                r.Add(new Token(TK.Op, ")"));
                t.RemoveRange(s, k - s);
                t.InsertRange(s, r);
                i = s + r.Count - 1;
            }
        }

        static bool Atom(Token k) => k.Kind == TK.Str || k.Kind == TK.Num || k.Kind == TK.Param || k.Kind == TK.Ident || k.Kind == TK.Word && !Reserved.Contains(k.Text);

        static int OperandStart(List<Token> t, int j)
        {
            if (j < 0) return -1;
            if (t[j].IsOp(")"))
            {
                int m = MatchBack(t, j);
                return m > 0 && t[m - 1].Kind == TK.Word && !Reserved.Contains(t[m - 1].Text) ? m - 1 : m;
            }
            if (!Atom(t[j])) return -1;
            while (j >= 2 && t[j - 1].IsOp(".") && (t[j - 2].Kind == TK.Word || t[j - 2].Kind == TK.Ident)) j -= 2;
            return j;
        }

        static int OperandEnd(List<Token> t, int j)
        {
            if (j >= t.Count) return -1;
            if (t[j].IsOp("(")) return Match(t, j);
            if (!Atom(t[j])) return -1;
            if (t[j].Kind == TK.Word && Next(t, j, "(")) return Match(t, j + 1);
            while (j + 2 < t.Count && t[j + 1].IsOp(".") && (t[j + 2].Kind == TK.Word || t[j + 2].Kind == TK.Ident)) j += 2;
            return j;
        }
    }
}
