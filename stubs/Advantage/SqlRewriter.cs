// Stand-in part (no counterpart in the Advantage provider): turns the Advantage SQL this program sends
// into SQLite SQL. Written from the statements the program's code builds. It uses no ADO.NET types, so
// another stand-in over SQLite (the SQL Server one) can share it.
using System;
using System.Collections.Generic;
using System.Text;

namespace Advantage.Data.Provider
{
    /// <summary>What fills one placeholder of the rewritten SQL.</summary>
    public enum SlotKind { Named, Positional, Now, Today }

    public struct Slot
    {
        public SlotKind Kind;
        /// <summary>Named: the marker without its @ or : prefix.</summary>
        public string Name;
        /// <summary>Positional: the 0-based number of the ? marker in the whole command.</summary>
        public int Position;
    }

    /// <summary>
    /// Rewrites only what the program's Advantage SQL uses and SQLite lacks. Every parameter marker
    /// (?, @name, :name) and every NOW() or CURDATE() becomes a placeholder @s0, @s1, ... described by
    /// the slot of the same number, so the caller binds values in one way. Statements are split at ";".
    /// </summary>
    public static class SqlRewriter
    {
        public const string SlotPrefix = "@s";

        // A version-4 GUID string built by SQLite itself.
        private const string NewId = "lower(hex(randomblob(4))||'-'||hex(randomblob(2))||'-4'||substr(hex(randomblob(2)),2)||'-'"
            + "||substr('89ab',1+(abs(random())%4),1)||substr(hex(randomblob(2)),2)||'-'||hex(randomblob(6)))";

        private enum Kind { Space, Word, Quoted, Str, Num, Param, Sym }

        private struct Tok
        {
            public Kind Kind;
            public string Text;
        }

        private sealed class Context
        {
            public List<Slot> Slots;
            public int Positional;

            public string Add(Slot slot)
            {
                Slots.Add(slot);
                return SlotPrefix + (Slots.Count - 1);
            }
        }

        /// <summary>Returns the SQLite text and fills slots; an empty result means nothing is left to run.</summary>
        public static string Rewrite(string sql, List<Slot> slots)
        {
            var ctx = new Context { Slots = slots };
            var parts = new List<string>();
            var stmt = new List<Tok>();
            foreach (Tok t in Tokenize(sql ?? ""))
            {
                if (t.Kind == Kind.Sym && t.Text == ";")
                {
                    Statement(stmt, ctx, parts);
                    stmt = new List<Tok>();
                }
                else
                {
                    stmt.Add(t);
                }
            }
            Statement(stmt, ctx, parts);
            return string.Join("\n;\n", parts);
        }

        private static void Statement(List<Tok> t, Context ctx, List<string> parts)
        {
            var sig = new List<int>();
            for (int i = 0; i < t.Count; i++)
            {
                if (t[i].Kind != Kind.Space) sig.Add(i);
            }
            if (sig.Count == 0) return;
            Func<int, string> word = n => n < sig.Count && t[sig[n]].Kind == Kind.Word ? t[sig[n]].Text.ToUpperInvariant() : "";

            // Passwords and column type or size changes have no meaning for an SQLite file.
            if (word(0) == "SET" && word(1) == "PASSWORD") return;
            if (word(0) == "ALTER" && word(1) == "TABLE" && word(3) == "ALTER") return;

            // ALTER TABLE t ADD COLUMN a ..., b ...: SQLite adds one column per statement.
            if (word(0) == "ALTER" && word(1) == "TABLE" && word(3) == "ADD")
            {
                int from = sig[word(4) == "COLUMN" ? 4 : 3] + 1;
                string head = "ALTER TABLE " + t[sig[2]].Text + " ADD COLUMN ";
                for (int comma; from < t.Count; from = comma + 1)
                {
                    comma = FindTop(t, from, t.Count, ",");
                    if (comma < 0) comma = t.Count;
                    parts.Add(head + Emit(t, from, comma, ctx).Trim());
                }
                return;
            }

            // DROP INDEX table.index: SQLite names the index alone.
            if (word(0) == "DROP" && word(1) == "INDEX" && sig.Count > 4 && t[sig[3]].Text == ".")
            {
                parts.Add("DROP INDEX " + t[sig[4]].Text);
                return;
            }

            // UPDATE t SET t.col = ... and INSERT INTO t (t.col, ...): SQLite takes bare column names.
            string target = word(0) == "UPDATE" && sig.Count > 1 ? t[sig[1]].Text
                : word(0) == "INSERT" && word(1) == "INTO" && sig.Count > 2 ? t[sig[2]].Text : null;
            if (target != null) t = Unqualify(t, target);

            parts.Add(Emit(t, 0, t.Count, ctx));
        }

        private static List<Tok> Unqualify(List<Tok> t, string table)
        {
            var r = new List<Tok>();
            for (int i = 0; i < t.Count; i++)
            {
                if ((t[i].Kind == Kind.Word || t[i].Kind == Kind.Quoted) && i + 2 < t.Count && t[i + 1].Text == "."
                    && (t[i + 2].Kind == Kind.Word || t[i + 2].Kind == Kind.Quoted)
                    && string.Equals(t[i].Text, table, StringComparison.OrdinalIgnoreCase))
                {
                    i++;
                    continue;
                }
                r.Add(t[i]);
            }
            return r;
        }

        /// <summary>Writes tokens [from, to); each parenthesised group is written by its own call.</summary>
        private static string Emit(List<Tok> t, int from, int to, Context ctx)
        {
            var sb = new StringBuilder();
            string limit = null;
            for (int i = from; i < to; i++)
            {
                Tok k = t[i];
                if (k.Kind == Kind.Param)
                {
                    sb.Append(k.Text == "?"
                        ? ctx.Add(new Slot { Kind = SlotKind.Positional, Position = ctx.Positional++ })
                        : ctx.Add(new Slot { Kind = SlotKind.Named, Name = k.Text.Substring(1) }));
                    continue;
                }
                if (k.Kind == Kind.Sym && k.Text == "(")
                {
                    int close = Match(t, i, to);
                    sb.Append('(').Append(Emit(t, i + 1, close, ctx));
                    if (close < to) sb.Append(')');
                    i = close;
                    continue;
                }
                // Advantage joins strings with +; SQLite uses ||. Only a + next to a string literal is
                // known to join strings.
                if (k.Kind == Kind.Sym && k.Text == "+"
                    && (KindAt(t, Prev(t, i, from)) == Kind.Str || KindAt(t, Next(t, i + 1, to)) == Kind.Str))
                {
                    sb.Append("||");
                    continue;
                }
                if (k.Kind != Kind.Word)
                {
                    sb.Append(k.Text);
                    continue;
                }

                string u = k.Text.ToUpperInvariant();
                int open = Next(t, i + 1, to);
                if (open < to && t[open].Text == "(")
                {
                    int close = Match(t, open, to);
                    bool noArgs = Next(t, open + 1, to) == close;
                    if (u == "ISNULL")
                    {
                        sb.Append("IFNULL");
                        continue;
                    }
                    if ((u == "NOW" || u == "CURDATE") && noArgs)
                    {
                        sb.Append(ctx.Add(new Slot { Kind = u == "NOW" ? SlotKind.Now : SlotKind.Today }));
                        i = close;
                        continue;
                    }
                    if (u == "NEWID" && noArgs)
                    {
                        sb.Append(NewId);
                        i = close;
                        continue;
                    }
                    if (u == "CAST" || u == "CONVERT")
                    {
                        int split = FindTop(t, open + 1, close, u == "CAST" ? "AS" : ",");
                        string format = split > 0 ? CastFormat(Text(t, split + 1, close)) : null;
                        if (format != null)
                        {
                            sb.Append(string.Format(format, Emit(t, open + 1, split, ctx)));
                            i = close;
                            continue;
                        }
                    }
                }
                // SELECT TOP n ... becomes SELECT ... LIMIT n at the end of the same query.
                int prev = Prev(t, i, from);
                if (u == "TOP" && open < to && t[open].Kind == Kind.Num && prev >= from && t[prev].Kind == Kind.Word
                    && Array.IndexOf(new[] { "SELECT", "DISTINCT", "ALL" }, t[prev].Text.ToUpperInvariant()) >= 0)
                {
                    limit = t[open].Text;
                    i = open;
                    continue;
                }
                sb.Append(k.Text);
            }
            if (limit != null) sb.Append("\nLIMIT ").Append(limit);
            return sb.ToString();
        }

        /// <summary>
        /// The SQLite form of CAST(x AS type) or CONVERT(x, SQL_type), with {0} for x; null leaves the call
        /// as written.
        /// </summary>
        private static string CastFormat(string type)
        {
            string name = type.Trim().Trim('\'').Trim();
            int p = name.IndexOf('(');
            string bare = (p < 0 ? name : name.Substring(0, p)).Trim().ToUpperInvariant();
            string size = p < 0 ? null : name.Substring(p + 1).TrimEnd(')', ' ').Split(',')[0].Trim();
            switch (bare)
            {
                case "SQL_INTEGER":
                case "SQL_SMALLINT":
                    return "CAST({0} AS INTEGER)";
                case "SQL_DOUBLE":
                case "SQL_NUMERIC":
                    return "CAST({0} AS REAL)";
                case "SQL_CHAR":
                case "SQL_VARCHAR":
                    return size == null ? "CAST({0} AS TEXT)" : "substr(CAST({0} AS TEXT),1," + size + ")";
                case "SQL_DATE":
                    return "date({0})";
                default:
                    return null;
            }
        }

        private static List<Tok> Tokenize(string s)
        {
            var list = new List<Tok>();
            int i = 0;
            while (i < s.Length)
            {
                char c = s[i];
                char d = i + 1 < s.Length ? s[i + 1] : '\0';
                int start = i;
                Kind k;
                if (char.IsWhiteSpace(c))
                {
                    while (i < s.Length && char.IsWhiteSpace(s[i])) i++;
                    k = Kind.Space;
                }
                else if (c == '-' && d == '-')
                {
                    while (i < s.Length && s[i] != '\n') i++;
                    k = Kind.Space;
                }
                else if (c == '/' && d == '*')
                {
                    int e = s.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = e < 0 ? s.Length : e + 2;
                    k = Kind.Space;
                }
                else if (c == '\'' || c == '"' || c == '[')
                {
                    char q = c == '[' ? ']' : c;
                    i++;
                    while (i < s.Length && !(s[i] == q && (i + 1 >= s.Length || s[i + 1] != q))) i += s[i] == q ? 2 : 1;
                    i = Math.Min(i + 1, s.Length);
                    k = c == '\'' ? Kind.Str : Kind.Quoted;
                }
                else if (c == '?' || ((c == '@' || c == ':') && IsWordChar(d)))
                {
                    i++;
                    while (c != '?' && i < s.Length && IsWordChar(s[i])) i++;
                    k = Kind.Param;
                }
                else if (char.IsDigit(c))
                {
                    while (i < s.Length && (char.IsLetterOrDigit(s[i]) || s[i] == '.')) i++;
                    k = Kind.Num;
                }
                else if (IsWordChar(c))
                {
                    while (i < s.Length && IsWordChar(s[i])) i++;
                    k = Kind.Word;
                }
                else
                {
                    i++;
                    k = Kind.Sym;
                }
                list.Add(new Tok { Kind = k, Text = s.Substring(start, i - start) });
            }
            return list;
        }

        private static bool IsWordChar(char c)
        {
            return char.IsLetterOrDigit(c) || c == '_' || c == '$';
        }

        private static int Next(List<Tok> t, int i, int to)
        {
            while (i < to && t[i].Kind == Kind.Space) i++;
            return i;
        }

        private static int Prev(List<Tok> t, int i, int from)
        {
            i--;
            while (i >= from && t[i].Kind == Kind.Space) i--;
            return i;
        }

        private static Kind KindAt(List<Tok> t, int i)
        {
            return i >= 0 && i < t.Count ? t[i].Kind : Kind.Space;
        }

        /// <summary>The ")" closing the "(" at open, or to when it is missing.</summary>
        private static int Match(List<Tok> t, int open, int to)
        {
            int depth = 0;
            for (int i = open; i < to; i++)
            {
                if (t[i].Kind != Kind.Sym) continue;
                if (t[i].Text == "(") depth++;
                else if (t[i].Text == ")" && --depth == 0) return i;
            }
            return to;
        }

        /// <summary>The first token equal to text outside parentheses in [from, to), or -1.</summary>
        private static int FindTop(List<Tok> t, int from, int to, string text)
        {
            int depth = 0;
            for (int i = from; i < to; i++)
            {
                if (t[i].Kind == Kind.Sym && t[i].Text == "(") depth++;
                else if (t[i].Kind == Kind.Sym && t[i].Text == ")") depth--;
                else if (depth == 0 && (t[i].Kind == Kind.Word || t[i].Kind == Kind.Sym)
                         && string.Equals(t[i].Text, text, StringComparison.OrdinalIgnoreCase)) return i;
            }
            return -1;
        }

        private static string Text(List<Tok> t, int from, int to)
        {
            var sb = new StringBuilder();
            for (int i = from; i < to; i++) sb.Append(t[i].Text);
            return sb.ToString();
        }
    }
}
