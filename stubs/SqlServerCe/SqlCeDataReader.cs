// Stands in for SQL Server Compact's SqlCeDataReader: the rows of an SQLite query, each value of
// the .NET type that SQL Server Compact gives for the column's declared type (tinyint as byte,
// smallint as short, int and COUNT(*) as int, bit as bool, datetime, uniqueidentifier, nvarchar).
using System.Collections.Generic;
using System.Globalization;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public class SqlCeDataReader : IDisposable
    {
        private readonly List<string> names = new List<string>();
        private readonly List<object[]> rows = new List<object[]>();
        private int current = -1;

        /// <summary>
        /// All rows are read and converted here, before the first Read, while SQL Server Compact's
        /// reader fetches each row only when Read moves to it.
        /// </summary>
        internal SqlCeDataReader(SqliteDataReader reader, HashSet<string> dateTimeColumns)
        {
            string[] types = new string[reader.FieldCount];
            for (int i = 0; i < reader.FieldCount; i++)
            {
                names.Add(reader.GetName(i));
                types[i] = dateTimeColumns.Contains(names[i]) ? "datetime" : reader.GetDataTypeName(i);
            }
            while (reader.Read())
            {
                object[] row = new object[reader.FieldCount];
                for (int i = 0; i < row.Length; i++)
                    row[i] = reader.IsDBNull(i) ? DBNull.Value : Typed(reader.GetValue(i), types[i]);
                rows.Add(row);
            }
        }

        public object this[int index]
        {
            get { return rows[current][index]; }
        }

        public object this[string name]
        {
            get
            {
                int index = names.FindIndex(n => n.Equals(name, StringComparison.OrdinalIgnoreCase));
                if (index < 0)
                    throw new IndexOutOfRangeException(name);
                return rows[current][index];
            }
        }

        public bool Read()
        {
            return ++current < rows.Count;
        }

        public void Close()
        {
            rows.Clear();
        }

        public void Dispose()
        {
            Close();
        }

        private static object Typed(object value, string declared)
        {
            string type = (declared ?? string.Empty).ToLowerInvariant();
            int paren = type.IndexOf('(');
            if (paren >= 0) type = type.Substring(0, paren).Trim();
            switch (type)
            {
                case "tinyint": return Convert.ToByte(value);
                case "smallint": return Convert.ToInt16(value);
                case "bigint": return Convert.ToInt64(value);
                case "bit": return Convert.ToInt64(value) != 0;
                case "float": return Convert.ToDouble(value);
                case "real": return Convert.ToSingle(value);
                case "datetime": return value is DateTime ? value : ParseDateTime(Convert.ToString(value, CultureInfo.InvariantCulture));
                case "uniqueidentifier": return value is Guid ? value : value is byte[] ? new Guid((byte[])value) : new Guid(value.ToString());
                case "nvarchar": case "nchar": case "ntext": case "varchar": case "text": return Convert.ToString(value, CultureInfo.InvariantCulture);
                default: return value is long ? (object)Convert.ToInt32(value) : value;
            }
        }

        // A time with no date (as CAST('7 :5 ' AS DATETIME) gives) falls on 1900-01-01.
        private static DateTime ParseDateTime(string text)
        {
            DateTime t = DateTime.Parse(text.Replace(" :", ":").Trim(), CultureInfo.InvariantCulture, DateTimeStyles.NoCurrentDateDefault);
            return t.Date == DateTime.MinValue.Date ? new DateTime(1900, 1, 1).Add(t.TimeOfDay) : t;
        }
    }
}
