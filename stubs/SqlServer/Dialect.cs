// Stands in for SQL Server's T-SQL dialect where it differs from MariaDB's, only as far as the
// pbWrapper part's SQL goes: [names], the [VPMSER].[dbo]. prefixes, NEWID(), table names in any
// case, and @parameter names in any case. String literals pass unchanged.
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn
{
    static class Dialect
    {
        static readonly Regex Literal = new Regex(@"'(?:[^']|'')*'");
        static readonly Regex Prefix = new Regex(@"(?<!\w)(\[?VPMSER\]?\s*\.\s*)?\[?dbo\]?\s*\.\s*", RegexOptions.IgnoreCase);
        static readonly Regex Token = new Regex(@"\[([^\]]*)\]|@@\w+|@(\w+)|\bNEWID\s*\(\s*\)|\b\w+\b", RegexOptions.IgnoreCase);

        // tables maps each table name, in any case, to the name MariaDB knows it by; used gets the @parameters met.
        public static string Translate(string sql, IDictionary<string, string> tables, ISet<string> used)
        {
            var sb = new StringBuilder();
            int at = 0;
            foreach (Match lit in Literal.Matches(sql))
            {
                sb.Append(Code(sql.Substring(at, lit.Index - at), tables, used)).Append(lit.Value);
                at = lit.Index + lit.Length;
            }
            return sb.Append(Code(sql.Substring(at), tables, used)).ToString();
        }

        static string Code(string s, IDictionary<string, string> tables, ISet<string> used) =>
            Token.Replace(Prefix.Replace(s, ""), m =>
                m.Groups[1].Success ? "`" + Table(m.Groups[1].Value, tables) + "`"
                : m.Groups[2].Success ? "@" + Used(used, ParamName(m.Groups[2].Value))
                : m.Value.StartsWith("NEWID", StringComparison.OrdinalIgnoreCase) ? "UPPER(UUID())"
                : m.Value.StartsWith("@") ? m.Value : Table(m.Value, tables));

        static string Used(ISet<string> used, string name) { used.Add(name); return name; }

        static string Table(string name, IDictionary<string, string> tables) => tables.TryGetValue(name, out var n) ? n : name;

        // A procedure name as the caller wrote it, without brackets and prefixes.
        public static string ProcName(string name) => Prefix.Replace(name, "").Replace("[", "").Replace("]", "");

        public static string ParamName(string name) => name.TrimStart('@').ToLowerInvariant();
    }
}
