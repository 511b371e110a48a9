// Part of the SqlHelper stand-in: the parts' given SQL is SQL Server's (Transact-SQL). Where it reaches
// MariaDB as text, these constructs are turned into MariaDB's: SELECT TOP n (LIMIT n), GETDATE(),
// DATEDIFF(day, a, b), CHARINDEX(a, b) with '+' joining strings, N'...' literals,
// SERVERPROPERTY('productversion'), a sysobjects/OBJECTPROPERTY table check, and a number run into
// the next keyword ("5order by"). Other SQL passes unchanged.
using System;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace Microsoft.ApplicationBlocks.Data
{
    public static class TransactSql
    {
        private const RegexOptions I = RegexOptions.IgnoreCase;

        public static string ToMariaDb(string sql)
        {
            if (string.IsNullOrEmpty(sql)) return sql;
            sql = Regex.Replace(sql, @"from\s+(dbo\.)?sysobjects\s+where\s+id\s*=\s*object_id\(\s*N?'([^']*)'\s*\)\s+and\s+OBJECTPROPERTY\(\s*id\s*,\s*N?'IsTable'\s*\)\s*=\s*1",
                "from information_schema.tables where table_schema = database() and table_name = '$2'", I);
            sql = Regex.Replace(sql, @"SERVERPROPERTY\(\s*'productversion'\s*\)", "VERSION()", I);
            sql = OutsideQuotes(sql, part =>
            {
                part = Regex.Replace(part, @"(?<![\w@])N$", "");
                part = Regex.Replace(part, @"\bgetdate\(\s*\)", "NOW()", I);
                return Regex.Replace(part, @"(?<=[\s=(,<>])(\d+)(?=[A-Za-z_])", "$1 ");
            });
            sql = Functions(sql);
            return Top(sql);
        }

        /// <summary>Changes the text between string literals ('...'); the literals stay as they are.</summary>
        private static string OutsideQuotes(string sql, Func<string, string> change)
        {
            StringBuilder result = new StringBuilder();
            int i = 0;
            while (i < sql.Length)
            {
                int quote = sql.IndexOf('\'', i);
                if (quote < 0) { result.Append(change(sql.Substring(i))); break; }
                result.Append(change(sql.Substring(i, quote - i)));
                int end = quote + 1;
                while (true)
                {
                    end = sql.IndexOf('\'', end);
                    if (end < 0) { end = sql.Length - 1; break; }
                    if (end + 1 < sql.Length && sql[end + 1] == '\'') { end += 2; continue; }
                    break;
                }
                result.Append(sql, quote, end - quote + 1);
                i = end + 1;
            }
            return result.ToString();
        }

        /// <summary>CHARINDEX(a, b) becomes LOCATE(a, b), DATEDIFF(day, a, b) DATEDIFF(b, a); a '+' between strings in their arguments becomes CONCAT.</summary>
        private static string Functions(string sql)
        {
            Regex function = new Regex(@"\b(CHARINDEX|DATEDIFF)\s*\(", I);
            Match m = function.Match(sql);
            while (m.Success)
            {
                int open = m.Index + m.Length - 1, close;
                List<string> args = Arguments(sql, open, out close);
                string name = m.Groups[1].Value.ToUpperInvariant(), call = null;
                if (name == "CHARINDEX" && args.Count == 2) call = "LOCATE(" + Concat(args[0]) + ", " + Concat(args[1]) + ")";
                else if (name == "DATEDIFF" && args.Count == 3 && args[0].Trim().Equals("day", StringComparison.OrdinalIgnoreCase)) call = "DATEDIFF(" + args[2].Trim() + ", " + args[1].Trim() + ")";
                if (call != null) sql = sql.Substring(0, m.Index) + call + sql.Substring(close + 1);
                m = function.Match(sql, m.Index + (call ?? m.Value).Length);
            }
            return sql;
        }

        private static string Concat(string arg)
        {
            List<string> parts = Split(arg, '+');
            return parts.Count > 1 ? "CONCAT(" + string.Join(", ", parts.ConvertAll(p => p.Trim()).ToArray()) + ")" : arg.Trim();
        }

        /// <summary>The comma-separated arguments of the call whose '(' is at open; close gets its ')'.</summary>
        private static List<string> Arguments(string sql, int open, out int close)
        {
            int depth = 0;
            close = sql.Length - 1;
            for (int i = open; i < sql.Length; i++)
            {
                char c = sql[i];
                if (c == '\'') i = sql.IndexOf('\'', i + 1) < 0 ? sql.Length : sql.IndexOf('\'', i + 1);
                else if (c == '(') depth++;
                else if (c == ')' && --depth == 0) { close = i; break; }
            }
            return Split(sql.Substring(open + 1, close - open - 1), ',');
        }

        /// <summary>Splits at the separator where it stands outside parentheses and quotes.</summary>
        private static List<string> Split(string text, char separator)
        {
            List<string> parts = new List<string>();
            int depth = 0, start = 0;
            for (int i = 0; i < text.Length; i++)
            {
                char c = text[i];
                if (c == '\'') { int end = text.IndexOf('\'', i + 1); i = end < 0 ? text.Length : end; }
                else if (c == '(') depth++;
                else if (c == ')') depth--;
                else if (c == separator && depth == 0) { parts.Add(text.Substring(start, i - start)); start = i + 1; }
            }
            parts.Add(text.Substring(start));
            return parts;
        }

        /// <summary>"select top n ..." becomes "select ... LIMIT n", the limit put at the end of that select (before the ')' that closes its subquery).</summary>
        private static string Top(string sql)
        {
            Match m = Regex.Match(sql, @"\bselect\s+top\s+(\d+)\s+", I);
            while (m.Success)
            {
                string rest = sql.Substring(m.Index + m.Length);
                int depth = 0, end = rest.Length;
                for (int i = 0; i < rest.Length; i++)
                {
                    char c = rest[i];
                    if (c == '\'') { int q = rest.IndexOf('\'', i + 1); i = q < 0 ? rest.Length : q; }
                    else if (c == '(') depth++;
                    else if (c == ')' && --depth < 0) { end = i; break; }
                }
                // without an ORDER BY, SQL Server's TOP takes the rows in the order of the select's ROW_NUMBER() OVER (ORDER BY ...)
                string select = rest.Substring(0, end);
                Match rowNumber = Regex.Match(select, @"ROW_NUMBER\(\)\s*OVER\s*\([^)]*\)\s*as\s+(\w+)", I);
                if (rowNumber.Success && !Regex.IsMatch(Regex.Replace(select, @"\([^()]*\)", ""), @"\border\s+by\b", I)) select += " ORDER BY " + rowNumber.Groups[1].Value;
                sql = sql.Substring(0, m.Index) + "select " + select + " LIMIT " + m.Groups[1].Value + " " + rest.Substring(end);
                m = Regex.Match(sql, @"\bselect\s+top\s+(\d+)\s+", I);
            }
            return sql;
        }
    }
}
