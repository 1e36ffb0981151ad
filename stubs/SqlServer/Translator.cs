// Stands in for SQL Server: turns the T-SQL the program writes into PostgreSQL statements.
// Names are case-insensitive as in SQL Server: every identifier goes to PostgreSQL in lower case; the declared
// spelling of tables and columns is kept in PostgreSQL comments and given back in result metadata (Session.cs).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;

namespace SqlServerStandIn
{
    enum T { Space, Word, Name, Str, Num, Param, Sym }

    class Tok
    {
        public T K;
        public string Raw;    // as written
        public string V;      // Word/Name: the name; Str: the string's content
        public bool Is(string word) { return (K == T.Word) && string.Equals(V, word, StringComparison.OrdinalIgnoreCase); }
        public bool IsSym(string s) { return K == T.Sym && Raw == s; }
        public bool IsIdent { get { return K == T.Word || K == T.Name; } }
        public override string ToString() { return Raw; }
    }

    static class Lexer
    {
        public static List<Tok> Lex(string sql)
        {
            var list = new List<Tok>();
            int i = 0, n = sql.Length;
            while (i < n)
            {
                char c = sql[i];
                int start = i;
                if (char.IsWhiteSpace(c))
                {
                    while (i < n && char.IsWhiteSpace(sql[i])) i++;
                    list.Add(new Tok { K = T.Space, Raw = sql.Substring(start, i - start) });
                }
                else if (c == '-' && i + 1 < n && sql[i + 1] == '-')
                {
                    while (i < n && sql[i] != '\n') i++;
                    list.Add(new Tok { K = T.Space, Raw = " " });
                }
                else if (c == '/' && i + 1 < n && sql[i + 1] == '*')
                {
                    int end = sql.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = end < 0 ? n : end + 2;
                    list.Add(new Tok { K = T.Space, Raw = " " });
                }
                else if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && sql[i + 1] == '\''))
                {
                    if (c != '\'') i++;
                    i++;
                    var sb = new StringBuilder();
                    while (i < n)
                    {
                        if (sql[i] == '\'')
                        {
                            if (i + 1 < n && sql[i + 1] == '\'') { sb.Append('\''); i += 2; continue; }
                            i++;
                            break;
                        }
                        sb.Append(sql[i++]);
                    }
                    list.Add(new Tok { K = T.Str, Raw = sql.Substring(start, i - start), V = sb.ToString() });
                }
                else if (c == '[' || c == '"')
                {
                    char close = c == '[' ? ']' : '"';
                    i++;
                    var sb = new StringBuilder();
                    while (i < n)
                    {
                        if (sql[i] == close)
                        {
                            if (i + 1 < n && sql[i + 1] == close) { sb.Append(close); i += 2; continue; }
                            i++;
                            break;
                        }
                        sb.Append(sql[i++]);
                    }
                    list.Add(new Tok { K = T.Name, Raw = sql.Substring(start, i - start), V = sb.ToString() });
                }
                else if (c == '@')
                {
                    i++;
                    while (i < n && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '@' || sql[i] == '#' || sql[i] == '$')) i++;
                    list.Add(new Tok { K = T.Param, Raw = sql.Substring(start, i - start) });
                }
                else if (char.IsLetter(c) || c == '_' || c == '#')
                {
                    while (i < n && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '#' || sql[i] == '$' || sql[i] == '@')) i++;
                    string w = sql.Substring(start, i - start);
                    list.Add(new Tok { K = T.Word, Raw = w, V = w });
                }
                else if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(sql[i + 1])))
                {
                    while (i < n && (char.IsDigit(sql[i]) || sql[i] == '.')) i++;
                    if (i < n && (sql[i] == 'e' || sql[i] == 'E')) { i++; if (i < n && (sql[i] == '+' || sql[i] == '-')) i++; while (i < n && char.IsDigit(sql[i])) i++; }
                    list.Add(new Tok { K = T.Num, Raw = sql.Substring(start, i - start) });
                }
                else
                {
                    string two = i + 1 < n ? sql.Substring(i, 2) : null;
                    if (two == "<>" || two == "<=" || two == ">=" || two == "!=" || two == "!<" || two == "!>") i += 2; else i++;
                    list.Add(new Tok { K = T.Sym, Raw = sql.Substring(start, i - start) });
                }
            }
            return list;
        }

        static readonly HashSet<string> StatementStart = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        { "SELECT", "INSERT", "UPDATE", "DELETE", "SET", "CREATE", "DROP", "ALTER", "USE", "TRUNCATE", "EXEC", "EXECUTE" };

        /// <summary>Splits a batch into statements (at ';' and where a statement keyword starts a new one).</summary>
        public static List<List<Tok>> Split(List<Tok> toks)
        {
            var result = new List<List<Tok>>();
            var cur = new List<Tok>();
            int depth = 0;
            Tok prev = null;
            foreach (Tok t in toks)
            {
                if (t.K == T.Space) { cur.Add(t); continue; }
                if (t.IsSym("(")) depth++;
                if (t.IsSym(")")) depth--;
                if (depth == 0 && t.IsSym(";"))
                {
                    Flush(result, ref cur);
                    prev = null;
                    continue;
                }
                if (depth == 0 && t.K == T.Word && StatementStart.Contains(t.V) && prev != null && StartsNew(cur, t, prev))
                    Flush(result, ref cur);
                cur.Add(t);
                prev = t;
            }
            Flush(result, ref cur);
            return result;
        }

        static bool StartsNew(List<Tok> cur, Tok t, Tok prev)
        {
            Tok first = cur.First(x => x.K != T.Space);
            string f = first.V != null ? first.V.ToUpperInvariant() : "";
            string k = t.V.ToUpperInvariant();
            if ((prev.Is("ON") && (k == "DELETE" || k == "UPDATE") && (f == "CREATE" || f == "ALTER")) || prev.Is("UNION") || prev.Is("ALL") || prev.Is("EXCEPT") || prev.Is("INTERSECT")) return false;
            if (k == "SELECT" && f == "INSERT" && !cur.Any(x => x.Is("VALUES"))) return false;
            if (k == "SET" && (f == "UPDATE" || f == "ALTER") && !cur.Any(x => x.Is("SET"))) return false;
            if (k == "SET" && f == "SET" && cur.Count(x => x.K != T.Space) == 1) return false;
            return true;
        }

        static void Flush(List<List<Tok>> result, ref List<Tok> cur)
        {
            if (cur.Any(x => x.K != T.Space)) result.Add(cur);
            cur = new List<Tok>();
        }

        public static List<Tok> Sig(List<Tok> s) { return s.Where(x => x.K != T.Space).ToList(); }
    }

    static class Translate
    {
        public static string Quote(string name) { return "\"" + name.ToLowerInvariant().Replace("\"", "\"\"") + "\""; }
        public static string Literal(string s) { return "'" + s.Replace("'", "''") + "'"; }

        /// <summary>Writes tokens as PostgreSQL: names in lower case, dbo. dropped, N'' strings plain, a few functions renamed.</summary>
        public static string Tokens(List<Tok> toks)
        {
            var sb = new StringBuilder();
            for (int i = 0; i < toks.Count; i++)
            {
                Tok t = toks[i];
                Tok next = Next(toks, i);
                if (t.IsIdent && t.V.Equals("dbo", StringComparison.OrdinalIgnoreCase) && next != null && next.IsSym("."))
                {
                    i = toks.IndexOf(next, i);
                    continue;
                }
                switch (t.K)
                {
                    case T.Name: sb.Append(Quote(t.V)); break;
                    case T.Str: sb.Append(Literal(t.V)); break;
                    case T.Word:
                        {
                            string u = t.V.ToUpperInvariant();
                            if (u == "GETDATE" && next != null && next.IsSym("("))
                            {
                                int open = toks.IndexOf(next, i);
                                Tok close = Next(toks, open);
                                if (close != null && close.IsSym(")")) { sb.Append("LOCALTIMESTAMP"); i = toks.IndexOf(close, open); break; }
                            }
                            if (u == "ISNULL" && next != null && next.IsSym("(")) { sb.Append("COALESCE"); break; }
                            if (u == "LEN" && next != null && next.IsSym("(")) { sb.Append("LENGTH"); break; }
                            sb.Append(t.Raw);
                            break;
                        }
                    default: sb.Append(t.Raw); break;
                }
            }
            return sb.ToString();
        }

        static Tok Next(List<Tok> toks, int i)
        {
            for (int j = i + 1; j < toks.Count; j++) if (toks[j].K != T.Space) return toks[j];
            return null;
        }

        /// <summary>Splits significant tokens at top-level commas.</summary>
        public static List<List<Tok>> SplitCommas(List<Tok> toks)
        {
            var parts = new List<List<Tok>>();
            var cur = new List<Tok>();
            int depth = 0;
            foreach (Tok t in toks)
            {
                if (t.IsSym("(")) depth++;
                if (t.IsSym(")")) depth--;
                if (depth == 0 && t.IsSym(",")) { parts.Add(cur); cur = new List<Tok>(); continue; }
                cur.Add(t);
            }
            if (cur.Count > 0) parts.Add(cur);
            return parts;
        }

        /// <summary>Index of the ')' that closes the '(' at open.</summary>
        public static int Close(List<Tok> toks, int open)
        {
            int depth = 0;
            for (int i = open; i < toks.Count; i++)
            {
                if (toks[i].IsSym("(")) depth++;
                if (toks[i].IsSym(")") && --depth == 0) return i;
            }
            return toks.Count - 1;
        }

        public static string MapType(string name, List<Tok> args, out bool isBit)
        {
            string n = name.ToLowerInvariant();
            string a = args == null ? "" : string.Join("", args.Select(x => x.Raw));
            bool max = args != null && args.Any(x => x.Is("max"));
            isBit = n == "bit";
            switch (n)
            {
                case "bit": return "boolean";
                case "int": case "integer": return "integer";
                case "bigint": return "bigint";
                case "smallint": case "tinyint": return "smallint";
                case "numeric": case "decimal": return "numeric" + (args == null ? "(18,0)" : "(" + a + ")");
                case "money": return "numeric(19,4)";
                case "smallmoney": return "numeric(10,4)";
                case "float":
                    return args != null && int.Parse(a, CultureInfo.InvariantCulture) <= 24 ? "real" : "double precision";
                case "real": return "real";
                case "datetime": case "datetime2": case "smalldatetime": return "timestamp";
                case "date": return "date";
                case "nvarchar": case "varchar": return max || args == null ? (args == null ? "varchar(1)" : "text") : "varchar(" + a + ")";
                case "nchar": case "char": return "char" + (args == null ? "(1)" : "(" + a + ")");
                case "ntext": case "text": case "xml": return "text";
                case "uniqueidentifier": return "uuid";
                case "varbinary": case "binary": case "image": return "bytea";
                default: return n + (args == null ? "" : "(" + a + ")");
            }
        }

        /// <summary>A column definition of CREATE TABLE or ALTER TABLE ADD; identity is returned for the caller's sequence.</summary>
        public static string ColumnDef(List<Tok> def, string table, out string declared, out bool identity, out string seqStart, out string seqIncrement)
        {
            identity = false;
            seqStart = "1";
            seqIncrement = "1";
            declared = def[0].V;
            int i = 1;
            string typeName = def[i++].V;
            List<Tok> args = null;
            if (i < def.Count && def[i].IsSym("("))
            {
                int close = Close(def, i);
                args = def.GetRange(i + 1, close - i - 1);
                i = close + 1;
            }
            bool isBit;
            var sb = new StringBuilder(Quote(declared) + " " + MapType(typeName, args, out isBit));
            while (i < def.Count)
            {
                Tok t = def[i];
                if (t.Is("IDENTITY"))
                {
                    identity = true;
                    i++;
                    if (i < def.Count && def[i].IsSym("("))
                    {
                        int close = Close(def, i);
                        var parts = SplitCommas(def.GetRange(i + 1, close - i - 1));
                        if (parts.Count == 2) { seqStart = string.Join("", parts[0].Select(x => x.Raw)); seqIncrement = string.Join("", parts[1].Select(x => x.Raw)); }
                        i = close + 1;
                    }
                    sb.Append(" DEFAULT nextval(" + Literal(Quote(table + "_" + declared + "_seq")) + ")");
                }
                else if (t.Is("DEFAULT"))
                {
                    i++;
                    int end = i + 1;
                    if (def[i].IsSym("(")) end = Close(def, i) + 1;
                    else if (def[i].IsSym("-") || def[i].IsSym("+")) end = i + 2;
                    else if (end < def.Count && def[end].IsSym("(")) end = Close(def, end) + 1;
                    var expr = def.GetRange(i, end - i);
                    string inner = string.Join("", expr.Where(x => !x.IsSym("(") && !x.IsSym(")")).Select(x => x.Raw));
                    if (isBit && (inner == "0" || inner == "1" || inner == "'0'" || inner == "'1'"))
                        sb.Append(" DEFAULT " + (inner.Trim('\'') == "1" ? "true" : "false"));
                    else
                        sb.Append(" DEFAULT " + Tokens(expr));
                    i = end;
                }
                else if (t.Is("CLUSTERED") || t.Is("NONCLUSTERED") || t.Is("ROWGUIDCOL") || t.Is("SPARSE") || t.Is("ASC") || t.Is("DESC")) i++;
                else if (t.Is("COLLATE")) i += 2;
                else if (t.Is("CONSTRAINT")) { sb.Append(" CONSTRAINT " + Quote(def[i + 1].V)); i += 2; }
                else { sb.Append(" " + Tokens(new List<Tok> { t })); i++; }
            }
            return sb.ToString();
        }

        /// <summary>A table constraint (PRIMARY KEY, UNIQUE, FOREIGN KEY, CHECK) without SQL Server's storage clauses.</summary>
        public static string Constraint(List<Tok> def)
        {
            var keep = new List<Tok>();
            for (int i = 0; i < def.Count; i++)
            {
                Tok t = def[i];
                if (t.Is("CLUSTERED") || t.Is("NONCLUSTERED") || t.Is("ASC") || t.Is("DESC")) continue;
                if (t.Is("WITH") && i + 1 < def.Count && def[i + 1].IsSym("(")) { i = Close(def, i + 1); continue; }
                if (t.Is("ON") && i + 1 < def.Count && (def[i + 1].Is("PRIMARY") || def[i + 1].K == T.Name)) { i++; continue; }
                keep.Add(t);
                keep.Add(new Tok { K = T.Space, Raw = " " });
            }
            return Tokens(keep);
        }
    }
}
