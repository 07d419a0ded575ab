// Stand-in for System.Data.SqlServerCe (SQL Server Compact, Windows-only), written from its callers in
// 022_NormeVio: a connection, command and data reader that hand on to System.Data.SQLite, so the
// callers' SQL runs unchanged against the SQLite brand databases of 007's ProductDataBase.
using System.Data.SQLite;
using System.Text.RegularExpressions;

namespace System.Data.SqlServerCe
{
    /// <summary>An open SQLite connection (ProductDataBase.GetDBConnection hands one over).</summary>
    public sealed class SqlCeConnection : IDisposable
    {
        internal readonly SQLiteConnection Inner;
        public SqlCeConnection(SQLiteConnection connection) { Inner = connection; }
        public static implicit operator SqlCeConnection(SQLiteConnection connection) => connection == null ? null : new SqlCeConnection(connection);
        public static implicit operator SQLiteConnection(SqlCeConnection connection) => connection?.Inner;
        public void Close() => Inner.Close();
        public void Dispose() => Inner.Dispose();
    }

    public sealed class SqlCeCommand : IDisposable
    {
        static readonly Regex Top = new Regex(@"^\s*SELECT\s+TOP\s*\(\s*(\d+)\s*\)", RegexOptions.IgnoreCase);
        readonly SQLiteCommand inner;

        /// <summary>SQL Server Compact's "SELECT TOP (n) ..." is SQLite's "SELECT ... LIMIT n".</summary>
        public SqlCeCommand(string commandText, SqlCeConnection connection)
        {
            Match m = Top.Match(commandText);
            if (m.Success) commandText = "SELECT" + commandText.Substring(m.Length) + " LIMIT " + m.Groups[1].Value;
            inner = new SQLiteCommand(commandText, connection?.Inner);
        }
        public SQLiteParameterCollection Parameters => inner.Parameters;
        public SqlCeDataReader ExecuteReader() => new SqlCeDataReader(inner.ExecuteReader());
        public void Dispose() => inner.Dispose();
    }

    public sealed class SqlCeDataReader : IDisposable
    {
        readonly SQLiteDataReader inner;
        internal SqlCeDataReader(SQLiteDataReader reader) { inner = reader; }
        public bool Read() => inner.Read();
        public object this[string name] => inner[name];
        public void Close() => inner.Close();
        public void Dispose() => inner.Dispose();
    }
}
