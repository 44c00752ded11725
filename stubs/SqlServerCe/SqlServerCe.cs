// Stand-in for System.Data.SqlServerCe (SQL Server Compact): connection, command, parameter, data adapter
// and engine, as far as the callers use them. The work is handed on to Mono.Data.Sqlite; a database file
// is an SQLite file. Device paths ("\Storage Card\Mail\PECDB.sdf") are mapped onto this machine's root.
// A database file that holds SQL text (a schema script written out from a program's resources) is turned
// into a database by running that script when it is first opened.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.IO;
using System.Text;
using Mono.Data.Sqlite;

namespace System.Data.SqlServerCe
{
    public enum RepairOption { DeleteCorruptedRows, RecoverCorruptedRows, RecoverAllPossibleRows, RecoverAllOrFail }

    public sealed class SqlCeConnection : DbConnection
    {
        string connectionString = "";
        internal SqliteConnection Inner;

        public SqlCeConnection() { }
        public SqlCeConnection(string connectionString) { ConnectionString = connectionString; }

        public override string ConnectionString
        {
            get { return connectionString; }
            set { connectionString = value ?? ""; }
        }

        /// <summary>The file named by "Data Source" (quoted or not), as a path on this machine.</summary>
        internal static string FileOf(string connectionString)
        {
            var b = new DbConnectionStringBuilder { ConnectionString = connectionString };
            object v;
            if (!b.TryGetValue("Data Source", out v)) return "";
            string path = Convert.ToString(v).Trim();
            if (path.StartsWith("file:", StringComparison.OrdinalIgnoreCase)) path = new Uri(path).LocalPath;
            return path.Replace('\\', '/');
        }

        public override string DataSource { get { return FileOf(connectionString); } }
        public override string Database { get { return DataSource; } }
        public override string ServerVersion { get { return Inner != null ? Inner.ServerVersion : ""; } }
        public override ConnectionState State { get { return Inner != null ? Inner.State : ConnectionState.Closed; } }

        public override void Open()
        {
            string file = DataSource;
            string script = SchemaScript(file);
            if (script != null) File.Delete(file);
            // SQLite creates a missing file here as an empty database, whereas SQL Server
            // Compact's Open throws SqlCeException when the database file cannot be found.
            Inner = new SqliteConnection("Data Source=" + file);
            Inner.Open();
            if (script != null)
                using (var c = Inner.CreateCommand()) { c.CommandText = script; c.ExecuteNonQuery(); }
        }

        /// <summary>
        /// The text of a database file that holds an SQL script (CREATE statements) instead of a database, else null.
        /// A file that is neither is not a database of this engine.
        /// </summary>
        static string SchemaScript(string file)
        {
            if (!File.Exists(file)) return null;
            byte[] head = new byte[16];
            int n;
            using (var s = File.OpenRead(file)) n = s.Read(head, 0, head.Length);
            if (n == 0 || Encoding.ASCII.GetString(head, 0, n).StartsWith("SQLite format 3")) return null;
            string text = File.ReadAllText(file);
            if (text.TrimStart().StartsWith("CREATE", StringComparison.OrdinalIgnoreCase)) return text;
            throw new SqlCeInvalidDatabaseFormatException("The database file is not a database of this engine: " + file);
        }

        public override void Close() { if (Inner != null) { Inner.Close(); Inner.Dispose(); Inner = null; } }
        public override void ChangeDatabase(string databaseName) { throw new NotSupportedException(); }
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) { return Inner.BeginTransaction(isolationLevel); }
        protected override DbCommand CreateDbCommand() { return new SqlCeCommand { Connection = this }; }
        protected override void Dispose(bool disposing) { if (disposing) Close(); base.Dispose(disposing); }
    }

    public class SqlCeException : DbException
    {
        public SqlCeException(string message) : base(message) { }
    }

    /// <summary>Thrown by Open for a file that is no database of this engine (an older format on the device).</summary>
    public class SqlCeInvalidDatabaseFormatException : SqlCeException
    {
        public SqlCeInvalidDatabaseFormatException(string message) : base(message) { }
    }

    public sealed class SqlCeParameter : DbParameter
    {
        public SqlCeParameter() { }
        public SqlCeParameter(string name, object value) { ParameterName = name; Value = value; }
        public SqlCeParameter(string name, SqlDbType type, int size, ParameterDirection direction, bool isNullable,
            byte precision, byte scale, string sourceColumn, DataRowVersion sourceVersion, object value)
        {
            ParameterName = name; SqlDbType = type; Size = size; Direction = direction; IsNullable = isNullable;
            Precision = precision; Scale = scale; SourceColumn = sourceColumn; SourceVersion = sourceVersion; Value = value;
        }

        SqlDbType sqlDbType = SqlDbType.NVarChar;
        public SqlDbType SqlDbType
        {
            get { return sqlDbType; }
            set
            {
                sqlDbType = value;
                switch (value)
                {
                    case SqlDbType.BigInt: DbType = DbType.Int64; break;
                    case SqlDbType.Int: DbType = DbType.Int32; break;
                    case SqlDbType.SmallInt: DbType = DbType.Int16; break;
                    case SqlDbType.TinyInt: DbType = DbType.Byte; break;
                    case SqlDbType.Bit: DbType = DbType.Boolean; break;
                    case SqlDbType.DateTime: DbType = DbType.DateTime; break;
                    case SqlDbType.Float: DbType = DbType.Double; break;
                    case SqlDbType.Real: DbType = DbType.Single; break;
                    case SqlDbType.Money: case SqlDbType.Decimal: DbType = DbType.Decimal; break;
                    case SqlDbType.UniqueIdentifier: DbType = DbType.Guid; break;
                    case SqlDbType.Image: case SqlDbType.VarBinary: case SqlDbType.Binary: DbType = DbType.Binary; break;
                    default: DbType = DbType.String; break;
                }
            }
        }

        public override DbType DbType { get; set; } = DbType.String;
        public override ParameterDirection Direction { get; set; } = ParameterDirection.Input;
        public override bool IsNullable { get; set; }
        public override string ParameterName { get; set; }
        public override int Size { get; set; }
        public override string SourceColumn { get; set; }
        public override bool SourceColumnNullMapping { get; set; }
        public override DataRowVersion SourceVersion { get; set; } = DataRowVersion.Current;
        public override object Value { get; set; }
        public new byte Precision { get; set; }
        public new byte Scale { get; set; }
        public override void ResetDbType() { DbType = DbType.String; }
    }

    public sealed class SqlCeParameterCollection : DbParameterCollection
    {
        readonly List<SqlCeParameter> items = new List<SqlCeParameter>();

        public SqlCeParameter Add(SqlCeParameter p) { items.Add(p); return p; }
        public SqlCeParameter Add(string name, object value) { return Add(new SqlCeParameter(name, value)); }
        public new SqlCeParameter this[int index] { get { return items[index]; } set { items[index] = value; } }
        public new SqlCeParameter this[string name] { get { return items[IndexOf(name)]; } set { items[IndexOf(name)] = value; } }

        public override int Add(object value) { items.Add((SqlCeParameter)value); return items.Count - 1; }
        public override void AddRange(Array values) { foreach (object v in values) Add(v); }
        public override void Clear() { items.Clear(); }
        public override bool Contains(object value) { return items.Contains((SqlCeParameter)value); }
        public override bool Contains(string value) { return IndexOf(value) >= 0; }
        public override void CopyTo(Array array, int index) { ((ICollection)items).CopyTo(array, index); }
        public override int Count { get { return items.Count; } }
        public override IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        protected override DbParameter GetParameter(int index) { return items[index]; }
        protected override DbParameter GetParameter(string parameterName) { return items[IndexOf(parameterName)]; }
        public override int IndexOf(object value) { return items.IndexOf((SqlCeParameter)value); }
        public override int IndexOf(string parameterName) { return items.FindIndex(p => p.ParameterName == parameterName); }
        public override void Insert(int index, object value) { items.Insert(index, (SqlCeParameter)value); }
        public override bool IsFixedSize { get { return false; } }
        public override bool IsReadOnly { get { return false; } }
        public override bool IsSynchronized { get { return false; } }
        public override void Remove(object value) { items.Remove((SqlCeParameter)value); }
        public override void RemoveAt(int index) { items.RemoveAt(index); }
        public override void RemoveAt(string parameterName) { items.RemoveAt(IndexOf(parameterName)); }
        protected override void SetParameter(int index, DbParameter value) { items[index] = (SqlCeParameter)value; }
        protected override void SetParameter(string parameterName, DbParameter value) { items[IndexOf(parameterName)] = (SqlCeParameter)value; }
        public override object SyncRoot { get { return items; } }
    }

    public sealed class SqlCeCommand : DbCommand
    {
        readonly SqlCeParameterCollection parameters = new SqlCeParameterCollection();

        public SqlCeCommand() { }
        public SqlCeCommand(string commandText) { CommandText = commandText; }
        public SqlCeCommand(string commandText, SqlCeConnection connection) { CommandText = commandText; Connection = connection; }

        public override string CommandText { get; set; }
        public override int CommandTimeout { get; set; }
        /// <summary>
        /// Build never reads CommandType, so CommandText always runs as SQL text. In SQL Server
        /// Compact, TableDirect instead treats the text as a table name.
        /// </summary>
        public override CommandType CommandType { get; set; } = CommandType.Text;
        public new SqlCeConnection Connection { get; set; }
        protected override DbConnection DbConnection { get { return Connection; } set { Connection = (SqlCeConnection)value; } }
        public new SqlCeParameterCollection Parameters { get { return parameters; } }
        protected override DbParameterCollection DbParameterCollection { get { return parameters; } }
        protected override DbTransaction DbTransaction { get; set; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get; set; }

        /// <summary>The Sqlite command that does the work, with this command's text and parameter values.</summary>
        SqliteCommand Build()
        {
            if (Connection == null || Connection.Inner == null) throw new InvalidOperationException("The connection is not open.");
            var c = Connection.Inner.CreateCommand();
            c.CommandText = Dialect(DateLiterals(CommandText));
            foreach (SqlCeParameter p in parameters)
            {
                object v = p.Value;
                var sp = new SqliteParameter(p.ParameterName, p.DbType) { Value = v ?? DBNull.Value, Direction = p.Direction };
                c.Parameters.Add(sp);
            }
            return c;
        }

        static readonly System.Text.RegularExpressions.Regex literal = new System.Text.RegularExpressions.Regex("'((?:[^']|'')*)'");

        /// <summary>
        /// SQL Server Compact reads a string literal stored in or compared with a datetime column as a date; SQLite keeps
        /// the text. So a literal that is a date and time as this culture writes it (DateTime.ToString(), e.g. in given
        /// SQL "Visited >= '12/15/2026 00:00:00'") becomes ISO 8601 text, the form in which SQLite stores, orders and
        /// reads back dates.
        /// </summary>
        static string DateLiterals(string sql)
        {
            if (sql == null || sql.IndexOf('\'') < 0) return sql;
            return literal.Replace(sql, m =>
            {
                DateTime d;
                if (DateTime.TryParseExact(m.Groups[1].Value, new[] { "G", "g", "d" }, System.Globalization.CultureInfo.CurrentCulture,
                        System.Globalization.DateTimeStyles.None, out d))
                    return "'" + d.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) + "'";
                return m.Value;
            });
        }

        static readonly System.Text.RegularExpressions.Regex identity = new System.Text.RegularExpressions.Regex(
            @"(\[?\w+\]?)\s+int\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)", System.Text.RegularExpressions.RegexOptions.IgnoreCase);

        /// <summary>
        /// SQL Server Compact SQL as SQLite reads it: in CREATE TABLE, a column "int IDENTITY(seed, step)" is
        /// SQLite's auto-numbered "INTEGER PRIMARY KEY AUTOINCREMENT" (and the table's PRIMARY KEY on it goes).
        /// </summary>
        static string Dialect(string sql)
        {
            if (sql == null || !sql.TrimStart().StartsWith("CREATE TABLE", StringComparison.OrdinalIgnoreCase)) return sql;
            System.Text.RegularExpressions.Match m = identity.Match(sql);
            if (!m.Success) return sql;
            string column = m.Groups[1].Value.Trim('[', ']');
            // Only the first IDENTITY column is rewritten. For example, "CREATE TABLE T (Id int
            // IDENTITY(1,1), Name nvarchar(50), PRIMARY KEY (Id))" becomes "CREATE TABLE T (Id
            // INTEGER PRIMARY KEY AUTOINCREMENT, Name nvarchar(50))". The seed and step are
            // dropped, so numbering starts as SQLite starts it.
            sql = identity.Replace(sql, "$1 INTEGER PRIMARY KEY AUTOINCREMENT", 1);
            return System.Text.RegularExpressions.Regex.Replace(sql,
                @",\s*PRIMARY\s+KEY\s*\(\s*\[?" + System.Text.RegularExpressions.Regex.Escape(column) + @"\]?\s*\)", "",
                System.Text.RegularExpressions.RegexOptions.IgnoreCase);
        }

        public override int ExecuteNonQuery() { using (var c = Build()) return c.ExecuteNonQuery(); }
        public override object ExecuteScalar() { using (var c = Build()) return c.ExecuteScalar(); }
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) { return Build().ExecuteReader(behavior); }
        public override void Cancel() { }
        /// <summary>
        /// Does nothing here, and every Execute call builds a new SqliteCommand. SQL Server
        /// Compact's Prepare instead compiles the command on the data source.
        /// </summary>
        public override void Prepare() { }
        protected override DbParameter CreateDbParameter() { return new SqlCeParameter(); }
    }

    public sealed class SqlCeDataAdapter : DbDataAdapter
    {
        public SqlCeDataAdapter() { }
        public SqlCeDataAdapter(SqlCeCommand selectCommand) { SelectCommand = selectCommand; }
        public SqlCeDataAdapter(string selectCommandText, SqlCeConnection connection) { SelectCommand = new SqlCeCommand(selectCommandText, connection); }

        public new SqlCeCommand SelectCommand { get { return (SqlCeCommand)base.SelectCommand; } set { base.SelectCommand = value; } }
        public new SqlCeCommand InsertCommand { get { return (SqlCeCommand)base.InsertCommand; } set { base.InsertCommand = value; } }
        public new SqlCeCommand UpdateCommand { get { return (SqlCeCommand)base.UpdateCommand; } set { base.UpdateCommand = value; } }
        public new SqlCeCommand DeleteCommand { get { return (SqlCeCommand)base.DeleteCommand; } set { base.DeleteCommand = value; } }
    }

    /// <summary>SQL Server Compact's engine: checks and repairs a database file.</summary>
    public sealed class SqlCeEngine : IDisposable
    {
        public SqlCeEngine() { }
        public SqlCeEngine(string connectionString) { LocalConnectionString = connectionString; }

        public string LocalConnectionString { get; set; }

        public bool Verify()
        {
            try
            {
                using (var c = new SqlCeConnection(LocalConnectionString))
                {
                    c.Open();
                    using (var cmd = c.Inner.CreateCommand())
                    {
                        cmd.CommandText = "PRAGMA integrity_check";
                        return "ok".Equals(Convert.ToString(cmd.ExecuteScalar()), StringComparison.OrdinalIgnoreCase);
                    }
                }
            }
            catch (SqliteException) { return false; }
        }

        /// <summary>
        /// The options argument is ignored, and every repair is the same REINDEX and VACUUM. SQL
        /// Server Compact uses the option to choose what happens to corrupted rows.
        /// </summary>
        public void Repair(string connectionString, RepairOption options)
        {
            using (var c = new SqlCeConnection(connectionString ?? LocalConnectionString))
            {
                c.Open();
                using (var cmd = c.Inner.CreateCommand()) { cmd.CommandText = "REINDEX; VACUUM"; cmd.ExecuteNonQuery(); }
            }
        }

        /// <summary>Brings a database to this engine's format; an SQLite file has no older format, so it is checked and compacted.</summary>
        public void Upgrade()
        {
            Repair(null, RepairOption.RecoverAllOrFail);
        }

        public void CreateDatabase()
        {
            string file = SqlCeConnection.FileOf(LocalConnectionString);
            // An existing file gives an IOException here, whereas SQL Server Compact throws
            // SqlCeException. Otherwise, opening the connection lets SQLite create the file.
            if (File.Exists(file)) throw new IOException("The database file already exists: " + file);
            using (var c = new SqlCeConnection(LocalConnectionString)) c.Open();
        }

        /// <summary>
        /// Holds nothing to release, because each call above opens and disposes its own connection.
        /// </summary>
        public void Dispose() { }
    }
}
