// Stands in for SQL Server: rewrites the T-SQL the code sends into MariaDB SQL, only where the two differ.
using System.Text.RegularExpressions;

namespace SqlServer
{
    public static class TSql
    {
        const RegexOptions I = RegexOptions.IgnoreCase;
        static readonly string[] Keywords = { "where", "on", "inner", "left", "join", "order", "group" };

        public static string Rewrite(string sql)
        {
            string s = Regex.Replace(sql, @"\s+ON\s+\[PRIMARY\]", " ", I);
            s = Regex.Replace(s, @"\bWITH\s+NOCHECK\b|\b(NON)?CLUSTERED\b", " ", I);
            s = Regex.Replace(s, @"\bIDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", "AUTO_INCREMENT UNIQUE", I);
            s = Regex.Replace(s, @"\bCONSTRAINT\s+\S+\s+(?=DEFAULT\b)", "", I);
            s = Regex.Replace(s, @"(\[dbo\]|\bdbo)\.", "", I);
            // a bracketed type name stays bare, any other bracketed name is quoted with backticks
            s = Regex.Replace(s, @"\[(varchar|nvarchar|char|nchar|bigint|int|smallint|tinyint|bit|datetime|text|float|decimal|numeric)\]", "$1", I);
            s = Regex.Replace(s, @"\[((?:[^\]]|\]\])*)\]", m => "`" + m.Groups[1].Value.Replace("]]", "]").Replace("`", "``") + "`");
            // isnull(a,b)+x+y  ->  concat(ifnull(a,b),x,y)
            s = Regex.Replace(s, @"isnull\s*\(([^()]*)\)((?:\s*\+\s*(?:@\w+|'(?:[^']|'')*'|[\w.]+))+)",
                m => "concat(ifnull(" + m.Groups[1].Value + ")," + string.Join(",", Regex.Matches(m.Groups[2].Value, @"@\w+|'(?:[^']|'')*'|[\w.]+").Select(t => t.Value)) + ")", I);
            s = Regex.Replace(s, @"\bisnull\s*\(", "ifnull(", I);
            // row_number() over(...) x,*  ->  *,row_number() over(...) x   (MariaDB wants the bare * first)
            s = Regex.Replace(s, @"row_number\s*\(\s*\)\s*over\s*\(([^()]*)\)\s*(\w+)\s*,\s*\*", "*,row_number() over($1) $2", I);
            Match top = Regex.Match(s, @"\bselect\s+top\s+(\d+)\s+", I);
            if (top.Success)
                s = s.Remove(top.Index, top.Length).Insert(top.Index, "select ").TrimEnd().TrimEnd(';') + " LIMIT " + top.Groups[1].Value;
            // sys.tables / sys.columns as derived tables over information_schema: name, object_id (= the table name)
            s = Regex.Replace(s, @"\bsys\.(tables|columns)\b(\s+(\w+))?", m =>
            {
                string table = m.Groups[1].Value.ToLower() == "tables"
                    ? "(select table_name name,table_name object_id from information_schema.tables where table_schema=database())"
                    : "(select column_name name,table_name object_id from information_schema.columns where table_schema=database())";
                string next = m.Groups[3].Value;
                if (next != "" && !Keywords.Contains(next.ToLower())) return table + " " + next;
                return table + " sys_" + m.Groups[1].Value + m.Groups[2].Value;
            }, I);
            return s;
        }
    }
}
