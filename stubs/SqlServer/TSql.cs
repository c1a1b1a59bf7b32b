// Stand-in for Microsoft SQL Server (reached through TDS, handed to MariaDB): the T-SQL to MariaDB
// translator. It splits a batch into statements and rewrites only the T-SQL forms the project's
// inline SQL and SqlCommandBuilder use:
//   [bracketed names] -> `backquoted`;  SELECT TOP n ... -> ... LIMIT n;  DELETE t WHERE -> DELETE FROM t WHERE.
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
        public string Text;   // Ident: the bare name; Str: the literal with its quotes
        public bool Space;    // whitespace before it
        public Token(TK k, string t, bool sp = false) { Kind = k; Text = t; Space = sp; }
        public bool Is(string word) => Kind == TK.Word && Text.Equals(word, StringComparison.OrdinalIgnoreCase);
        public bool IsOp(string op) => Kind == TK.Op && Text == op;
    }

    sealed class Statement
    {
        public List<Token> Toks;
        public string Kw(int i) => i < Toks.Count && Toks[i].Kind == TK.Word ? Toks[i].Text.ToUpperInvariant() : "";
    }

    static class TSql
    {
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
                Token t;
                if (c == '\'')
                {
                    int k = i + 1;
                    while (k < n && !(s[k] == '\'' && (k + 1 >= n || s[k + 1] != '\''))) k += s[k] == '\'' ? 2 : 1;
                    t = new Token(TK.Str, s.Substring(i, Math.Min(k + 1, n) - i));
                    j = k + 1;
                }
                else if (c == '[')
                {
                    var sb = new StringBuilder();
                    int k = i + 1;
                    for (; k < n; k++)
                    {
                        if (s[k] == ']') { if (k + 1 < n && s[k + 1] == ']') { sb.Append(']'); k++; } else break; }
                        else sb.Append(s[k]);
                    }
                    t = new Token(TK.Ident, sb.ToString());
                    j = k + 1;
                }
                else if (c == '@' || char.IsLetter(c) || c == '_')
                {
                    while (j < n && (char.IsLetterOrDigit(s[j]) || s[j] == '_')) j++;
                    t = new Token(c == '@' ? TK.Param : TK.Word, s.Substring(i, j - i));
                }
                else if (char.IsDigit(c))
                {
                    while (j < n && (char.IsLetterOrDigit(s[j]) || s[j] == '.')) j++;
                    t = new Token(TK.Num, s.Substring(i, j - i));
                }
                else t = new Token(TK.Op, c.ToString());
                t.Space = sp;
                sp = false;
                r.Add(t);
                i = j;
            }
            return r;
        }

        // Splits a batch at ';' and before the SET FMTONLY/NO_BROWSETABLE options that SqlClient
        // appends to a statement without a ';'.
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
                              && (toks[i + 1].Is("FMTONLY") || toks[i + 1].Is("NO_BROWSETABLE"));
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

        // Translates one statement to MariaDB; limitZero adds LIMIT 0 (SET FMTONLY ON: metadata only).
        public static string Translate(Statement st, bool limitZero = false)
        {
            var t = new List<Token>(st.Toks);
            string limit = null;
            int top = t.FindIndex(k => k.Is("TOP"));
            if (top > 0 && top + 1 < t.Count && t[top - 1].Is("SELECT"))
            {
                limit = t[top + 1].Text;
                t.RemoveRange(top, 2);
                if (top < t.Count) t[top].Space = true;
            }
            if (st.Kw(0) == "DELETE" && t.Count > 1 && !t.Any(x => x.Is("FROM")))
                t.Insert(1, new Token(TK.Word, "FROM", true));
            if (limitZero) limit = "0";
            string sql = Render(t);
            return limit == null ? sql : sql + " LIMIT " + limit;
        }
    }
}
