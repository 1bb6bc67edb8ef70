// Stands in for SQL Server Compact's SqlCeCommand and SqlCeParameter: the SQL Server Compact forms
// that the program gives are put into SQLite's form, then run on the connection's SQLite file.
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public class SqlCeParameter
    {
        public SqlCeParameter()
        {
        }

        public SqlCeParameter(string parameterName, object value)
        {
            ParameterName = parameterName;
            Value = value;
        }

        public string ParameterName { get; set; }
        public object Value { get; set; }
        /// <summary>
        /// Ignored in this stub: SqliteValue stores each value by its own .NET type, while SQL
        /// Server Compact uses SqlDbType to type the parameter it sends.
        /// </summary>
        public SqlDbType SqlDbType { get; set; }
    }

    public class SqlCeCommand : IDisposable
    {
        public SqlCeCommand()
        {
            Parameters = new List<SqlCeParameter>();
            CommandType = CommandType.Text;
        }

        public SqlCeCommand(string commandText, SqlCeConnection connection) : this()
        {
            CommandText = commandText;
            Connection = connection;
        }

        public string CommandText { get; set; }
        /// <summary>
        /// Ignored in this stub: CommandText always runs as SQL text, whereas SQL Server Compact
        /// also takes CommandType.TableDirect, where CommandText names a table to open.
        /// </summary>
        public CommandType CommandType { get; set; }
        public SqlCeConnection Connection { get; set; }
        /// <summary>
        /// A plain List in this stub, where SQL Server Compact has a SqlCeParameterCollection with
        /// members such as AddWithValue; Prepare uses only the parameters whose names the SQL
        /// contains.
        /// </summary>
        public List<SqlCeParameter> Parameters { get; private set; }

        public int ExecuteNonQuery()
        {
            using (SqliteCommand cmd = Prepare(out _))
                return SqlCeException.Wrap(() => cmd.ExecuteNonQuery());
        }

        /// <summary>The rows are read at once, so the reader outlives this command.</summary>
        public SqlCeDataReader ExecuteReader()
        {
            HashSet<string> dateTimeColumns;
            using (SqliteCommand cmd = Prepare(out dateTimeColumns))
                return SqlCeException.Wrap(() =>
                {
                    using (SqliteDataReader r = cmd.ExecuteReader())
                        return new SqlCeDataReader(r, dateTimeColumns);
                });
        }

        /// <summary>The first column of the first row (DBNull when NULL), or null with no rows.</summary>
        public object ExecuteScalar()
        {
            using (SqlCeDataReader r = ExecuteReader())
                return r.Read() ? r[0] : null;
        }

        /// <summary>
        /// Does nothing in this stub, since each Execute call disposes its own SqliteCommand, while
        /// SQL Server Compact's Dispose frees the command's own resources.
        /// </summary>
        public void Dispose()
        {
        }

        private SqliteCommand Prepare(out HashSet<string> dateTimeColumns)
        {
            if (Connection == null || Connection.State != ConnectionState.Open)
                throw new InvalidOperationException("ExecuteReader requires an open and available Connection.");
            string sql = Translate(CommandText ?? string.Empty, out dateTimeColumns);
            if (sql.Trim().Length == 0)
                throw new SqlCeException("The command text is empty.", 25501);
            List<string> names = ParameterNames(ref sql);
            SqliteCommand cmd = new SqliteCommand(sql, Connection.Sqlite);
            foreach (string name in names)
            {
                SqlCeParameter p = Parameters.Find(x => x.ParameterName != null &&
                    x.ParameterName.TrimStart('@').Equals(name, StringComparison.OrdinalIgnoreCase));
                if (p == null)
                    throw new SqlCeException("A parameter is missing. [ Parameter name = @" + name + " ]", 25559);
                cmd.Parameters.Add(new SqliteParameter("@" + name, SqliteValue(p.Value)));
            }
            return cmd;
        }

        /// <summary>Values as stored: enums as numbers, bits as 0/1, Guid and DateTime as text.</summary>
        private static object SqliteValue(object value)
        {
            if (value == null) return DBNull.Value;
            if (value is Enum) return Convert.ToInt64(value);
            if (value is bool) return (bool)value ? 1L : 0L;
            if (value is Guid) return ((Guid)value).ToString("D");
            // This stub keeps milliseconds and drops the DateTimeKind, whereas SQL Server
            // Compact's datetime rounds the time to steps of about 3.33 ms.
            if (value is DateTime) return ((DateTime)value).ToString("yyyy-MM-dd HH:mm:ss.fff");
            return value;
        }

        // Code outside string literals; literals are kept whole.
        private static readonly Regex Literal = new Regex("'(?:[^']|'')*'");

        // The names that the SQL uses, each written one way in it (names match without regard to case).
        private static List<string> ParameterNames(ref string sql)
        {
            List<string> names = new List<string>();
            foreach (Match m in Regex.Matches(Literal.Replace(sql, "''"), @"@(\w+)"))
                if (!names.Exists(n => n.Equals(m.Groups[1].Value, StringComparison.OrdinalIgnoreCase)))
                    names.Add(m.Groups[1].Value);
            for (int i = 0; i < names.Count; i++)
                sql = Regex.Replace(sql, "@" + names[i] + @"\b", "@" + names[i], RegexOptions.IgnoreCase);
            return names;
        }

        /// <summary>SQL Server Compact forms into SQLite's: DELETE with no FROM, TOP(n), CONVERT(NCHAR(n), x)
        /// joined with +, CAST(... AS DATETIME) (read back as DateTime), IDENTITY columns, and text
        /// columns compared without regard to case.</summary>
        internal static string Translate(string sql, out HashSet<string> dateTimeColumns)
        {
            dateTimeColumns = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            sql = Regex.Replace(sql, @"^\s*DELETE\s+(?!FROM\b)", "DELETE FROM ", RegexOptions.IgnoreCase);

            Match top = Regex.Match(sql, @"\bTOP\s*\(?\s*(\d+)\s*\)?", RegexOptions.IgnoreCase);
            if (top.Success)
                sql = sql.Remove(top.Index, top.Length).TrimEnd().TrimEnd(';') + " LIMIT " + top.Groups[1].Value;

            bool joinsText = false;
            int at;
            while ((at = FindCall(sql, "CONVERT")) >= 0)
            {
                int close = Close(sql, sql.IndexOf('(', at));
                string inner = sql.Substring(sql.IndexOf('(', at) + 1, close - sql.IndexOf('(', at) - 1);
                int comma = TopLevelComma(inner);
                string type = inner.Substring(0, comma).Trim();
                string expr = "CAST(" + inner.Substring(comma + 1).Trim() + " AS TEXT)";
                Match n = Regex.Match(type, @"^NCHAR\s*(?:\(\s*(\d+)\s*\))?$", RegexOptions.IgnoreCase);
                if (n.Success)
                {
                    int len = n.Groups[1].Success ? int.Parse(n.Groups[1].Value) : 30;
                    expr = "substr(" + expr + " || '" + new string(' ', len) + "', 1, " + len + ")";
                }
                sql = sql.Substring(0, at) + expr + sql.Substring(close + 1);
                joinsText = true;
            }
            if (joinsText)
                sql = OutsideLiterals(sql, code => code.Replace("+", "||"));

            while ((at = FindCall(sql, "CAST")) >= 0)
            {
                int open = sql.IndexOf('(', at);
                int close = Close(sql, open);
                Match asType = Regex.Match(sql.Substring(open, close - open), @"\s+AS\s+DATETIME\s*$", RegexOptions.IgnoreCase);
                if (!asType.Success)
                    break;
                Match alias = Regex.Match(sql.Substring(close + 1), @"^\s*AS\s+(\w+)", RegexOptions.IgnoreCase);
                if (alias.Success)
                    dateTimeColumns.Add(alias.Groups[1].Value);
                sql = sql.Substring(0, at) + sql.Substring(open, asType.Index) + ")" + sql.Substring(close + 1);
            }

            if (Regex.IsMatch(sql, @"^\s*CREATE\s+TABLE", RegexOptions.IgnoreCase))
            {
                // This stub drops the seed and step: SQLite's AUTOINCREMENT counts up from 1 by 1,
                // while SQL Server Compact's IDENTITY(s, i) starts at s and steps by i.
                sql = Regex.Replace(sql, @"\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)(\s+NOT\s+NULL)?(\s+PRIMARY\s+KEY)?",
                    "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase);
                sql = Regex.Replace(sql, @"\b(n?varchar|nchar|ntext)(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE", RegexOptions.IgnoreCase);
            }
            return sql;
        }

        // Index of the next "NAME(" outside literals (the CAST(... AS DATETIME) search skips others).
        private static int FindCall(string sql, string name)
        {
            string code = Literal.Replace(sql, m => new string('_', m.Length));
            foreach (Match m in Regex.Matches(code, @"\b" + name + @"\s*\(", RegexOptions.IgnoreCase))
            {
                if (name != "CAST")
                    return m.Index;
                int open = sql.IndexOf('(', m.Index);
                if (Regex.IsMatch(code.Substring(open, Close(sql, open) - open), @"\s+AS\s+DATETIME\s*$", RegexOptions.IgnoreCase))
                    return m.Index;
            }
            return -1;
        }

        // Index of the ')' that closes the '(' at open.
        private static int Close(string sql, int open)
        {
            string code = Literal.Replace(sql, m => new string('_', m.Length));
            int depth = 0;
            for (int i = open; i < code.Length; i++)
            {
                if (code[i] == '(') depth++;
                else if (code[i] == ')' && --depth == 0) return i;
            }
            throw new SqlCeException("There was an error parsing the query. [ Token = ( ]", 25501);
        }

        private static int TopLevelComma(string inner)
        {
            int depth = 0;
            for (int i = 0; i < inner.Length; i++)
            {
                if (inner[i] == '(') depth++;
                else if (inner[i] == ')') depth--;
                else if (inner[i] == ',' && depth == 0) return i;
            }
            throw new SqlCeException("There was an error parsing the query. [ Token = CONVERT ]", 25501);
        }

        private static string OutsideLiterals(string sql, Func<string, string> change)
        {
            StringBuilder sb = new StringBuilder();
            int last = 0;
            foreach (Match m in Literal.Matches(sql))
            {
                sb.Append(change(sql.Substring(last, m.Index - last))).Append(m.Value);
                last = m.Index + m.Length;
            }
            return sb.Append(change(sql.Substring(last))).ToString();
        }
    }
}
