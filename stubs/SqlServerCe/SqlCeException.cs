// Stands in for SQL Server Compact's SqlCeException and SqlCeError: SQLite's errors carried in
// SQL Server Compact's form (HRESULT E_FAIL, a native error number, the message).
using System.Collections.Generic;
using System.Data.Common;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public class SqlCeError
    {
        internal SqlCeError(string message, int nativeError)
        {
            Message = message;
            NativeError = nativeError;
        }

        public int HResult { get { return unchecked((int)0x80004005); } }
        public string Message { get; private set; }
        public int NativeError { get; private set; }
        public string Source { get { return "SQL Server Compact ADO.NET Data Provider"; } }
        public int[] NumericErrorParameters { get { return new int[3]; } }
        public string[] ErrorParameters { get { return new[] { string.Empty, string.Empty, string.Empty }; } }
    }

    public class SqlCeException : DbException
    {
        public SqlCeException(string message, int nativeError) : base(message, unchecked((int)0x80004005))
        {
            Errors = new List<SqlCeError> { new SqlCeError(message, nativeError) };
        }

        public List<SqlCeError> Errors { get; private set; }

        /// <summary>Runs an SQLite call; its failure comes out as SqlCeException. A damaged file
        /// gets SQL Server Compact's number for a corrupt database, 25017.</summary>
        internal static T Wrap<T>(Func<T> call)
        {
            try
            {
                return call();
            }
            catch (SqliteException ex)
            {
                bool corrupt = ex.ErrorCode == SQLiteErrorCode.Corrupt || ex.ErrorCode == SQLiteErrorCode.NotADatabase;
                throw new SqlCeException(ex.Message, corrupt ? 25017 : (int)ex.ErrorCode);
            }
        }

        internal static void Wrap(Action call)
        {
            Wrap(() => { call(); return 0; });
        }
    }
}
