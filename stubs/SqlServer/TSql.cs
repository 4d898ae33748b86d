// Stand-in for Microsoft SQL Server: turns the T-SQL this program sends into SQLite SQL. Only what
// the program's SQL uses and SQLite lacks is rewritten. This part does what is T-SQL's own:
// WITH (NOLOCK), dbo. and database.dbo.table names, LEFT/RIGHT, CONVERT(type, value, style),
// string +, TRUNCATE TABLE, SCOPE_IDENTITY(), IDENTITY columns and UPDATE ... FROM ... JOIN; then the
// Advantage stand-in's SqlRewriter (shared, linked into this project) does what both dialects need:
// TOP n, ISNULL, NEWID() and the @parameters.
// [Bracketed names], CAST, RTRIM, NULLIF, LIKE and the rest are SQLite's own.
using System;
using System.Collections.Generic;
using System.Linq;
using Advantage.Data.Provider;

namespace SqlServerStandIn
{
    enum TokenKind { Word, Quoted, Str, Num, Param, Var, Op }

    class Token
    {
        public TokenKind Kind;
        public string Text;
        public Token(TokenKind kind, string text) { Kind = kind; Text = text; }
        public override string ToString() => Text;
    }

    /// <summary>A statement: its T-SQL tokens and first word, and for SQLite its text, the values it
    /// takes (@s0, @s1, ... in Slots) and the other databases it names.</summary>
    class Statement
    {
        public List<Token> Tokens;
        public string Verb = "";
        public string Sql;
        public readonly List<Slot> Slots = new List<Slot>();
        public readonly List<string> Databases = new List<string>();
    }

    static class TSql
    {
        /// <summary>Splits a batch into statements at semicolons and before SET FMTONLY / SET NO_BROWSETABLE.</summary>
        public static List<List<Token>> Split(string sql)
        {
            var result = new List<List<Token>> { new List<Token>() };
            var tokens = Tokenize(sql);
            for (int i = 0; i < tokens.Count; i++)
            {
                var t = tokens[i];
                bool setOption = Is(t, "SET") && i + 1 < tokens.Count && (Is(tokens[i + 1], "FMTONLY") || Is(tokens[i + 1], "NO_BROWSETABLE"));
                if (Op(t, ";") || setOption) result.Add(new List<Token>());
                if (!Op(t, ";")) result[result.Count - 1].Add(t);
            }
            return result.Where(s => s.Count > 0).ToList();
        }

        /// <summary>Rewrites one statement for SQLite. currentDb is the database the connection is in.</summary>
        public static Statement Rewrite(List<Token> tokens, string currentDb)
        {
            var st = new Statement { Tokens = new List<Token>(tokens) };
            var t = st.Tokens;
            if (t.Count > 0 && t[0].Kind == TokenKind.Word) st.Verb = t[0].Text.ToUpperInvariant();
            if (st.Verb == "UPDATE") UpdateFrom(t);
            for (int i = 0; i < t.Count; i++)
            {
                // WITH (NOLOCK) table hints
                if (Is(t[i], "WITH") && Op(At(t, i + 1), "(") && Is(At(t, i + 2), "NOLOCK") && Op(At(t, i + 3), ")"))
                    t.RemoveRange(i--, 4);
                // database.dbo.table and database..table
                else if (IsName(t[i]) && !Op(At(t, i - 1), ".") && Op(At(t, i + 1), ".")
                         && (Op(At(t, i + 2), ".") || IsName(At(t, i + 2), "dbo") && Op(At(t, i + 3), ".")))
                {
                    string db = Name(t[i]);
                    t.RemoveRange(i, Op(t[i + 2], ".") ? 3 : 4);
                    // master..sysdatabases is the server's catalog, which each connection keeps (Database.Catalogs)
                    if (!string.Equals(db, currentDb, StringComparison.OrdinalIgnoreCase) && !string.Equals(db, "master", StringComparison.OrdinalIgnoreCase))
                    {
                        t.Insert(i, new Token(TokenKind.Quoted, "\"" + db + "\""));
                        t.Insert(i + 1, new Token(TokenKind.Op, "."));
                        st.Databases.Add(db);
                    }
                    i--;
                }
                // dbo.table
                else if (IsName(t[i], "dbo") && !Op(At(t, i - 1), ".") && Op(At(t, i + 1), "."))
                    t.RemoveRange(i--, 2);
                else if ((Is(t[i], "LEFT") || Is(t[i], "RIGHT")) && Op(At(t, i + 1), "("))
                    t[i] = new Token(TokenKind.Word, "tsql_" + t[i].Text.ToLowerInvariant());
                else if (Is(t[i], "CONVERT") && Op(At(t, i + 1), "("))
                {
                    int comma = i + 2;
                    while (comma < t.Count && !Op(t[comma], ",")) comma++;
                    string type = string.Join("", t.Skip(i + 2).Take(comma - i - 2));
                    t.RemoveRange(i, comma - i);
                    t.InsertRange(i, new[] { new Token(TokenKind.Word, "tsql_convert"), new Token(TokenKind.Op, "("), new Token(TokenKind.Str, "'" + type + "'") });
                }
                else if (Is(t[i], "TRUNCATE") && Is(At(t, i + 1), "TABLE"))
                {
                    t[i] = new Token(TokenKind.Word, "DELETE");
                    t[i + 1] = new Token(TokenKind.Word, "FROM");
                }
                // SCOPE_IDENTITY(): the number the connection's last INSERT gave its identity column
                else if (Is(t[i], "SCOPE_IDENTITY") && Op(At(t, i + 1), "(") && Op(At(t, i + 2), ")"))
                    t[i] = new Token(TokenKind.Word, "last_insert_rowid");
                // column int IDENTITY(seed, step): SQLite numbers an INTEGER PRIMARY KEY column itself
                else if (Is(t[i], "IDENTITY") && Op(At(t, i + 1), "(") && i > 0)
                {
                    int close = i + 1;
                    while (close < t.Count && !Op(t[close], ")")) close++;
                    t.RemoveRange(i, close - i + 1);
                    t[i - 1] = new Token(TokenKind.Word, "INTEGER");
                    i--;
                }
            }
            for (int i = 0; i < t.Count; i++)
                if (Op(t[i], "+") && i > 0 && EndsOperand(t[i - 1])) Concat(t, i--);
            st.Sql = SqlRewriter.Rewrite(string.Join(" ", t), st.Slots);
            return st;
        }

        /// <summary>
        /// UPDATE a SET ... FROM t a JOIN ... [WHERE ...], T-SQL's update through a join, becomes
        /// UPDATE t SET ... WHERE rowid IN (SELECT a.rowid FROM t a JOIN ... [WHERE ...]).
        /// </summary>
        static void UpdateFrom(List<Token> t)
        {
            int from = -1;
            for (int i = 3, depth = 0; i < t.Count && from < 0; i++)
            {
                if (Op(t[i], "(")) depth++;
                else if (Op(t[i], ")")) depth--;
                else if (depth == 0 && Is(t[i], "FROM")) from = i;
            }
            if (from < 0 || t.Count < 4 || !Is(t[2], "SET")) return;
            string alias = Name(t[1]);
            string table = alias;
            for (int i = from + 1; i + 1 < t.Count; i++)
            {
                int a = Is(t[i + 1], "AS") ? i + 2 : i + 1;
                if (IsName(t[i]) && !Keywords.Contains(t[i].Text) && IsName(At(t, a), alias) && !Op(At(t, i - 1), "."))
                {
                    table = Name(t[i]);
                    break;
                }
            }
            var set = new List<Token>();
            for (int i = 3; i < from; i++)
                if (IsName(t[i], alias) && Op(At(t, i + 1), ".") && !Op(At(t, i - 1), ".")) i++;
                else set.Add(t[i]);
            var rest = t.GetRange(from + 1, t.Count - from - 1);
            t.Clear();
            t.AddRange(Tokenize("UPDATE \"" + table + "\" SET"));
            t.AddRange(set);
            t.AddRange(Tokenize("WHERE rowid IN (SELECT \"" + alias + "\".rowid FROM"));
            t.AddRange(rest);
            t.Add(new Token(TokenKind.Op, ")"));
        }

        /// <summary>
        /// a + b becomes tsql_add(a, b), which adds numbers and joins strings as T-SQL does. The
        /// left operand reaches back over * / % + -, the right one forward over * / %.
        /// </summary>
        static void Concat(List<Token> t, int plus)
        {
            int start = plus - 1;
            while (true)
            {
                start = OperandStart(t, start);
                if (start > 0 && Op(t[start - 1], "-") && (start < 2 || !EndsOperand(t[start - 2]))) { start--; break; }
                if (start < 2 || !IsArith(t[start - 1]) || !EndsOperand(t[start - 2])) break;
                start -= 2;
            }
            int end = plus + 1;
            if (Op(At(t, end), "-") || Op(At(t, end), "+")) end++;
            end = OperandEnd(t, end);
            while (Op(At(t, end + 1), "*") || Op(At(t, end + 1), "/") || Op(At(t, end + 1), "%")) end = OperandEnd(t, end + 2);
            var left = t.GetRange(start, plus - start);
            var right = t.GetRange(plus + 1, end - plus);
            t.RemoveRange(start, end - start + 1);
            var call = new List<Token> { new Token(TokenKind.Word, "tsql_add"), new Token(TokenKind.Op, "(") };
            call.AddRange(left);
            call.Add(new Token(TokenKind.Op, ","));
            call.AddRange(right);
            call.Add(new Token(TokenKind.Op, ")"));
            t.InsertRange(start, call);
        }

        static readonly HashSet<string> Keywords = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "ON", "WHEN", "THEN", "ELSE", "AS", "BY", "SET",
            "VALUES", "IN", "LIKE", "IS", "BETWEEN", "JOIN", "HAVING", "DISTINCT", "CASE", "UNION", "ALL", "EXISTS"
        };

        static bool EndsOperand(Token x) =>
            x.Kind == TokenKind.Word ? !Keywords.Contains(x.Text) || Is(x, "END") : x.Kind != TokenKind.Op || Op(x, ")");

        static bool IsArith(Token x) => Op(x, "*") || Op(x, "/") || Op(x, "%") || Op(x, "+") || Op(x, "-");

        /// <summary>Index of the first token of the operand that ends at index end.</summary>
        static int OperandStart(List<Token> t, int end)
        {
            int i = end;
            if (Op(t[i], ")"))
            {
                for (int depth = 0; ; i--)
                {
                    if (Op(t[i], ")")) depth++;
                    else if (Op(t[i], "(") && --depth == 0) break;
                }
                if (i > 0 && t[i - 1].Kind == TokenKind.Word && !Keywords.Contains(t[i - 1].Text)) i--; // function call
            }
            else if (Is(t[i], "END"))
                for (int depth = 0; ; i--)
                {
                    if (Is(t[i], "END")) depth++;
                    else if (Is(t[i], "CASE") && --depth == 0) break;
                }
            while (i >= 2 && Op(t[i - 1], ".") && IsName(t[i - 2])) i -= 2; // a.b.c
            return i;
        }

        /// <summary>Index of the last token of the operand that starts at index start.</summary>
        static int OperandEnd(List<Token> t, int start)
        {
            int i = start;
            while (IsName(t[i]) && Op(At(t, i + 1), ".") && At(t, i + 2) != null) i += 2; // a.b.c
            if (Is(t[i], "CASE"))
                for (int depth = 0; ; i++)
                {
                    if (Is(t[i], "CASE")) depth++;
                    else if (Is(t[i], "END") && --depth == 0) return i;
                }
            if (t[i].Kind == TokenKind.Word && Op(At(t, i + 1), "(")) i++; // function call
            if (Op(t[i], "("))
                for (int depth = 0; ; i++)
                {
                    if (Op(t[i], "(")) depth++;
                    else if (Op(t[i], ")") && --depth == 0) return i;
                }
            return i;
        }

        public static List<Token> Tokenize(string s)
        {
            var list = new List<Token>();
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                int start = i;
                if (char.IsWhiteSpace(c)) { i++; continue; }
                if (c == '-' && Peek(s, i + 1) == '-') { while (i < s.Length && s[i] != '\n') i++; continue; }
                if (c == '/' && Peek(s, i + 1) == '*') { i = s.IndexOf("*/", i + 2, StringComparison.Ordinal); i = i < 0 ? s.Length : i + 2; continue; }
                if ((c == 'N' || c == 'n') && Peek(s, i + 1) == '\'') { i++; start++; c = '\''; }
                if (c == '\'' || c == '[' || c == '"')
                {
                    char close = c == '[' ? ']' : c;
                    for (i++; i < s.Length; i++)
                        if (s[i] == close) { if (Peek(s, i + 1) == close) i++; else break; }
                    i = Math.Min(i + 1, s.Length);
                    list.Add(new Token(c == '\'' ? TokenKind.Str : TokenKind.Quoted, s.Substring(start, i - start)));
                }
                else if (char.IsDigit(c) || c == '.' && char.IsDigit(Peek(s, i + 1)))
                {
                    while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '.')) i++;
                    list.Add(new Token(TokenKind.Num, s.Substring(start, i - start)));
                }
                else if (char.IsLetter(c) || c == '_' || c == '#' || c == '@')
                {
                    for (i++; i < s.Length && (char.IsLetterOrDigit(s[i]) || "_#$@".IndexOf(s[i]) >= 0); i++) { }
                    string w = s.Substring(start, i - start);
                    list.Add(new Token(w.StartsWith("@@") ? TokenKind.Var : c == '@' ? TokenKind.Param : TokenKind.Word, w));
                }
                else
                {
                    string two = i + 1 < s.Length ? s.Substring(i, 2) : "";
                    i += two == "<=" || two == ">=" || two == "<>" || two == "!=" || two == "||" ? 2 : 1;
                    list.Add(new Token(TokenKind.Op, s.Substring(start, i - start)));
                }
            }
            return list;
        }

        /// <summary>The name a word or a [bracketed]/"quoted" name stands for.</summary>
        public static string Name(Token x) =>
            x.Kind == TokenKind.Quoted ? x.Text.Substring(1, x.Text.Length - 2) : x.Text;

        public static bool Is(Token x, string word) =>
            x != null && x.Kind == TokenKind.Word && string.Equals(x.Text, word, StringComparison.OrdinalIgnoreCase);

        static bool IsName(Token x) => x != null && (x.Kind == TokenKind.Word || x.Kind == TokenKind.Quoted);
        static bool IsName(Token x, string name) => IsName(x) && string.Equals(Name(x), name, StringComparison.OrdinalIgnoreCase);
        public static bool Op(Token x, string op) => x != null && x.Kind == TokenKind.Op && x.Text == op;
        static Token At(List<Token> t, int i) => i >= 0 && i < t.Count ? t[i] : null;
        static char Peek(string s, int i) => i < s.Length ? s[i] : '\0';
    }
}
