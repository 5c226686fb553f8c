// Replacement for the IxleVo ERP's SQL Server (a host that can't be had here): turns the T-SQL
// forms that MariaDB in sql_mode=MSSQL refuses or misreads into MariaDB's, on tokens, so quoted
// strings, [bracketed] names and comments stay as written:
//   table hints "with (NOLOCK)", "with (ROWLOCK, HOLDLOCK)"      dropped
//   "delete <table> where ..."                                  "delete from <table> where ..."
//   "select [distinct] top n ..."                               "select [distinct] ... limit n"
//   "alias = expr" in a select list                             "expr as alias"
//   a bare "*" after other select items                         "<its single table>.*"
//   "convert(type, x)"                                          "convert(x, type)"
//   "a + b" where both are character values                     "concat(a, b)"
// A value is a character value when it is a quoted literal or a column whose type in the
// database's own catalogue (information_schema.columns) is a character type.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using MySqlConnector;

namespace TSqlOnMariaDb
{
    public static class TSqlRewriter
    {
        private enum Kind { Space, Word, Name, Text, Number, Parameter, Symbol }

        private sealed class Token
        {
            public Token(Kind kind, string text) { Kind = kind; Text = text; }
            public Kind Kind { get; }
            public string Text { get; }
            public bool Is(string text) => (Kind == Kind.Word || Kind == Kind.Symbol) && string.Equals(Text, text, StringComparison.OrdinalIgnoreCase);
            public override string ToString() => Text;
        }

        private static readonly string[] LockHints = { "NOLOCK", "ROWLOCK", "HOLDLOCK" };
        private static readonly string[] Arithmetic = { "+", "-", "*", "/", "%" };
        private static readonly string[] CharacterTypes = { "char", "varchar", "nchar", "nvarchar", "text", "tinytext", "mediumtext", "longtext" };
        private static readonly string[] ClauseWords = { "where", "join", "inner", "left", "right", "full", "outer", "cross", "on", "group", "order", "having", "union", "with", "set", "values", "limit", "select", "from", "into" };
        private static readonly Dictionary<string, string> ConvertTypes = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
        {
            { "char", "char" }, { "varchar", "char" }, { "nchar", "char" }, { "nvarchar", "char" }, { "int", "signed" }, { "bigint", "signed" },
            { "decimal", "decimal" }, { "numeric", "decimal" }, { "datetime", "datetime" }, { "date", "date" },
        };

        /// <summary>Column types by "server/database/table", read from the catalogue once per table.</summary>
        private static readonly ConcurrentDictionary<string, Dictionary<string, string>> Catalogue = new ConcurrentDictionary<string, Dictionary<string, string>>();

        /// <summary>The text as MariaDB runs it; the command's connection answers the catalogue look-ups.</summary>
        public static string Rewrite(string sql, MySqlCommand command)
        {
            if (string.IsNullOrEmpty(sql)) return sql;
            List<Token> tokens = Tokenize(sql);
            DropLockHints(tokens);
            AddDeleteFrom(tokens);
            TopToLimit(tokens);
            SelectLists(tokens);
            ConvertTypeLast(tokens);
            Concatenate(tokens, command);
            return string.Concat(tokens.Select(t => t.Text));
        }

        #region Tokens

        private static List<Token> Tokenize(string sql)
        {
            var tokens = new List<Token>();
            int i = 0;
            while (i < sql.Length)
            {
                char c = sql[i];
                int start = i;
                Kind kind;
                if (char.IsWhiteSpace(c))
                {
                    while (i < sql.Length && char.IsWhiteSpace(sql[i])) i++;
                    kind = Kind.Space;
                }
                else if (c == '-' && At(sql, i + 1) == '-')
                {
                    while (i < sql.Length && sql[i] != '\n') i++;
                    kind = Kind.Space;
                }
                else if (c == '/' && At(sql, i + 1) == '*')
                {
                    int end = sql.IndexOf("*/", i + 2, StringComparison.Ordinal);
                    i = end < 0 ? sql.Length : end + 2;
                    kind = Kind.Space;
                }
                else if (c == '\'' || ((c == 'N' || c == 'n') && At(sql, i + 1) == '\''))
                {
                    i = Quoted(sql, c == '\'' ? i : i + 1, '\'');
                    kind = Kind.Text;
                }
                else if (c == '[' || c == '"' || c == '`')
                {
                    i = Quoted(sql, i, c == '[' ? ']' : c);
                    kind = Kind.Name;
                }
                else if (char.IsLetter(c) || c == '_' || c == '#')
                {
                    while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '#' || sql[i] == '$')) i++;
                    kind = Kind.Word;
                }
                else if (char.IsDigit(c))
                {
                    while (i < sql.Length && (char.IsDigit(sql[i]) || sql[i] == '.')) i++;
                    kind = Kind.Number;
                }
                else if (c == '@' || c == '?')
                {
                    i++;
                    while (i < sql.Length && (char.IsLetterOrDigit(sql[i]) || sql[i] == '_' || sql[i] == '@')) i++;
                    kind = Kind.Parameter;
                }
                else
                {
                    i++;
                    if ((c == '<' || c == '>' || c == '!') && (At(sql, i) == '=' || At(sql, i) == '>')) i++;
                    kind = Kind.Symbol;
                }
                tokens.Add(new Token(kind, sql.Substring(start, i - start)));
            }
            return tokens;
        }

        private static char At(string s, int i) => i < s.Length ? s[i] : '\0';

        /// <summary>The index after a quoted run that starts at i; a doubled closing quote stays inside.</summary>
        private static int Quoted(string sql, int i, char close)
        {
            i++;
            while (i < sql.Length)
            {
                if (sql[i] == close && At(sql, i + 1) != close) return i + 1;
                i += sql[i] == close ? 2 : 1;
            }
            return i;
        }

        private static int Next(List<Token> tokens, int i)
        {
            for (i++; i < tokens.Count; i++) if (tokens[i].Kind != Kind.Space) return i;
            return tokens.Count;
        }

        private static int Previous(List<Token> tokens, int i)
        {
            for (i--; i >= 0; i--) if (tokens[i].Kind != Kind.Space) return i;
            return -1;
        }

        private static bool Is(List<Token> tokens, int i, string text) => i >= 0 && i < tokens.Count && tokens[i].Is(text);

        private static bool IsName(List<Token> tokens, int i) => i >= 0 && i < tokens.Count && (tokens[i].Kind == Kind.Word || tokens[i].Kind == Kind.Name);

        /// <summary>The index of the ")" that closes the "(" at open.</summary>
        private static int Close(List<Token> tokens, int open)
        {
            int depth = 0;
            for (int i = open; i < tokens.Count; i++)
            {
                if (tokens[i].Is("(")) depth++;
                else if (tokens[i].Is(")") && --depth == 0) return i;
            }
            return tokens.Count;
        }

        /// <summary>
        /// The end of the clause that starts at start: the first of stopWords, ")" or ";" at the
        /// clause's own depth, or the end of the text.
        /// </summary>
        private static int ClauseEnd(List<Token> tokens, int start, params string[] stopWords)
        {
            int depth = 0;
            for (int i = start; i < tokens.Count; i++)
            {
                Token t = tokens[i];
                if (t.Is("(")) depth++;
                else if (t.Is(")") && --depth < 0) return i;
                else if (depth == 0 && (t.Is(";") || stopWords.Any(t.Is))) return i;
            }
            return tokens.Count;
        }

        private static Token Space() => new Token(Kind.Space, " ");

        #endregion

        #region The forms

        /// <summary>"with (NOLOCK)", "with (ROWLOCK, HOLDLOCK)": MariaDB takes no table hints.</summary>
        private static void DropLockHints(List<Token> tokens)
        {
            for (int i = 0; i < tokens.Count; i++)
            {
                // Only a "with (...)" list made of NOLOCK, ROWLOCK and HOLDLOCK joined by commas
                // is dropped. Other SQL Server table hints, such as UPDLOCK, TABLOCK, READPAST or
                // INDEX(...), keep the whole "with (...)" in place, whether they stand alone or
                // are mixed with the three.
                if (!tokens[i].Is("with") || !Is(tokens, Next(tokens, i), "(")) continue;
                int open = Next(tokens, i), close = Close(tokens, open);
                var inside = tokens.Skip(open + 1).Take(close - open - 1).Where(t => t.Kind != Kind.Space).ToList();
                bool hints = inside.Count > 0 && inside.Select((t, n) => n % 2 == 0 ? LockHints.Any(t.Is) : t.Is(",")).All(ok => ok) && inside.Count % 2 == 1;
                if (hints) tokens.RemoveRange(i, close - i + 1);
            }
        }

        /// <summary>"delete stockm where ...": a statement's delete names its table after "from".</summary>
        private static void AddDeleteFrom(List<Token> tokens)
        {
            for (int i = 0; i < tokens.Count; i++)
            {
                int before = Previous(tokens, i);
                // A delete gets its "from" only at the start of the text or right after ";". SQL
                // Server does not need ";" between statements, so a delete that follows another
                // statement without one is left as written.
                if (tokens[i].Is("delete") && (before < 0 || tokens[before].Is(";")) && IsName(tokens, Next(tokens, i)) && !Is(tokens, Next(tokens, i), "from"))
                {
                    tokens.InsertRange(i + 1, new[] { Space(), new Token(Kind.Word, "from") });
                }
            }
        }

        /// <summary>"select distinct Top 1 a from t": the same select ends in "limit 1".</summary>
        private static void TopToLimit(List<Token> tokens)
        {
            for (int i = 0; i < tokens.Count; i++)
            {
                if (!tokens[i].Is("select")) continue;
                int top = Next(tokens, i);
                if (Is(tokens, top, "distinct") || Is(tokens, top, "all")) top = Next(tokens, top);
                int count = Next(tokens, top);
                // Only a plain number after top is turned into a limit. SQL Server also takes a
                // parenthesised count, such as "top (5)" or "top (@n)", and those stay as written
                // here.
                if (!Is(tokens, top, "top") || count >= tokens.Count || tokens[count].Kind != Kind.Number) continue;
                int end = ClauseEnd(tokens, Next(tokens, count));
                tokens.InsertRange(end, new[] { Space(), new Token(Kind.Word, "limit"), Space(), tokens[count], Space() });
                tokens.RemoveRange(top, Next(tokens, count) - top);
            }
        }

        /// <summary>
        /// In each select list "alias = expr" becomes "expr as alias", and a bare "*" after other
        /// items is qualified by the select's single table.
        /// </summary>
        private static void SelectLists(List<Token> tokens)
        {
            for (int i = 0; i < tokens.Count; i++)
            {
                if (!tokens[i].Is("select")) continue;
                int start = Next(tokens, i);
                if (Is(tokens, start, "distinct") || Is(tokens, start, "all")) start = Next(tokens, start);
                int end = ClauseEnd(tokens, start, "from", "into");
                var items = new List<List<Token>> { new List<Token>() };
                int depth = 0;
                for (int n = start; n < end; n++)
                {
                    Token t = tokens[n];
                    if (t.Is("(")) depth++;
                    if (t.Is(")")) depth--;
                    if (depth == 0 && t.Is(",")) items.Add(new List<Token>());
                    else items[items.Count - 1].Add(t);
                }
                bool changed = false;
                for (int n = 0; n < items.Count; n++)
                {
                    List<Token> item = items[n];
                    int alias = Next(item, -1), equals = Next(item, alias);
                    // The moved alias must be a single bare, bracketed or quoted name in front of
                    // "=". SQL Server also accepts a string literal as the alias, as in "'total' =
                    // expr", and that form is left as written here.
                    if (IsName(item, alias) && Is(item, equals, "="))
                    {
                        int expr = Next(item, equals);
                        items[n] = item.Skip(expr).Reverse().SkipWhile(t => t.Kind == Kind.Space).Reverse()
                            .Concat(new[] { Space(), new Token(Kind.Word, "as"), Space(), item[alias] }).ToList();
                        changed = true;
                    }
                    else if (n > 0 && item.Count(t => t.Kind != Kind.Space) == 1 && Is(item, alias, "*") && SingleTable(tokens, end) is string table)
                    {
                        items[n] = new List<Token> { Space(), new Token(Kind.Name, table + ".*") };
                        changed = true;
                    }
                }
                if (!changed) continue;
                var list = new List<Token>();
                for (int n = 0; n < items.Count; n++)
                {
                    if (n > 0) list.Add(new Token(Kind.Symbol, ","));
                    list.AddRange(items[n]);
                }
                if (end < tokens.Count && list.Last().Kind != Kind.Space) list.Add(Space());
                tokens.RemoveRange(start, end - start);
                tokens.InsertRange(start, list);
            }
        }

        /// <summary>The alias, or else the name, of the only table after the "from" at from.</summary>
        private static string SingleTable(List<Token> tokens, int from)
        {
            if (!Is(tokens, from, "from")) return null;
            int end = ClauseEnd(tokens, from + 1, "where", "group", "order", "having", "union", "limit");
            List<Token> clause = tokens.Skip(from + 1).Take(end - from - 1).Where(t => t.Kind != Kind.Space).ToList();
            int n = 0;
            string name = DottedName(clause, ref n);
            if (name == null) return null;
            if (Is(clause, n, "as")) n++;
            if (IsName(clause, n) && !ClauseWords.Any(clause[n].Is)) name = clause[n++].Text;
            return n == clause.Count ? name : null;
        }

        /// <summary>"a.b.c" from n on (spaces left out), with n moved past it; null when there is none.</summary>
        private static string DottedName(List<Token> tokens, ref int n)
        {
            if (!IsName(tokens, n)) return null;
            var name = new StringBuilder(tokens[n++].Text);
            while (Is(tokens, n, ".") && IsName(tokens, n + 1))
            {
                name.Append('.').Append(tokens[n + 1].Text);
                n += 2;
            }
            return name.ToString();
        }

        /// <summary>"convert(char(10), x)", the type first, becomes MariaDB's "convert(x, char(10))".</summary>
        private static void ConvertTypeLast(List<Token> tokens)
        {
            for (int i = 0; i < tokens.Count; i++)
            {
                if (!tokens[i].Is("convert") || !Is(tokens, Next(tokens, i), "(")) continue;
                int open = Next(tokens, i), type = Next(tokens, open);
                // Only the target types listed in ConvertTypes are turned round. Any other type
                // SQL Server converts to, such as float, bit, money or varbinary, leaves the
                // convert(...) in T-SQL order.
                if (type >= tokens.Count || !ConvertTypes.TryGetValue(tokens[type].Text, out string mariaType)) continue;
                int comma = Next(tokens, type);
                if (Is(tokens, comma, "(")) comma = Next(tokens, Close(tokens, comma));
                if (!Is(tokens, comma, ",")) continue;
                int close = Close(tokens, open);
                var typeTokens = new List<Token> { new Token(Kind.Word, mariaType) };
                typeTokens.AddRange(tokens.Skip(type + 1).Take(comma - type - 1));
                // Everything after the first top-level comma, up to the closing ")", is moved as
                // the value. SQL Server's optional third style argument, as in
                // "convert(varchar(10), d, 120)", therefore travels with the value rather than
                // being handled on its own.
                var value = tokens.Skip(comma + 1).Take(close - comma - 1).ToList();
                tokens.RemoveRange(open + 1, close - open - 1);
                tokens.InsertRange(open + 1, value.Concat(new[] { new Token(Kind.Symbol, ","), Space() }).Concat(typeTokens));
            }
        }

        /// <summary>"a + ' ' + b", every term a character value, becomes "concat(a, ' ', b)".</summary>
        private static void Concatenate(List<Token> tokens, MySqlCommand command)
        {
            Dictionary<string, string> tables = null;
            for (int i = 0; i < tokens.Count; i++)
            {
                if (!tokens[i].Is("+")) continue;
                int first = Previous(tokens, i);
                while (Is(tokens, first - 1, ".") && IsName(tokens, first - 2)) first -= 2;
                if (first < 0 || Arithmetic.Any(s => Is(tokens, Previous(tokens, first), s))) continue;
                var terms = new List<List<Token>>();
                int n = first, last = first;
                bool character = true;
                while (character)
                {
                    var term = new List<Token>();
                    if (n < tokens.Count && tokens[n].Kind == Kind.Text) term.Add(tokens[n]);
                    else
                    {
                        int end = n;
                        // A term is only a quoted literal or a column name. SQL Server also
                        // concatenates with "+" a character parameter, a variable, or a function
                        // result such as rtrim(x). Here such a term gives an empty term, and the
                        // whole "+" run is left as written.
                        if (DottedName(tokens, ref end) != null && !Is(tokens, end, "(")) term.AddRange(tokens.Skip(n).Take(end - n));
                    }
                    if (term.Count == 0) { character = false; break; }
                    if (term[0].Kind != Kind.Text)
                    {
                        tables = tables ?? Tables(tokens);
                        character = IsCharacterColumn(term, tables, command);
                    }
                    terms.Add(term);
                    last = n + term.Count - 1;
                    if (!Is(tokens, Next(tokens, last), "+")) break;
                    n = Next(tokens, Next(tokens, last));
                }
                int after = Next(tokens, last);
                if (!character || terms.Count < 2 || Arithmetic.Any(s => s != "+" && Is(tokens, after, s))) continue;
                var concat = new List<Token> { new Token(Kind.Word, "concat"), new Token(Kind.Symbol, "(") };
                for (int t = 0; t < terms.Count; t++)
                {
                    if (t > 0) concat.AddRange(new[] { new Token(Kind.Symbol, ","), Space() });
                    concat.AddRange(terms[t]);
                }
                concat.Add(new Token(Kind.Symbol, ")"));
                tokens.RemoveRange(first, last - first + 1);
                tokens.InsertRange(first, concat);
                i = first + concat.Count - 1;
            }
        }

        /// <summary>The tables the text names after from, join, update and into: by alias and by name.</summary>
        private static Dictionary<string, string> Tables(List<Token> tokens)
        {
            var tables = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            List<Token> words = tokens.Where(t => t.Kind != Kind.Space).ToList();
            for (int i = 0; i < words.Count; i++)
            {
                if (!(words[i].Is("from") || words[i].Is("join") || words[i].Is("update") || words[i].Is("into"))) continue;
                int n = i + 1;
                while (true)
                {
                    string name = DottedName(words, ref n);
                    if (name == null) break;
                    string table = Unquote(name.Split('.').Last());
                    tables[table] = table;
                    if (Is(words, n, "as")) n++;
                    if (IsName(words, n) && !ClauseWords.Any(words[n].Is)) tables[Unquote(words[n++].Text)] = table;
                    if (!Is(words, n, ",")) break;
                    n++;
                }
            }
            return tables;
        }

        private static string Unquote(string name) => name.Length > 1 && "[\"`".IndexOf(name[0]) >= 0 ? name.Substring(1, name.Length - 2) : name;

        private static bool IsCharacterColumn(List<Token> term, Dictionary<string, string> tables, MySqlCommand command)
        {
            List<string> parts = term.Where(t => t.Kind != Kind.Symbol).Select(t => Unquote(t.Text)).ToList();
            string column = parts.Last();
            IEnumerable<string> candidates = parts.Count > 1
                ? new[] { tables.TryGetValue(parts[parts.Count - 2], out string table) ? table : parts[parts.Count - 2] }
                : tables.Values.Distinct(StringComparer.OrdinalIgnoreCase);
            var types = candidates.Select(t => ColumnTypes(t, command)).Where(c => c.ContainsKey(column)).Select(c => c[column]).ToList();
            return types.Count > 0 && types.All(t => CharacterTypes.Contains(t, StringComparer.OrdinalIgnoreCase));
        }

        /// <summary>The table's column types from the catalogue of the command's database.</summary>
        private static Dictionary<string, string> ColumnTypes(string table, MySqlCommand command)
        {
            MySqlConnection connection = command.Connection;
            string key = connection.DataSource + "/" + connection.Database + "/" + table.ToLowerInvariant();
            if (Catalogue.TryGetValue(key, out Dictionary<string, string> known)) return known;
            var columns = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            using (var query = new MySqlCommand("select column_name, data_type from information_schema.columns where table_schema = database() and lower(table_name) = lower(@table)", connection, command.Transaction))
            {
                query.Parameters.AddWithValue("@table", table);
                using (MySqlDataReader reader = query.ExecuteReader())
                {
                    while (reader.Read()) columns[reader.GetString(0)] = reader.GetString(1);
                }
            }
            if (columns.Count > 0) Catalogue[key] = columns;
            return columns;
        }

        #endregion
    }
}
