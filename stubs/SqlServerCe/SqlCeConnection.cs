// Stands in for SQL Server Compact's SqlCeConnection and SqlCeEngine: a database file opened
// through SQLite (Mono.Data.Sqlite, libsqlite3).
using System.Data;
using System.IO;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public enum RepairOption { DeleteCorruptedRows, RecoverCorruptedRows, RecoverAllOrFail, RecoverAllPossibleRows }

    public class SqlCeConnection : IDisposable
    {
        internal SqliteConnection Sqlite;

        public SqlCeConnection(string connectionString)
        {
            ConnectionString = connectionString;
        }

        public string ConnectionString { get; set; }

        public ConnectionState State
        {
            get { return Sqlite == null ? ConnectionState.Closed : Sqlite.State; }
        }

        /// <summary>SQL Server Compact opens only a file that exists.</summary>
        public void Open()
        {
            string path = DataSource(ConnectionString);
            if (!File.Exists(path))
                throw new SqlCeException("The database file cannot be found. Check the path to the database. [ Data Source = " + path + " ]", 25046);
            Sqlite = new SqliteConnection("Data Source=" + path);
            SqlCeException.Wrap(() => Sqlite.Open());
        }

        public void Close()
        {
            if (Sqlite != null)
            {
                Sqlite.Dispose();
                Sqlite = null;
            }
        }

        public void Dispose()
        {
            Close();
        }

        /// <summary>The file named by "Data Source=" (a Windows path: '\' becomes this system's separator).</summary>
        internal static string DataSource(string connectionString)
        {
            foreach (string part in connectionString.Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0 && part.Substring(0, eq).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase))
                    return part.Substring(eq + 1).Trim().Replace('\\', Path.DirectorySeparatorChar);
            }
            throw new SqlCeException("The connection string names no Data Source.", 25120);
        }
    }

    public class SqlCeEngine : IDisposable
    {
        private readonly string connectionString;

        public SqlCeEngine(string connectionString)
        {
            this.connectionString = connectionString;
        }

        /// <summary>Creates an empty database file; an existing file is an error.</summary>
        public void CreateDatabase()
        {
            string path = SqlCeConnection.DataSource(connectionString);
            if (File.Exists(path))
                throw new SqlCeException("File already exists. Try using a different database name. [ File name = " + path + " ]", 25114);
            using (FileStream f = File.Create(path)) { }
        }

        /// <summary>Rebuilds the file (SQLite VACUUM), which drops what can no longer be read.</summary>
        public void Repair(string connectionString, RepairOption options)
        {
            using (SqlCeConnection conn = new SqlCeConnection(connectionString ?? this.connectionString))
            {
                conn.Open();
                using (SqliteCommand cmd = new SqliteCommand("VACUUM", conn.Sqlite))
                    SqlCeException.Wrap(() => cmd.ExecuteNonQuery());
            }
        }

        public void Dispose()
        {
        }
    }
}
