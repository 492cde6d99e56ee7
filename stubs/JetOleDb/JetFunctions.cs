// The Jet/VBA functions of the parts' SQL, as SQLite functions (JetSql.Rewrite renames NAME( to J<NAME>( ).
// Dates come in and go out as ISO text; numbers and dates are formatted with the current culture, as Jet does.
using System;
using System.Globalization;
using System.Text;
using Mono.Data.Sqlite;

abstract class JetFunction : SqliteFunction
{
    protected static bool Null(object v) => v == null || v is DBNull;
    protected static string Str(object v) => Null(v) ? null : Convert.ToString(v, CultureInfo.CurrentCulture);
    protected static long Long(object v) => v is string s ? Convert.ToInt64(Math.Round(double.Parse(s, CultureInfo.CurrentCulture), MidpointRounding.ToEven)) : Convert.ToInt64(Math.Round(Convert.ToDouble(v), MidpointRounding.ToEven));
    protected static double Dbl(object v) => v is string s ? double.Parse(s, CultureInfo.CurrentCulture) : Convert.ToDouble(v);
    protected static bool Bool(object v) => !Null(v) && (v is string s ? s.Equals("True", StringComparison.OrdinalIgnoreCase) || (double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out var d) && d != 0) : Convert.ToDouble(v) != 0);
    protected static DateTime Date(object v) => JetSql.ToDate(v);
    protected static string Iso(DateTime d) => JetSql.ToIso(d);
    protected static bool AnyNull(object[] a) { foreach (var v in a) if (Null(v)) return true; return false; }
}

[SqliteFunction(Name = "JINSTR", Arguments = -1, FuncType = FunctionType.Scalar)]
class JInStr : JetFunction
{
    public override object Invoke(object[] a)
    {
        bool withStart = a.Length > 2;
        // A start beyond the length of s1 makes IndexOf throw, where Jet's InStr gives 0; a null
        // start also throws here, where Jet gives Null.
        int start = withStart ? (int)Long(a[0]) : 1;
        object s1 = withStart ? a[1] : a[0], s2 = withStart ? a[2] : a[1];
        if (Null(s1) || Null(s2)) return DBNull.Value;
        return (long)(CultureInfo.CurrentCulture.CompareInfo.IndexOf(Str(s1), Str(s2), start - 1, CompareOptions.IgnoreCase) + 1);
    }
}

[SqliteFunction(Name = "JSWITCH", Arguments = -1, FuncType = FunctionType.Scalar)]
class JSwitch : JetFunction
{
    public override object Invoke(object[] a)
    {
        for (int i = 0; i + 1 < a.Length; i += 2) if (Bool(a[i])) return a[i + 1];
        return DBNull.Value;
    }
}

/// <summary>
/// Gives 1 for a null value, where Jet's IsNull gives True, which Jet stores as -1.
/// </summary>
[SqliteFunction(Name = "JISNULL", Arguments = 1, FuncType = FunctionType.Scalar)]
class JIsNull : JetFunction { public override object Invoke(object[] a) => Null(a[0]) ? 1L : 0L; }

[SqliteFunction(Name = "JCSTR", Arguments = 1, FuncType = FunctionType.Scalar)]
class JCStr : JetFunction { public override object Invoke(object[] a) => Null(a[0]) ? (object)DBNull.Value : Str(a[0]); }

[SqliteFunction(Name = "JDATEVALUE", Arguments = 1, FuncType = FunctionType.Scalar)]
class JDateValue : JetFunction { public override object Invoke(object[] a) => Null(a[0]) ? (object)DBNull.Value : Iso(Date(a[0]).Date); }

[SqliteFunction(Name = "JDATEADD", Arguments = 3, FuncType = FunctionType.Scalar)]
class JDateAdd : JetFunction
{
    public override object Invoke(object[] a)
    {
        if (AnyNull(a)) return DBNull.Value;
        var d = Date(a[2]);
        int n = (int)Long(a[1]);
        switch (Str(a[0]).ToLowerInvariant())
        {
            case "yyyy": return Iso(d.AddYears(n));
            case "q": return Iso(d.AddMonths(3 * n));
            case "m": return Iso(d.AddMonths(n));
            case "ww": return Iso(d.AddDays(7 * n));
            case "h": return Iso(d.AddHours(n));
            case "n": return Iso(d.AddMinutes(n));
            case "s": return Iso(d.AddSeconds(n));
            // An interval that is none of these adds days, where Jet's DateAdd raises an
            // invalid-argument error.
            default: return Iso(d.AddDays(n)); // d, y, w
        }
    }
}

// Format(value, fmt): numbers with # 0 , . patterns, dates with d m y h n s patterns and the named formats.
[SqliteFunction(Name = "JFORMAT", Arguments = -1, FuncType = FunctionType.Scalar)]
class JFormat : JetFunction
{
    public override object Invoke(object[] a)
    {
        if (Null(a[0])) return DBNull.Value;
        string f = a.Length > 1 ? Str(a[1]) ?? "" : "";
        var ci = CultureInfo.CurrentCulture;
        object v = a[0];
        bool isDate = v is string s0 && !double.TryParse(s0, NumberStyles.Float, CultureInfo.InvariantCulture, out _);
        switch (f.ToLowerInvariant())
        {
            case "": return isDate ? Str(v) : Dbl(v).ToString(ci);
            case "general date": return Date(v).ToString(Date(v).TimeOfDay == TimeSpan.Zero ? "d" : "G", ci);
            case "short date": return Date(v).ToString("d", ci);
            case "long date": return Date(v).ToString("D", ci);
            case "short time": return Date(v).ToString("HH:mm", ci);
            case "long time": return Date(v).ToString("T", ci);
            case "general number": return Dbl(v).ToString(ci);
            case "fixed": return Dbl(v).ToString("0.00", ci);
            case "standard": return Dbl(v).ToString("#,##0.00", ci);
            case "percent": return (Dbl(v) * 100).ToString("0.00", ci) + "%";
            case "currency": return Dbl(v).ToString("C", ci);
        }
        if (f.IndexOfAny(new[] { '#', '0' }) >= 0) return Dbl(v).ToString(f, ci);
        return FormatDate(Date(v), f, ci);
    }

    static string FormatDate(DateTime d, string f, CultureInfo ci)
    {
        var sb = new StringBuilder();
        bool afterHour = false;
        for (int i = 0; i < f.Length;)
        {
            char c = char.ToLowerInvariant(f[i]);
            int n = 1;
            while (i + n < f.Length && char.ToLowerInvariant(f[i + n]) == c) n++;
            string net = null;
            switch (c)
            {
                case 'd': net = n == 1 ? "%d" : n == 2 ? "dd" : n == 3 ? "ddd" : "dddd"; break;
                case 'y': net = n <= 2 ? "yy" : "yyyy"; break;
                case 'h': net = n == 1 ? "%H" : "HH"; break;
                case 'n': net = n == 1 ? "%m" : "mm"; break;
                case 's': net = n == 1 ? "%s" : "ss"; break;
                case 'm': net = afterHour && n <= 2 ? (n == 1 ? "%m" : "mm") : n == 1 ? "%M" : n == 2 ? "MM" : n == 3 ? "MMM" : "MMMM"; break;
            }
            if (net != null) { sb.Append(d.ToString(net, ci)); afterHour = c == 'h'; }
            else if (c == '/') sb.Append(ci.DateTimeFormat.DateSeparator);
            else if (c == ':') sb.Append(ci.DateTimeFormat.TimeSeparator);
            else if (c == '\\' && i + 1 < f.Length) { sb.Append(f[i + 1]); n = 2; }
            else sb.Append(f, i, n);
            i += n;
        }
        return sb.ToString();
    }
}
