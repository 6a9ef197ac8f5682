// SQL Server stand-in (stubs/SqlServer): the light T-SQL to PostgreSQL translation. Only what the program's
// SQL uses: [bracketed] names, TOP n, INSERT without INTO, TRUNCATE (resets identities as on SQL Server),
// EXEC proc args, @name parameters. String +, getdate() and bit/int comparison are SQL helpers in the
// database (001_DraleLia/db/00_helpers.sql); dbo. names resolve through the schema dbo.
using System.Text.RegularExpressions;
using Npgsql;

static class Dialect
{
    const RegexOptions I = RegexOptions.IgnoreCase | RegexOptions.Compiled;
    public static readonly Regex SetOption = new(@"\bSET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)\s*;?", I);
    public static readonly Regex Use = new(@"^\s*use\s+[\w\[\]]+\s*;?\s*$", I);
    static readonly Regex Literal = new(@"'(?:[^']|'')*'", RegexOptions.Compiled);
    static readonly Regex Bracket = new(@"\[([^\]]+)\]", RegexOptions.Compiled);
    static readonly Regex Insert = new(@"\binsert\s+(?!into\b)", I);
    static readonly Regex Truncate = new(@"\btruncate\s+table\s+([\w.""]+)", I);
    static readonly Regex Top = new(@"\bselect(\s+distinct)?\s+top\s*\(?\s*(\d+)\s*\)?(\s+percent)?", I);
    static readonly Regex Exec = new(@"^\s*exec(?:ute)?\s+([\w.""]+)(.*)$", I | RegexOptions.Singleline);
    static readonly Regex Param = new(@"(?<![@\w$])@(\w+)", RegexOptions.Compiled);
    static readonly Regex Word = new(@"[^\W\d]\w*", RegexOptions.Compiled);

    public record Result(string Sql, List<int> Order, bool NoRows);

    /// <summary>T-SQL text to PostgreSQL; Order lists, for each $n, the index of the named parameter.</summary>
    public static Result Translate(NpgsqlConnection db, string tsql, List<string> paramNames)
    {
        var literals = new List<string>();
        string sql = Literal.Replace(tsql, m => { literals.Add(m.Value); return "\u0001" + (literals.Count - 1) + "\u0002"; });
        sql = Bracket.Replace(sql, m => Regex.IsMatch(m.Groups[1].Value, @"^\w+$") ? m.Groups[1].Value : "\"" + m.Groups[1].Value + "\"");
        sql = Insert.Replace(sql, m => m.Value.TrimEnd() + " into ");
        sql = Truncate.Replace(sql, "$0 restart identity");
        var top = Top.Match(sql);
        if (top.Success)
            sql = sql.Remove(top.Index, top.Length).Insert(top.Index, "select" + top.Groups[1].Value + " ").TrimEnd().TrimEnd(';') + " limit " + top.Groups[2].Value;
        var order = new List<int>();
        sql = Param.Replace(sql, m =>
        {
            int i = paramNames?.FindIndex(n => n.TrimStart('@').Equals(m.Groups[1].Value, StringComparison.OrdinalIgnoreCase)) ?? -1;
            if (i < 0) return m.Value;
            int k = order.IndexOf(i);
            if (k < 0) { order.Add(i); k = order.Count - 1; }
            return "$" + (k + 1);
        });
        bool noRows = false;
        var exec = Exec.Match(sql);
        if (exec.Success)
        {
            var args = exec.Groups[2].Value.Trim().TrimEnd(';');
            var list = args == "" ? new List<string>() : args.Split(',').Select(a => Regex.Replace(a, @"^\s*@\w+\s*=", "").Trim()).ToList();
            (sql, noRows) = ProcCall(db, exec.Groups[1].Value, list);
        }
        sql = Regex.Replace(sql, "\u0001(\\d+)\u0002", m => literals[int.Parse(m.Groups[1].Value)]);
        return new Result(sql, order, noRows);
    }

    /// <summary>The PostgreSQL call of a procedure: CALL for a procedure, SELECT * FROM for a function
    /// returning rows, SELECT run as a statement for a function returning void.</summary>
    public static (string sql, bool noRows) ProcCall(NpgsqlConnection db, string name, IEnumerable<string> args)
    {
        var parts = name.Replace("\"", "").ToLowerInvariant().Split('.');
        using var cmd = new NpgsqlCommand("select p.prokind::text, p.prorettype = 'void'::regtype from pg_proc p join pg_namespace n on n.oid = p.pronamespace " +
            "where p.proname = $1 and (n.nspname = $2 or ($2 = '' and n.nspname = any (current_schemas(false)))) limit 1", db);
        cmd.Parameters.Add(new NpgsqlParameter { Value = parts[^1] });
        cmd.Parameters.Add(new NpgsqlParameter { Value = parts.Length > 1 ? parts[^2] : "" });
        string kind = "f"; bool isVoid = false;
        using (var r = cmd.ExecuteReader())
            if (r.Read()) { kind = r.GetString(0); isVoid = r.GetBoolean(1); }
        string call = string.Join(".", parts) + "(" + string.Join(", ", args) + ")";
        return kind == "p" ? ("call " + call, true) : isVoid ? ("select " + call, true) : ("select * from " + call, false);
    }

    /// <summary>The spellings of the names in the T-SQL text, by lower case, to give result columns their case back.</summary>
    public static Dictionary<string, string> Spellings(string tsql)
    {
        var d = new Dictionary<string, string>();
        foreach (Match m in Word.Matches(Literal.Replace(tsql, " "))) d.TryAdd(m.Value.ToLowerInvariant(), m.Value);
        return d;
    }
}
