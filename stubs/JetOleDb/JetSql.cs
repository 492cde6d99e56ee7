// Jet SQL -> SQLite SQL for the Jet OLE DB stand-in (see JetOleDb.cs): date literals, "strings", &, TOP n,
// True/False, ? and @name parameters, select-list aliases reused in the same list, and the Jet/VBA functions
// the parts' SQL calls (registered as SQLite functions named J<NAME>). Also the storage form of values
// (dates as ISO text 'yyyy-MM-dd HH:mm:ss', booleans as 0/1), the Jet types of read values and the schema rowsets.
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Globalization;
using System.Linq;
using System.Text;
using Mono.Data.Sqlite;

/// <summary>
/// Rewrite lexes the text into typed tokens, edits that list in successive passes and joins the
/// token texts back. The passes run in order: single tokens, bare names in VALUES, &amp; chains,
/// TOP, select-list aliases, then UNION members. Each later pass therefore sees the tokens that
/// earlier ones replaced or inserted. Three Jet DDL forms are caught by regular expressions before
/// lexing. ToStored, ToJet and ToDate convert values in each direction. TypeOfDeclared maps a
/// declared column type, and OleDbTypeOf reuses it for the Columns rowset. RegisterFunctions
/// registers the assembly's SqliteFunction subclasses only once, guarded by a static flag.
/// </summary>
static class JetSql
{
    internal const string IsoFormat = "yyyy-MM-dd HH:mm:ss";

    struct Tok { public char K; public string S; public Tok(char k, string s) { K = k; S = s; } }

    // K: ' ' blank, 's' string, 'i' word, 'b' [name], 'n' number, 'd' #date#, 'p' parameter, 'o' other
    static List<Tok> Lex(string sql)
    {
        var t = new List<Tok>();
        int i = 0, n = sql.Length;
        while (i < n)
        {
            char c = sql[i];
            int j = i + 1;
            if (char.IsWhiteSpace(c)) { while (j < n && char.IsWhiteSpace(sql[j])) j++; t.Add(new Tok(' ', sql.Substring(i, j - i))); }
            else if (c == '\'' || c == '"')
            {
                var sb = new StringBuilder();
                while (j < n) { if (sql[j] == c) { if (j + 1 < n && sql[j + 1] == c) { sb.Append(c); j += 2; continue; } j++; break; } sb.Append(sql[j++]); }
                t.Add(new Tok('s', "'" + sb.ToString().Replace("'", "''") + "'"));
            }
            // Jet names hold no '.', so [T.C] is table T, column C.
            else if (c == '[') { while (j < n && sql[j] != ']') j++; j = Math.Min(j + 1, n); t.Add(new Tok('b', sql.Substring(i, j - i).Replace(".", "].["))); }
            else if (c == '#') { while (j < n && sql[j] != '#') j++; t.Add(new Tok('d', sql.Substring(i + 1, j - i - 1))); j = Math.Min(j + 1, n); }
            else if (c == '?') t.Add(new Tok('p', "?"));
            else if (c == '@' || char.IsLetter(c) || c == '_')
            {
                while (j < n && (char.IsLetterOrDigit(sql[j]) || sql[j] == '_' || sql[j] == '@' || sql[j] == '$')) j++;
                string w = sql.Substring(i, j - i);
                t.Add(c != '@' ? new Tok('i', w) : new Tok('p', "?"));
            }
            else if (char.IsDigit(c) || (c == '.' && j < n && char.IsDigit(sql[j]))) { while (j < n && (char.IsDigit(sql[j]) || sql[j] == '.')) j++; t.Add(new Tok('n', sql.Substring(i, j - i))); }
            else if ((c == '<' || c == '>' || c == '!') && j < n && (sql[j] == '=' || sql[j] == '>')) { j++; t.Add(new Tok('o', sql.Substring(i, 2))); }
            else t.Add(new Tok('o', c.ToString()));
            i = j;
        }
        return t;
    }

    static readonly Dictionary<string, string> Functions = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
    {
        ["MID"] = "SUBSTR", ["LEN"] = "LENGTH", ["INSTR"] = "JINSTR", ["FORMAT"] = "JFORMAT", ["SWITCH"] = "JSWITCH",
        ["ISNULL"] = "JISNULL", ["CSTR"] = "JCSTR", ["DATEVALUE"] = "JDATEVALUE", ["DATEADD"] = "JDATEADD",
    };

    static int Next(List<Tok> t, int i) { do i++; while (i < t.Count && t[i].K == ' '); return i; }
    static int Prev(List<Tok> t, int i) { do i--; while (i >= 0 && t[i].K == ' '); return i; }
    static bool Is(List<Tok> t, int i, string word) => i >= 0 && i < t.Count && t[i].K == 'i' && string.Equals(t[i].S, word, StringComparison.OrdinalIgnoreCase);
    static bool IsOp(List<Tok> t, int i, string op) => i >= 0 && i < t.Count && t[i].K == 'o' && t[i].S == op;

    public static string Rewrite(string sql)
    {
        // Jet DDL that SQLite lacks (007): a primary key added or dropped as a named constraint becomes a unique
        // index of that name; DROP INDEX i ON t drops index i
        const System.Text.RegularExpressions.RegexOptions ic = System.Text.RegularExpressions.RegexOptions.IgnoreCase;
        var ddl = System.Text.RegularExpressions.Regex.Match(sql ?? "", @"^\s*ALTER\s+TABLE\s+(\S+)\s+ADD\s+CONSTRAINT\s+(\S+)\s+PRIMARY\s+KEY\s*(?:CLUSTERED\s*)?(\(.*\))\s*$", ic);
        if (ddl.Success) return "CREATE UNIQUE INDEX " + ddl.Groups[2].Value + " ON " + ddl.Groups[1].Value + " /*PRIMARY KEY*/ " + ddl.Groups[3].Value;
        ddl = System.Text.RegularExpressions.Regex.Match(sql ?? "", @"^\s*ALTER\s+TABLE\s+\S+\s+DROP\s+CONSTRAINT\s+(\S+)\s*$", ic);
        if (ddl.Success) return "DROP INDEX IF EXISTS " + ddl.Groups[1].Value;
        sql = System.Text.RegularExpressions.Regex.Replace(sql ?? "", @"^(\s*DROP\s+INDEX\s+\S+)\s+ON\s+\S+\s*$", "$1", ic);
        var t = Lex(sql ?? "");
        for (int i = 0; i < t.Count; i++)
        {
            var k = t[i];
            if (k.K == 'd') t[i] = new Tok('s', "'" + ToIso(ParseJetDate(k.S)) + "'");
            else if (k.K == 'i')
            {
                string u = k.S.ToUpperInvariant();
                if (u == "TRUE") t[i] = new Tok('n', "1");
                else if (u == "FALSE") t[i] = new Tok('n', "0");
                else if (u == "DELETE" && IsOp(t, Next(t, i), "*")) t[Next(t, i)] = new Tok(' ', "");
                else if (u == "ON" && Is(t, Prev(t, Prev(t, i)), "INDEX") && Is(t, Prev(t, Prev(t, Prev(t, i))), "DROP")) { t[Next(t, i)] = new Tok(' ', ""); t[i] = new Tok(' ', ""); } // DROP INDEX x ON t
                else if (Functions.TryGetValue(u, out var f) && IsOp(t, Next(t, i), "(") && !IsOp(t, Prev(t, i), ".")) t[i] = new Tok('i', f);
            }
            else if (k.K == 'o' && k.S == "+" && (t[Math.Max(Prev(t, i), 0)].K == 's' || (Next(t, i) < t.Count && t[Next(t, i)].K == 's'))) t[i] = new Tok('o', "||");
        }
        // a bare name alone in an INSERT's VALUES list is unknown to Jet, which takes it as a parameter
        for (int i = 0, v = -1; i < t.Count; i++)
            if (Is(t, i, "VALUES")) v = i;
            else if (v >= 0 && t[i].K == 'i' && !Is(t, i, "NULL") && (IsOp(t, Prev(t, i), "(") || IsOp(t, Prev(t, i), ",")) && (IsOp(t, Next(t, i), ",") || IsOp(t, Next(t, i), ")"))) t[i] = new Tok('p', "?");
        // a & b: Jet joins text after the arithmetic and takes Null as "": (IFNULL((a),'') || IFNULL((b),''))
        for (int i = 0; i < t.Count; i++)
        {
            if (!IsOp(t, i, "&")) continue;
            int left = Operand(t, i, -1), end = i;
            var amps = new List<int> { i };
            while (true)
            {
                int right = Operand(t, end, 1);
                if (!IsOp(t, right, "&")) { end = right; break; }
                amps.Add(right); end = right;
            }
            t.Insert(end, new Tok('x', "),''))"));
            for (int a = amps.Count - 1; a >= 0; a--) t[amps[a]] = new Tok('x', "),'') || IFNULL((");
            t.Insert(left + 1, new Tok('x', "(IFNULL(("));
            i = end + 1;
        }
        // TOP n -> LIMIT n at the end of its SELECT (last SELECT first, so inner ones are done before outer ones)
        for (int i = t.Count - 1; i >= 0; i--)
        {
            if (!Is(t, i, "SELECT")) continue;
            int j = Next(t, i);
            if (Is(t, j, "DISTINCT") || Is(t, j, "ALL")) j = Next(t, j);
            if (!Is(t, j, "TOP")) continue;
            int n = Next(t, j);
            string limit = t[n].S;
            t[j] = new Tok(' ', ""); t[n] = new Tok(' ', "");
            int end = EndOfSelect(t, i);
            t.Insert(end, new Tok('i', " LIMIT " + limit));
        }
        // an alias of the select list used by another item of the same list: Jet takes it, SQLite needs the expression
        for (int i = 0; i < t.Count; i++)
        {
            if (!Is(t, i, "SELECT")) continue;
            var items = new List<(int Start, int End)>();
            var aliases = new Dictionary<string, (int Start, int End)>(StringComparer.OrdinalIgnoreCase);
            int depth = 0, start = i + 1;
            for (int k = i + 1; k <= t.Count; k++)
            {
                bool end = k == t.Count || (depth == 0 && (Is(t, k, "FROM") || IsOp(t, k, ")") || IsOp(t, k, ";")));
                if (end || (depth == 0 && IsOp(t, k, ",")))
                {
                    int last = Prev(t, k), asKw = Prev(t, last);
                    bool named = Is(t, asKw, "AS") && last > asKw;
                    items.Add((start, named ? asKw : k));
                    if (named) aliases[t[last].S.Trim('[', ']')] = items[items.Count - 1];
                    start = k + 1;
                    if (end) break;
                }
                else if (IsOp(t, k, "(")) depth++;
                else if (IsOp(t, k, ")")) depth--;
            }
            if (aliases.Count == 0) continue;
            string Expand((int Start, int End) r, HashSet<string> open)
            {
                var sb = new StringBuilder();
                for (int m = r.Start; m < r.End; m++)
                {
                    if (t[m].K == 'i' && aliases.TryGetValue(t[m].S, out var e) && !open.Contains(t[m].S) && !IsOp(t, Prev(t, m), ".") && !IsOp(t, Next(t, m), ".") && !IsOp(t, Next(t, m), "("))
                        sb.Append("(").Append(Expand(e, new HashSet<string>(open, StringComparer.OrdinalIgnoreCase) { t[m].S }).Trim()).Append(")");
                    else sb.Append(t[m].S);
                }
                return sb.ToString();
            }
            var texts = items.Select(r => Expand(r, new HashSet<string>(StringComparer.OrdinalIgnoreCase))).ToList();
            for (int n = 0; n < items.Count; n++)
            {
                for (int m = items[n].Start; m < items[n].End; m++) t[m] = new Tok(' ', "");
                t[items[n].Start] = new Tok('x', texts[n]);
            }
        }
        // UNION: Jet takes a member in parentheses and an ORDER BY before UNION (it sorts the whole result);
        // SQLite needs SELECT * FROM (member) and the ORDER BY of the last member only
        for (int i = 0; i < t.Count; i++)
        {
            if (!Is(t, i, "UNION")) continue;
            for (int k = i - 1, depth = 0; k >= 0 && !(depth == 0 && Is(t, k, "UNION")); k--)
            {
                if (IsOp(t, k, ")")) depth++;
                else if (IsOp(t, k, "(") && depth-- == 0) break;
                else if (depth == 0 && Is(t, k, "ORDER") && Is(t, Next(t, k), "BY")) { for (int m = k; m < i; m++) t[m] = new Tok(' ', " "); break; }
            }
            int j = Is(t, Next(t, i), "ALL") ? Next(t, Next(t, i)) : Next(t, i);
            if (IsOp(t, j, "(") && Is(t, Next(t, j), "SELECT")) t[j] = new Tok('o', "SELECT * FROM (");
            int p = Prev(t, i);
            if (!IsOp(t, p, ")")) continue;
            for (int q = p - 1, depth = 0; q >= 0; q--)
                if (IsOp(t, q, ")")) depth++;
                else if (IsOp(t, q, "(") && depth-- == 0) { if (Is(t, Next(t, q), "SELECT") && (Prev(t, q) < 0 || Is(t, Prev(t, q), "UNION") || Is(t, Prev(t, q), "ALL"))) t[q] = new Tok('o', "SELECT * FROM ("); break; }
        }
        return string.Concat(t.Select(x => x.S));
    }

    static readonly HashSet<string> Boundaries = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
    {
        "AND", "OR", "NOT", "AS", "FROM", "WHERE", "SELECT", "THEN", "ELSE", "WHEN", "END", "CASE", "LIKE", "IS", "BETWEEN", "IN",
        "ORDER", "GROUP", "BY", "HAVING", "ON", "SET", "VALUES", "INTO", "DISTINCT", "ASC", "DESC", "UNION", "JOIN", "INNER", "LEFT", "OUTER",
    };

    // the token just past the operand of & that starts beside token i, going left (dir -1) or right (dir 1)
    static int Operand(List<Tok> t, int i, int dir)
    {
        int depth = 0, k = i + dir;
        for (; k >= 0 && k < t.Count; k += dir)
        {
            var x = t[k];
            bool open = IsOp(t, k, dir > 0 ? "(" : ")"), close = IsOp(t, k, dir > 0 ? ")" : "(");
            if (open) depth++;
            else if (close) { if (depth == 0) break; depth--; }
            else if (depth == 0 && (IsOp(t, k, "&") || IsOp(t, k, ",") || IsOp(t, k, ";") || (x.K == 'o' && "=<>!".Contains(x.S[0]))
                     || (x.K == 'i' && Boundaries.Contains(x.S)))) break;
        }
        return k;
    }

    static int EndOfSelect(List<Tok> t, int i)
    {
        int depth = 0;
        for (int k = i + 1; k < t.Count; k++)
        {
            if (IsOp(t, k, "(")) depth++;
            else if (IsOp(t, k, ")")) { if (depth == 0) return k; depth--; }
            else if (depth == 0 && IsOp(t, k, ";")) return k;
        }
        return t.Count;
    }

    // Jet date literal: #MM/dd/yyyy[ HH:mm[:ss]]# (US order) or #yyyy-MM-dd ...#
    static DateTime ParseJetDate(string s)
    {
        s = s.Trim();
        string[] forms = { "M/d/yyyy", "M/d/yyyy H:m:s", "M/d/yyyy H:m", "M/d/yyyy h:m:s tt", "M-d-yyyy", "M-d-yyyy H:m:s", "yyyy-M-d", "yyyy-M-d H:m:s", "yyyy/M/d", "H:m:s", "M/d/yy" };
        if (DateTime.TryParseExact(s, forms, CultureInfo.InvariantCulture, DateTimeStyles.None, out var d)) return d;
        return DateTime.Parse(s, CultureInfo.InvariantCulture);
    }

    internal static string ToIso(DateTime d) => d.ToString(IsoFormat, CultureInfo.InvariantCulture);

    // a value as stored: dates as ISO text, booleans 0/1, decimals as numbers
    internal static object ToStored(object v, OleDbType type)
    {
        if (v == null || v is DBNull) return DBNull.Value;
        switch (v)
        {
            case DateTime d: return ToIso(d);
            case bool b: return b ? 1L : 0L;
            case decimal m: return (double)m;
            case float f: return (double)f;
            case Enum e: return Convert.ToInt64(e);
            case string s when s.Length > 0 && (type == OleDbType.Date || type == OleDbType.DBDate || type == OleDbType.DBTimeStamp):
                return DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, out var ds) ? ToIso(ds) : (object)s;
        }
        return v;
    }

    // .NET type of a declared column type, as Jet gives it; null for an expression column
    internal static Type TypeOfDeclared(string decl)
    {
        string d = (decl ?? "").ToUpperInvariant();
        if (d.Length == 0) return null;
        if (d.Contains("CHAR") || d.Contains("TEXT") || d.Contains("MEMO") || d.Contains("CLOB") || d.Contains("STRING")) return typeof(string);
        if (d.Contains("BIT") || d.Contains("BOOL") || d.Contains("YESNO") || d.Contains("LOGICAL")) return typeof(bool);
        if (d.Contains("TINYINT") || d.Contains("BYTE")) return typeof(byte);
        if (d.Contains("SMALLINT") || d.Contains("SHORT")) return typeof(short);
        if (d.Contains("BIGINT")) return typeof(long);
        if (d.Contains("INT") || d.Contains("LONG") || d.Contains("COUNTER") || d.Contains("AUTOINCREMENT")) return typeof(int);
        if (d.Contains("DEC") || d.Contains("NUMERIC") || d.Contains("CURRENCY") || d.Contains("MONEY")) return typeof(decimal);
        if (d.Contains("FLOAT") || d.Contains("DOUBLE")) return typeof(double);
        if (d.Contains("REAL") || d.Contains("SINGLE")) return typeof(float);
        if (d.Contains("DATE") || d.Contains("TIME")) return typeof(DateTime);
        if (d.Contains("BLOB") || d.Contains("BINARY") || d.Contains("IMAGE") || d.Contains("OLE")) return typeof(byte[]);
        return typeof(string);
    }

    internal static object ToJet(object v, Type type)
    {
        if (v == null || v is DBNull || v.GetType() == type) return v ?? DBNull.Value;
        try
        {
            if (type == typeof(DateTime)) return ToDate(v);
            if (type == typeof(bool) && v is string s) return s == "1" || s.Equals("True", StringComparison.OrdinalIgnoreCase) || s == "-1";
            return Convert.ChangeType(v, type, CultureInfo.InvariantCulture);
        }
        catch (Exception e) when (e is FormatException || e is InvalidCastException || e is OverflowException) { return v; }
    }

    internal static DateTime ToDate(object v)
    {
        switch (v)
        {
            case DateTime d: return d;
            case double x: return DateTime.FromOADate(x);
            case long l: return DateTime.FromOADate(l);
        }
        string s = Convert.ToString(v, CultureInfo.InvariantCulture).Trim();
        string[] iso = { IsoFormat, "yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-ddTHH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyyMMdd" };
        if (DateTime.TryParseExact(s, iso, CultureInfo.InvariantCulture, DateTimeStyles.None, out var r)) return r;
        return DateTime.Parse(s, CultureInfo.CurrentCulture);
    }

    static bool registered;
    internal static void RegisterFunctions()
    {
        if (registered) return;
        registered = true;
        foreach (var type in typeof(JetSql).Assembly.GetTypes())
            if (!type.IsAbstract && type.IsSubclassOf(typeof(SqliteFunction))) SqliteFunction.RegisterFunction(type);
    }

    // Jet's schema rowsets that the parts read, from sqlite_master and PRAGMA
    internal static DataTable SchemaTable(SqliteConnection c, Guid schema, object[] r)
    {
        string R(int i) => i < r.Length && r[i] != null && !(r[i] is DBNull) ? Convert.ToString(r[i]) : null;
        var result = new DataTable(schema.ToString());
        int tableAt = schema == OleDbSchemaGuid.Indexes ? 4 : 2; // restrictions: Indexes {catalog, schema, index, type, table}, the others {catalog, schema, table, ...}
        DataTable Query(string sql)
        {
            var dt = new DataTable();
            using (var cmd = c.CreateCommand()) { cmd.CommandText = sql; using (var rd = cmd.ExecuteReader()) dt.Load(rd); }
            return dt;
        }
        var tables = Query("SELECT name, type FROM sqlite_master WHERE type IN ('table','view') ORDER BY name").Rows.Cast<DataRow>()
            .Select(x => new { Name = (string)x["name"], Type = (string)x["type"] })
            .Where(x => R(tableAt) == null || string.Equals(x.Name, R(tableAt), StringComparison.OrdinalIgnoreCase)).ToList();
        // Only the Tables, Columns, Indexes, Primary_Keys and Procedures rowsets are built here,
        // and any other schema Guid throws ArgumentException, where the Jet provider answers many
        // more.
        if (schema == OleDbSchemaGuid.Tables)
        {
            foreach (var n in new[] { "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE", "TABLE_GUID", "DESCRIPTION", "TABLE_PROPID" }) result.Columns.Add(n, typeof(string));
            // DATE_CREATED and DATE_MODIFIED stay null in every row, as do TABLE_GUID, DESCRIPTION
            // and TABLE_PROPID, whereas Jet fills in the creation and modification dates of each
            // table.
            result.Columns.Add("DATE_CREATED", typeof(DateTime)); result.Columns.Add("DATE_MODIFIED", typeof(DateTime));
            foreach (var x in tables)
            {
                string type = x.Name.StartsWith("sqlite_") ? "SYSTEM TABLE" : x.Type == "view" ? "VIEW" : "TABLE";
                if (R(3) == null || string.Equals(type, R(3), StringComparison.OrdinalIgnoreCase)) result.Rows.Add(null, null, x.Name, type);
            }
        }
        else if (schema == OleDbSchemaGuid.Columns)
        {
            foreach (var n in new[] { "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME" }) result.Columns.Add(n, typeof(string));
            result.Columns.Add("ORDINAL_POSITION", typeof(long)); result.Columns.Add("IS_NULLABLE", typeof(bool));
            // These eight columns are a subset of the OLE DB Columns rowset, and
            // CHARACTER_MAXIMUM_LENGTH is always DBNull here, whereas Jet gives the declared
            // length of text columns.
            result.Columns.Add("DATA_TYPE", typeof(int)); result.Columns.Add("CHARACTER_MAXIMUM_LENGTH", typeof(long));
            foreach (var x in tables)
                foreach (DataRow col in Query("PRAGMA table_info([" + x.Name + "])").Rows)
                    if (R(3) == null || string.Equals((string)col["name"], R(3), StringComparison.OrdinalIgnoreCase))
                        result.Rows.Add(null, null, x.Name, col["name"], Convert.ToInt64(col["cid"]) + 1, Convert.ToInt64(col["notnull"]) == 0, (int)OleDbTypeOf((string)col["type"]), DBNull.Value);
        }
        else if (schema == OleDbSchemaGuid.Indexes || schema == OleDbSchemaGuid.Primary_Keys)
        {
            // Primary_Keys gets the same columns as Indexes here, so it carries INDEX_NAME,
            // PRIMARY_KEY and UNIQUE and puts the position in ORDINAL_POSITION, where the OLE DB
            // Primary_Keys rowset has none of those and names the position ORDINAL.
            foreach (var n in new[] { "TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "INDEX_NAME", "COLUMN_NAME", "PK_NAME" }) result.Columns.Add(n, typeof(string));
            result.Columns.Add("PRIMARY_KEY", typeof(bool)); result.Columns.Add("UNIQUE", typeof(bool)); result.Columns.Add("ORDINAL_POSITION", typeof(long));
            foreach (var x in tables.Where(t => t.Type == "table"))
            {
                var pk = Query("PRAGMA table_info([" + x.Name + "])").Rows.Cast<DataRow>().Where(col => Convert.ToInt64(col["pk"]) > 0).ToList();
                // A primary key declared in the table is always reported under the index and key
                // name "PrimaryKey" here, whatever it was named, whereas Jet reports the index's
                // own name.
                foreach (var col in pk) result.Rows.Add(null, null, x.Name, "PrimaryKey", col["name"], "PrimaryKey", true, true, Convert.ToInt64(col["pk"]));
                if (schema == OleDbSchemaGuid.Primary_Keys) continue;
                foreach (DataRow ix in Query("PRAGMA index_list([" + x.Name + "])").Rows)
                {
                    if ((string)ix["origin"] == "pk" && pk.Count > 0) continue;
                    bool primary = (string)ix["origin"] == "pk" || Query("SELECT sql FROM sqlite_master WHERE type = 'index' AND name = '" + ((string)ix["name"]).Replace("'", "''") + "'").Rows.Cast<DataRow>().Any(r => Convert.ToString(r[0]).Contains("/*PRIMARY KEY*/"));
                    foreach (DataRow col in Query("PRAGMA index_info([" + (string)ix["name"] + "])").Rows)
                        result.Rows.Add(null, null, x.Name, ix["name"], col["name"], null, primary, Convert.ToInt64(ix["unique"]) != 0, Convert.ToInt64(col["seqno"]) + 1);
                }
            }
            // Of the Indexes restrictions, only the index name in slot 2 and the table name in
            // slot 4 filter rows, and the type in slot 3 is ignored; the deleted rows disappear at
            // AcceptChanges below.
            if (schema == OleDbSchemaGuid.Indexes && R(2) != null)
                foreach (var row in result.Rows.Cast<DataRow>().Where(x => !string.Equals((string)x["INDEX_NAME"], R(2), StringComparison.OrdinalIgnoreCase)).ToList()) row.Delete();
        }
        else if (schema == OleDbSchemaGuid.Procedures)
        {
            // Jet lists the database's saved queries in this rowset, whereas here it gets its
            // columns but never any rows.
            foreach (var n in new[] { "PROCEDURE_CATALOG", "PROCEDURE_SCHEMA", "PROCEDURE_NAME", "PROCEDURE_DEFINITION" }) result.Columns.Add(n, typeof(string));
            result.Columns.Add("PROCEDURE_TYPE", typeof(short));
        }
        else throw new ArgumentException("The schema " + schema + " is not supported by this stand-in.");
        result.AcceptChanges();
        return result;
    }

    static OleDbType OleDbTypeOf(string decl)
    {
        var t = TypeOfDeclared(decl) ?? typeof(string);
        return t == typeof(int) ? OleDbType.Integer : t == typeof(short) ? OleDbType.SmallInt : t == typeof(byte) ? OleDbType.UnsignedTinyInt
            : t == typeof(bool) ? OleDbType.Boolean : t == typeof(decimal) ? OleDbType.Numeric : t == typeof(double) ? OleDbType.Double
            : t == typeof(float) ? OleDbType.Single : t == typeof(DateTime) ? OleDbType.Date : t == typeof(byte[]) ? OleDbType.Binary : OleDbType.WChar;
    }
}
