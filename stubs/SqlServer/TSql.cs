// Stand-in for SQL Server: rewrites the T-SQL that the project uses into SQLite SQL, and registers the
// T-SQL functions SQLite lacks (CONVERT/CAST, DAY/MONTH/YEAR, GETDATE, DATEADD/DATEDIFF/DATEPART, LEN, ...).
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

static class TSql
{
    sealed class Tok
    {
        public char K; // w space/comment, s string, i identifier, n number, p @param, o operator, ( ) , ;
        public string T;
        public Tok(char k, string t) { K = k; T = t; }
    }

    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly string[] DateFormats =
    {
        "yyyy-MM-dd", "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
        "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "M/d/yyyy", "M/d/yyyy H:mm", "M/d/yyyy H:mm:ss", "M/d/yyyy H:mm:ss.FFF", "yyyyMMdd",
    };
    static readonly HashSet<string> CharTypes = new() { "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT" };

    static List<Tok> Tokenize(string s)
    {
        var r = new List<Tok>();
        int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            int st = i;
            if (char.IsWhiteSpace(c)) { while (i < n && char.IsWhiteSpace(s[i])) i++; r.Add(new('w', s[st..i])); }
            else if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; r.Add(new('w', s[st..i])); }
            else if (c == '/' && i + 1 < n && s[i + 1] == '*') { int e = s.IndexOf("*/", i + 2); i = e < 0 ? n : e + 2; r.Add(new('w', s[st..i])); }
            else if (c == '\'' || ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\''))
            {
                if (c != '\'') st = ++i;
                for (i++; i < n; i++)
                    if (s[i] == '\'') { if (i + 1 < n && s[i + 1] == '\'') i++; else { i++; break; } }
                r.Add(new('s', s[st..i]));
            }
            else if (c == '[')
            {
                int e = s.IndexOf(']', i);
                i = e < 0 ? n : e + 1;
                r.Add(new('i', "\"" + s[(st + 1)..Math.Max(st + 1, i - 1)].Replace("\"", "\"\"") + "\""));
            }
            else if (c == '"') { int e = s.IndexOf('"', i + 1); i = e < 0 ? n : e + 1; r.Add(new('i', s[st..i])); }
            else if (char.IsLetter(c) || c == '_' || c == '#')
            {
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] is '_' or '#' or '$')) i++;
                r.Add(new('i', s[st..i]));
            }
            else if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                if (i < n && (s[i] == 'e' || s[i] == 'E')) { i++; if (i < n && s[i] is '+' or '-') i++; while (i < n && char.IsDigit(s[i])) i++; }
                r.Add(new('n', s[st..i]));
            }
            else if (c == '@') { i++; while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] is '_' or '@' or '#' or '$')) i++; r.Add(new('p', s[st..i])); }
            else { i++; r.Add(new(c is '(' or ')' or ',' or ';' ? c : 'o', s[st..i])); }
        }
        return r;
    }

    /// <summary>Splits a batch or script into statements at ';' and at GO lines.</summary>
    public static List<string> Split(string text)
    {
        var t = Tokenize(text);
        var r = new List<string>();
        var cur = new StringBuilder();
        bool any = false;
        void Cut() { if (any) r.Add(cur.ToString()); cur.Clear(); any = false; }
        for (int i = 0; i < t.Count; i++)
        {
            bool go = t[i].K == 'i' && t[i].T.Equals("GO", StringComparison.OrdinalIgnoreCase)
                && (i == 0 || t[i - 1].T.Contains('\n')) && (i + 1 == t.Count || t[i + 1].T.Contains('\n'));
            if (t[i].K == ';' || go) { Cut(); continue; }
            cur.Append(t[i].T);
            any |= t[i].K != 'w';
        }
        Cut();
        return r;
    }

    /// <summary>Rewrites one T-SQL statement into SQLite's dialect.</summary>
    public static string Rewrite(string sql)
    {
        var t = Tokenize(sql);
        int Next(int i) { i++; while (i < t.Count && t[i].K == 'w') i++; return i; }
        int Prev(int i) { i--; while (i >= 0 && t[i].K == 'w') i--; return i; }
        char K(int i) => i >= 0 && i < t.Count ? t[i].K : '\0';
        string U(int i) => i >= 0 && i < t.Count ? t[i].T.ToUpperInvariant() : "";
        int Match(int open)
        {
            int d = 0;
            for (int j = open; j < t.Count; j++)
            {
                if (t[j].K == '(') d++;
                else if (t[j].K == ')' && --d == 0) return j;
            }
            return t.Count - 1;
        }
        int Depth0(int from, int to, Func<int, bool> stop)
        {
            int d = 0;
            for (int j = from; j < to; j++)
            {
                if (t[j].K == '(') d++;
                else if (t[j].K == ')') d--;
                else if (d == 0 && stop(j)) return j;
            }
            return -1;
        }
        string Join(int from, int to) => string.Concat(t.Skip(from).Take(to - from).Where(x => x.K != 'w').Select(x => x.T));
        bool createTable = U(Next(-1)) == "CREATE" && U(Next(Next(-1))) == "TABLE";

        for (int i = 0; i < t.Count; i++)
        {
            var k = t[i];
            if (k.K == 's') { k.T = DateLiteral(k.T); continue; }
            // Only a + next to a string literal becomes concatenation. Two character columns
            // joined by + are added as numbers by SQLite, where SQL Server concatenates them.
            if (k.K == 'o' && k.T == "+" && (K(Prev(i)) == 's' || K(Next(i)) == 's')) { k.T = "||"; continue; }
            if (k.K != 'i') continue;
            string u = k.T.ToUpperInvariant();
            int n = Next(i);
            if (u == "DBO" && n < t.Count && t[n].T == ".") { t.RemoveRange(i, n - i + 1); i--; continue; }
            if (u == "NOLOCK" && K(Prev(i)) == '(' && K(n) == ')')
            {
                int from = Prev(i);
                if (U(Prev(from)) == "WITH") from = Prev(from);
                t.RemoveRange(from, n - from + 1);
                i = from - 1;
                continue;
            }
            // Declared lengths stay in the table definition, but SQLite does not enforce them. A
            // too-long value is therefore stored whole, where SQL Server rejects it as truncated.
            if (createTable && CharTypes.Contains(u) && K(Prev(i)) == 'i')
            {
                int end = i;
                if (K(n) == '(')
                {
                    end = Match(n);
                    if (Join(n, end + 1).Equals("(MAX)", StringComparison.OrdinalIgnoreCase)) { t.RemoveRange(n, end - n + 1); end = i; }
                }
                t.Insert(end + 1, new('w', " COLLATE TSQL"));
                continue;
            }
            if (K(n) != '(') continue;
            if (u == "IN" && K(Next(n)) == ')') throw new SqlError("Incorrect syntax near ')'.");
            switch (u)
            {
                case "ISNULL": k.T = "IFNULL"; break;
                case "LEFT":
                case "RIGHT": k.T = "TSQL_" + u; break;
                case "DATEADD":
                case "DATEDIFF":
                case "DATEPART":
                    {
                        int a = Next(n);
                        if (K(a) == 'i') t[a] = new('s', "'" + t[a].T + "'");
                        break;
                    }
                case "CONVERT":
                    {
                        int close = Match(n), comma = Depth0(n + 1, close, j => t[j].K == ',');
                        if (comma < 0) break;
                        string type = Join(n + 1, comma);
                        t.RemoveRange(n + 1, comma - n - 1);
                        t.Insert(n + 1, new('s', "'" + type + "'"));
                        k.T = "TSQL_CONVERT";
                        break;
                    }
                case "CAST":
                    {
                        int close = Match(n), a = Depth0(n + 1, close, j => U(j) == "AS");
                        if (a < 0) break;
                        string type = Join(a + 1, close);
                        var expr = t.GetRange(n + 1, a - n - 1);
                        t.RemoveRange(n + 1, close - n - 1);
                        t.InsertRange(n + 1, new[] { new Tok('s', "'" + type + "'"), new Tok(',', ",") }.Concat(expr));
                        k.T = "TSQL_CONVERT";
                        break;
                    }
            }
        }

        // SELECT [DISTINCT] TOP n ... becomes SELECT [DISTINCT] ... LIMIT n, at the end of its own query level.
        for (int i = 0; i < t.Count; i++)
        {
            if (U(i) != "TOP" || U(Prev(i)) is not ("SELECT" or "DISTINCT" or "ALL")) continue;
            int n = Next(i), last = n;
            if (K(n) == '(') { n = Next(n); last = Next(n); }
            if (K(n) != 'n') continue;
            string count = t[n].T;
            t.RemoveRange(i, last - i + 1);
            int end = Depth0(i, t.Count, j => t[j].K == ';');
            if (end < 0)
            {
                int d = 0;
                for (end = i; end < t.Count; end++)
                {
                    if (t[end].K == '(') d++;
                    else if (t[end].K == ')' && d-- == 0) break;
                }
            }
            t.Insert(end, new('w', " LIMIT " + count + " "));
        }
        return string.Concat(t.Select(x => x.T));
    }

    /// <summary>'MM/dd/yyyy [time]' and ISO date-time literals become the stored form: 'yyyy-MM-dd[ HH:mm:ss]'.</summary>
    static string DateLiteral(string lit)
    {
        string v = lit[1..^1];
        // Only literals with a '/' or an ISO date followed by a time are rewritten. A bare
        // 'yyyyMMdd' literal stays as it is and compares as text against the stored 'yyyy-MM-dd'
        // form, whereas SQL Server reads it as a date.
        if ((v.Contains('/') || Regex.IsMatch(v, @"^\d{4}-\d{2}-\d{2}[ T]")) && TryDate(v, out var d)) return "'" + Iso(d) + "'";
        return lit;
    }

    public static string Iso(DateTime d) =>
        d.TimeOfDay == TimeSpan.Zero ? d.ToString("yyyy-MM-dd", Inv)
        : d.ToString(d.Millisecond == 0 ? "yyyy-MM-dd HH:mm:ss" : "yyyy-MM-dd HH:mm:ss.fff", Inv);

    public static bool TryDate(object v, out DateTime d)
    {
        d = default;
        if (v is DateTime t) { d = t; return true; }
        return v is string s && DateTime.TryParseExact(s.Trim(), DateFormats, Inv, DateTimeStyles.None, out d);
    }

    static DateTime Date(object v) =>
        TryDate(v, out var d) ? d : throw new SqlError("Conversion failed when converting date and/or time from character string.");

    static object Arg(object[] a, int i) => i < a.Length && a[i] is not DBNull ? a[i] : null;

    public static void Register(SqliteConnection cn)
    {
        cn.CreateCollation("TSQL", (a, b) => string.Compare(a.TrimEnd(), b.TrimEnd(), StringComparison.OrdinalIgnoreCase));
        void F(string name, Func<object[], object> f) => cn.CreateFunction(name, (object[] a) => a.Take(2).Any(x => x is null or DBNull) ? null : f(a));
        F("GETDATE", a => Iso(DateTime.Now));
        F("DAY", a => (long)Date(a[0]).Day);
        F("MONTH", a => (long)Date(a[0]).Month);
        F("YEAR", a => (long)Date(a[0]).Year);
        F("LEN", a => (long)Text(a[0]).TrimEnd().Length);
        F("CHARINDEX", a => (long)(Text(a[1]).IndexOf(Text(a[0]), Math.Max(0, (int)(Arg(a, 2) is long l ? l - 1 : 0)), StringComparison.OrdinalIgnoreCase) + 1));
        F("TSQL_LEFT", a => { var s = Text(a[0]); return s[..Math.Min(s.Length, (int)(long)a[1])]; });
        F("TSQL_RIGHT", a => { var s = Text(a[0]); return s[Math.Max(0, s.Length - (int)(long)a[1])..]; });
        F("REPLICATE", a => string.Concat(Enumerable.Repeat(Text(a[0]), (int)(long)a[1])));
        F("TSQL_CONVERT", a => Convert(Text(a[0]), Arg(a, 1), Arg(a, 2)));
        F("DATEADD", a =>
        {
            if (Arg(a, 2) == null) return null;
            var d = Date(a[2]);
            int n = (int)System.Convert.ToDouble(a[1], Inv);
            // Millisecond and any other unlisted unit add days here, unlike SQL Server.
            return Iso(Part(Text(a[0])) switch
            {
                "y" => d.AddYears(n), "q" => d.AddMonths(3 * n), "m" => d.AddMonths(n), "w" => d.AddDays(7 * n),
                "h" => d.AddHours(n), "mi" => d.AddMinutes(n), "s" => d.AddSeconds(n), _ => d.AddDays(n),
            });
        });
        F("DATEDIFF", a =>
        {
            if (Arg(a, 2) == null) return null;
            DateTime x = Date(a[1]), y = Date(a[2]);
            // Hours, minutes and seconds count whole elapsed units, and week or any other unit
            // counts days. SQL Server counts unit boundaries crossed, so 10:59 to 11:00 gives 1
            // hour there and 0 here.
            return Part(Text(a[0])) switch
            {
                "y" => (long)(y.Year - x.Year), "m" => (long)((y.Year - x.Year) * 12 + y.Month - x.Month),
                "h" => (long)Math.Floor((y - x).TotalHours), "mi" => (long)Math.Floor((y - x).TotalMinutes),
                "s" => (long)Math.Floor((y - x).TotalSeconds), _ => (long)(y.Date - x.Date).TotalDays,
            };
        });
        F("DATEPART", a =>
        {
            var d = Date(a[1]);
            // A week or millisecond part falls through to the day of the month, unlike SQL Server.
            return (long)(Part(Text(a[0])) switch
            {
                "y" => d.Year, "q" => (d.Month + 2) / 3, "m" => d.Month, "dw" => (int)d.DayOfWeek + 1, "dy" => d.DayOfYear,
                "h" => d.Hour, "mi" => d.Minute, "s" => d.Second, _ => d.Day,
            });
        });
    }

    static string Text(object v) => v switch
    {
        null or DBNull => "",
        double d => d.ToString("R", Inv),
        IFormattable f => f.ToString(null, Inv),
        _ => v.ToString(),
    };

    static string Part(string p) => p.ToLowerInvariant() switch
    {
        "yy" or "yyyy" or "year" => "y",
        "qq" or "q" or "quarter" => "q",
        "mm" or "m" or "month" => "m",
        "wk" or "ww" or "week" => "w",
        "dw" or "weekday" => "dw",
        "dy" or "y" or "dayofyear" => "dy",
        "hh" or "hour" => "h",
        "mi" or "n" or "minute" => "mi",
        "ss" or "s" or "second" => "s",
        _ => "d",
    };

    /// <summary>CONVERT(type, value[, style]) and CAST(value AS type).</summary>
    static object Convert(string type, object v, object style)
    {
        if (v == null) return null;
        var m = Regex.Match(type.ToUpperInvariant(), @"^(\w+)(?:\((\d+)(?:,(\d+))?\))?");
        string name = m.Groups[1].Value;
        switch (name)
        {
            case "DATETIME":
            case "SMALLDATETIME":
            case "DATETIME2":
                return Iso(Date(v));
            case "DATE":
                return Iso(Date(v).Date);
            case "INT":
            case "BIGINT":
            case "SMALLINT":
            case "TINYINT":
            case "BIT":
                if (v is long) return v;
                if (v is double d) return (long)Math.Truncate(d);
                // A string such as '1.0' converts to 1 here, whereas SQL Server refuses a varchar
                // with a decimal point when converting to an integer type.
                if (double.TryParse(Text(v).Trim(), NumberStyles.Float, Inv, out d) && (d == Math.Floor(d) || !Text(v).Contains('.'))) return (long)d;
                throw new SqlError($"Conversion failed when converting the varchar value '{v}' to data type {name.ToLowerInvariant()}.");
            case "DECIMAL":
            case "NUMERIC":
            case "MONEY":
            case "FLOAT":
            case "REAL":
                if (!double.TryParse(Text(v).Trim(), NumberStyles.Float, Inv, out var x))
                    throw new SqlError($"Error converting data type varchar to {name.ToLowerInvariant()}.");
                // DECIMAL and MONEY results are doubles here, and a DECIMAL without a scale is not
                // rounded. SQL Server defaults the scale to 0 and gives 2 for CAST('1.5' AS
                // DECIMAL).
                return m.Groups[3].Success ? Math.Round(x, int.Parse(m.Groups[3].Value)) : x;
            case "CHAR":
            case "VARCHAR":
            case "NCHAR":
            case "NVARCHAR":
                {
                    string s = Text(v);
                    // A style is applied only to a text value that starts with an ISO date.
                    // Without one of the listed styles, the stored 'yyyy-MM-dd ...' text is
                    // returned, while SQL Server's default style for datetime gives the 'mon dd
                    // yyyy hh:miAM' form.
                    if (TryDate(v, out var dt) && v is string ds && Regex.IsMatch(ds, @"^\d{4}-\d{2}-\d{2}"))
                        s = (style is long st ? st : 0) switch
                        {
                            101 => dt.ToString("MM/dd/yyyy", Inv), 103 => dt.ToString("dd/MM/yyyy", Inv),
                            104 => dt.ToString("dd.MM.yyyy", Inv), 112 => dt.ToString("yyyyMMdd", Inv),
                            108 => dt.ToString("HH:mm:ss", Inv), 23 => dt.ToString("yyyy-MM-dd", Inv),
                            120 => dt.ToString("yyyy-MM-dd HH:mm:ss", Inv), _ => s,
                        };
                    int len = m.Groups[2].Success ? int.Parse(m.Groups[2].Value) : 30;
                    return s.Length > len ? s[..len] : s;
                }
            default:
                return v;
        }
    }
}
