// Stand-in for SQL Server: runs each statement of a batch on SQLite (Microsoft.Data.Sqlite's connection and
// its SQLitePCL handle) and writes the results as TDS tokens typed by the declared column types.
using System.Globalization;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;
using SQLitePCL;

sealed class Engine : IDisposable
{
    enum Kind { Int, BigInt, Bit, Float, Decimal, DateTime, NVarChar }

    sealed class Column
    {
        public string Name;
        public Kind Kind;
        public byte Scale;
        public bool Max;
    }

    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static readonly Regex IsoDate = new(@"^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}(:\d{2}(\.\d+)?)?)?$");
    readonly SqliteConnection cn;
    int tranCount;
    long tranId;

    public Engine(string path)
    {
        cn = new SqliteConnection("Data Source=" + path + ";Pooling=False");
        cn.Open();
        raw.sqlite3_busy_timeout(cn.Handle, 30000);
        TSql.Register(cn);
    }

    public void Dispose() => cn.Dispose();

    /// <summary>Runs a script (schema or data file) statement by statement; returns the number of failures.</summary>
    public int Script(string text, string file)
    {
        int failed = 0;
        Exec("BEGIN");
        foreach (var st in TSql.Split(text))
        {
            if (Regex.IsMatch(st, @"^\s*(SET|USE|BEGIN\s+TRAN\w*|COMMIT|ROLLBACK)\b", RegexOptions.IgnoreCase)) continue;
            try { Run(TSql.Rewrite(st), null, null, 0xFD); }
            catch (SqlError e) { failed++; Console.Error.WriteLine($"{file}: {e.Message} in: {st.Trim()}"); }
        }
        Exec("COMMIT");
        return failed;
    }

    void Exec(string sql) => Run(sql, null, null, 0xFD);

    /// <summary>Runs a batch; on an error writes it and stops. Returns false on error.</summary>
    public bool Batch(string sql, Dictionary<string, object> prms, TokenWriter w, bool inProc)
    {
        byte done = inProc ? (byte)0xFF : (byte)0xFD;
        bool any = false;
        foreach (var st in TSql.Split(sql))
        {
            any = true;
            Program.Log("sql: " + st.Trim() + (prms == null || prms.Count == 0 ? "" : "  -- " + string.Join(", ", prms.Select(p => p.Key + "=" + p.Value))));
            try
            {
                var words = Regex.Matches(Regex.Replace(st, @"--[^\n]*|/\*.*?\*/", " ", RegexOptions.Singleline), @"[A-Za-z_]+").Select(m => m.Value.ToUpperInvariant()).Take(2).ToArray();
                string first = words.FirstOrDefault() ?? "", second = words.Length > 1 ? words[1] : "";
                // SET and USE are only acknowledged. SET NOCOUNT ON does not stop the row counts
                // sent afterwards, and USE does not switch databases, unlike SQL Server.
                if (first == "SET" || first == "USE") w.Done(done, 0, 0, 0);
                else if (first == "BEGIN" && second.StartsWith("TRAN")) { Begin(w); w.Done(done, 0, 0, 0); }
                else if (first == "COMMIT") { Commit(w); w.Done(done, 0, 0, 0); }
                else if (first == "ROLLBACK") { Rollback(w); w.Done(done, 0, 0, 0); }
                else Run(TSql.Rewrite(st), prms, w, done);
            }
            catch (SqlError e)
            {
                // The batch stops at the first failing statement. SQL Server, by contrast, goes on
                // with the next statement after many statement-level errors.
                Program.Log("error: " + e.Message);
                w.Error(e.Message);
                w.Done(done, 2, 0, 0);
                return false;
            }
        }
        if (!any) w.Done(done, 0, 0, 0);
        return true;
    }

    public void Begin(TokenWriter w)
    {
        if (tranCount++ > 0) return;
        Exec("BEGIN");
        w.EnvChangeBytes(8, BitConverter.GetBytes(++tranId), Array.Empty<byte>());
    }

    public void Commit(TokenWriter w)
    {
        if (tranCount == 0) throw new SqlError("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        if (--tranCount > 0) return;
        Exec("COMMIT");
        w.EnvChangeBytes(9, Array.Empty<byte>(), BitConverter.GetBytes(tranId));
    }

    public void Rollback(TokenWriter w)
    {
        if (tranCount == 0) throw new SqlError("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        tranCount = 0;
        Exec("ROLLBACK");
        w.EnvChangeBytes(10, Array.Empty<byte>(), BitConverter.GetBytes(tranId));
    }

    // SQLite's wording of the common errors becomes SQL Server's.
    string ErrMsg()
    {
        string m = raw.sqlite3_errmsg(cn.Handle).utf8_to_string();
        m = Regex.Replace(m, @"^no such column: (.*)$", "Invalid column name '$1'.");
        return Regex.Replace(m, @"^no such table: (.*)$", "Invalid object name '$1'.");
    }

    void Run(string sql, Dictionary<string, object> prms, TokenWriter w, byte done)
    {
        string rest = sql;
        while (!string.IsNullOrWhiteSpace(rest))
        {
            if (raw.sqlite3_prepare_v2(cn.Handle, rest, out sqlite3_stmt stmt, out string tail) != raw.SQLITE_OK)
                throw new SqlError(ErrMsg());
            rest = tail;
            if (stmt == null || stmt.IsInvalid) continue;
            using (stmt)
            {
                for (int i = 1; i <= raw.sqlite3_bind_parameter_count(stmt); i++)
                {
                    string name = raw.sqlite3_bind_parameter_name(stmt, i).utf8_to_string();
                    if (prms == null || !prms.TryGetValue(name, out var v))
                        throw new SqlError($"Must declare the scalar variable \"{name}\".");
                    switch (v)
                    {
                        case null: raw.sqlite3_bind_null(stmt, i); break;
                        case long l: raw.sqlite3_bind_int64(stmt, i, l); break;
                        case double d: raw.sqlite3_bind_double(stmt, i, d); break;
                        case float f: raw.sqlite3_bind_double(stmt, i, f); break;
                        case DateTime t: raw.sqlite3_bind_text(stmt, i, TSql.Iso(t)); break;
                        case byte[] b: raw.sqlite3_bind_blob(stmt, i, b); break;
                        default: raw.sqlite3_bind_text(stmt, i, v.ToString()); break;
                    }
                }
                int ncol = raw.sqlite3_column_count(stmt);
                var rows = new List<object[]>();
                int rc;
                while ((rc = raw.sqlite3_step(stmt)) == raw.SQLITE_ROW)
                {
                    var row = new object[ncol];
                    for (int i = 0; i < ncol; i++)
                        row[i] = raw.sqlite3_column_type(stmt, i) switch
                        {
                            raw.SQLITE_INTEGER => raw.sqlite3_column_int64(stmt, i),
                            raw.SQLITE_FLOAT => raw.sqlite3_column_double(stmt, i),
                            raw.SQLITE_TEXT => raw.sqlite3_column_text(stmt, i).utf8_to_string(),
                            raw.SQLITE_BLOB => System.Convert.ToHexString(raw.sqlite3_column_blob(stmt, i)),
                            _ => null,
                        };
                    rows.Add(row);
                }
                if (rc != raw.SQLITE_DONE) throw new SqlError(ErrMsg());
                if (w == null) continue;
                if (ncol > 0)
                {
                    var cols = new Column[ncol];
                    for (int i = 0; i < ncol; i++)
                        cols[i] = Describe(raw.sqlite3_column_name(stmt, i).utf8_to_string(),
                                           raw.sqlite3_column_decltype(stmt, i).utf8_to_string(), rows, i);
                    WriteRows(w, cols, rows);
                    w.Done(done, 0x10, 0xC1, rows.Count);
                }
                else if (Regex.IsMatch(raw.sqlite3_sql(stmt).utf8_to_string(), @"^\s*(INSERT|UPDATE|DELETE)\b", RegexOptions.IgnoreCase))
                    w.Done(done, 0x10, 0xC5, raw.sqlite3_changes(cn.Handle));
                else
                    w.Done(done, 0, 0, 0);
            }
        }
    }

    /// <summary>
    /// Column types come from SQLite's declared type, or for expressions from the returned values,
    /// so an expression column with no rows is sent as nvarchar. SQL Server derives the type from
    /// the expression. An alias holding a space or an operator character, such as a bracketed
    /// [Valor Total], is also sent with no name here.
    /// </summary>
    static Column Describe(string name, string decl, List<object[]> rows, int i)
    {
        // Expressions without an alias have no name in SQL Server.
        if (name.IndexOfAny("()'+-*/,|=<> ".ToCharArray()) >= 0 || char.IsDigit(name.FirstOrDefault())) name = "";
        var c = new Column { Name = name, Kind = Kind.NVarChar };
        var values = rows.Select(r => r[i]).Where(v => v != null).ToList();
        if (decl != null)
        {
            var m = Regex.Match(decl.ToUpperInvariant(), @"^\s*(\w+)\s*(?:\(\s*(\d+)?\s*(?:,\s*(\d+))?)?");
            string type = m.Groups[1].Value;
            c.Kind = type switch
            {
                "INT" or "INTEGER" or "SMALLINT" or "TINYINT" => Kind.Int,
                "BIGINT" => Kind.BigInt,
                "BIT" => Kind.Bit,
                "DECIMAL" or "NUMERIC" or "MONEY" or "SMALLMONEY" => Kind.Decimal,
                "FLOAT" or "REAL" or "DOUBLE" => Kind.Float,
                "DATETIME" or "DATE" or "SMALLDATETIME" or "DATETIME2" => Kind.DateTime,
                _ => Kind.NVarChar,
            };
            c.Scale = type.EndsWith("MONEY") ? (byte)4 : m.Groups[3].Success ? byte.Parse(m.Groups[3].Value) : (byte)0;
            if (c.Kind == Kind.Int && values.Any(v => v is long l && (l > int.MaxValue || l < int.MinValue))) c.Kind = Kind.BigInt;
            if (c.Kind != Kind.NVarChar && !values.All(v => Convert(c, v, out _))) c.Kind = Kind.NVarChar;
        }
        else if (values.Count > 0 && values.All(v => v is long))
            c.Kind = values.All(v => (long)v is >= int.MinValue and <= int.MaxValue) ? Kind.Int : Kind.BigInt;
        else if (values.Count > 0 && values.All(v => v is long or double))
            c.Kind = Kind.Float;
        else if (values.Count > 0 && values.All(v => v is string s && IsoDate.IsMatch(s)))
            c.Kind = Kind.DateTime;
        c.Max = c.Kind == Kind.NVarChar && values.Any(v => Text(v).Length > 4000);
        return c;
    }

    static string Text(object v) => v switch
    {
        double d => d.ToString("R", Inv),
        IFormattable f => f.ToString(null, Inv),
        _ => v.ToString(),
    };

    /// <summary>Converts a stored value to the column's kind (long, double, decimal, bool, DateTime or string).</summary>
    static bool Convert(Column c, object v, out object r)
    {
        r = null;
        switch (c.Kind)
        {
            case Kind.Int:
            case Kind.BigInt:
            case Kind.Bit:
                if (v is long) r = v;
                else if (v is double d && d == Math.Floor(d)) r = (long)d;
                else if (v is string s && long.TryParse(s.Trim(), NumberStyles.Integer, Inv, out var l)) r = l;
                return r != null;
            case Kind.Float:
                if (v is long or double) r = System.Convert.ToDouble(v);
                else if (v is string s && double.TryParse(s, NumberStyles.Float, Inv, out var d)) r = d;
                return r != null;
            case Kind.Decimal:
                try
                {
                    if (v is long or double) r = Math.Round(System.Convert.ToDecimal(v), c.Scale);
                    else if (v is string s && decimal.TryParse(s, NumberStyles.Float, Inv, out var m)) r = Math.Round(m, c.Scale);
                }
                catch (OverflowException) { }
                return r != null;
            case Kind.DateTime:
                if (TSql.TryDate(v, out var t)) r = t;
                return r != null;
            default:
                r = Text(v);
                return true;
        }
    }

    static void WriteRows(TokenWriter w, Column[] cols, List<object[]> rows)
    {
        w.Byte(0x81);
        w.U16(cols.Length);
        foreach (var c in cols)
        {
            // Every column is announced as nullable with user type 0, whatever the table declares.
            // SQL Server reports each column's own nullability.
            w.I32(0);
            w.U16(1); // nullable
            // SMALLINT and TINYINT columns go out as 4-byte INTN here, and REAL as 8-byte FLTN.
            // SQL Server sends them as 2-, 1- and 4-byte values.
            switch (c.Kind)
            {
                case Kind.Int: w.Byte(0x26); w.Byte(4); break;
                case Kind.BigInt: w.Byte(0x26); w.Byte(8); break;
                case Kind.Bit: w.Byte(0x68); w.Byte(1); break;
                case Kind.Float: w.Byte(0x6D); w.Byte(8); break;
                // DECIMAL, NUMERIC and MONEY are always announced with precision 38, and MONEY
                // goes out as decimal with scale 4 rather than as the money type, unlike SQL
                // Server.
                case Kind.Decimal: w.Byte(0x6A); w.Byte(17); w.Byte(38); w.Byte(c.Scale); break;
                // DATE and DATETIME2 columns are sent as 8-byte DATETIME, so they lose the DATE
                // type and any precision finer than 1/300 second.
                case Kind.DateTime: w.Byte(0x6F); w.Byte(8); break;
                // Every character column, VARCHAR included, is sent as NVARCHAR with one fixed
                // collation. It becomes NVARCHAR(MAX) only when a returned value exceeds 4000
                // characters, not because of its declaration.
                default: w.Byte(0xE7); w.U16(c.Max ? 0xFFFF : 8000); w.Bytes(new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 }); break;
            }
            w.BVarChar(c.Name);
        }
        foreach (var row in rows)
        {
            w.Byte(0xD1);
            for (int i = 0; i < cols.Length; i++)
            {
                var c = cols[i];
                object v = null;
                if (row[i] != null) Convert(c, row[i], out v);
                switch (c.Kind)
                {
                    case Kind.Int: if (v == null) w.Byte(0); else { w.Byte(4); w.I32((int)(long)v); } break;
                    case Kind.BigInt: if (v == null) w.Byte(0); else { w.Byte(8); w.I64((long)v); } break;
                    case Kind.Bit: if (v == null) w.Byte(0); else { w.Byte(1); w.Byte((long)v != 0 ? (byte)1 : (byte)0); } break;
                    case Kind.Float: if (v == null) w.Byte(0); else { w.Byte(8); w.I64(BitConverter.DoubleToInt64Bits((double)v)); } break;
                    case Kind.Decimal:
                        if (v == null) { w.Byte(0); break; }
                        {
                            var m = (decimal)v;
                            var mag = BigInteger.Abs(new BigInteger(m * (decimal)Math.Pow(10, c.Scale)));
                            var bytes = new byte[16];
                            mag.TryWriteBytes(bytes, out _, isUnsigned: true);
                            w.Byte(17);
                            w.Byte(m < 0 ? (byte)0 : (byte)1);
                            w.Bytes(bytes);
                        }
                        break;
                    case Kind.DateTime:
                        if (v == null) { w.Byte(0); break; }
                        {
                            var t = (DateTime)v;
                            int days = (int)(t.Date - new DateTime(1900, 1, 1)).TotalDays;
                            long ticks = (long)Math.Round(t.TimeOfDay.TotalMilliseconds * 0.3);
                            w.Byte(8);
                            w.I32(days);
                            w.I32((int)Math.Min(ticks, 25919999));
                        }
                        break;
                    default:
                        if (v == null)
                        {
                            if (c.Max) w.I64(-1); else w.U16(0xFFFF);
                            break;
                        }
                        var s = Encoding.Unicode.GetBytes((string)v);
                        if (c.Max)
                        {
                            w.I64(s.Length);
                            if (s.Length > 0) { w.I32(s.Length); w.Bytes(s); }
                            w.I32(0);
                        }
                        else { w.U16(s.Length); w.Bytes(s); }
                        break;
                }
            }
        }
    }
}
