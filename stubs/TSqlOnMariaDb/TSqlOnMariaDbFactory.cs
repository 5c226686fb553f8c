// Replacement for the IxleVo ERP's SQL Server (a host that can't be had here): an ADO.NET provider
// factory over MySqlConnector for a MariaDB database in sql_mode=MSSQL. Its connections and
// commands are MySqlConnector's, except that a command hands its text through TSqlRewriter when
// it runs, so the T-SQL the program writes runs on MariaDB.
using System.Data;
using System.Data.Common;
using MySqlConnector;

namespace TSqlOnMariaDb
{
    public sealed class TSqlOnMariaDbFactory : DbProviderFactory
    {
        public static readonly TSqlOnMariaDbFactory Instance = new TSqlOnMariaDbFactory();

        public override DbConnection CreateConnection() => new TSqlConnection(new MySqlConnection());
        public override DbCommand CreateCommand() => new TSqlCommand(new MySqlCommand());
        public override DbParameter CreateParameter() => new MySqlParameter();
        public override DbDataAdapter CreateDataAdapter() => new TSqlDataAdapter();
        public override DbConnectionStringBuilder CreateConnectionStringBuilder() => new MySqlConnectionStringBuilder();
    }

    /// <summary>A MySqlConnector connection whose commands rewrite T-SQL.</summary>
    public sealed class TSqlConnection : DbConnection
    {
        internal TSqlConnection(MySqlConnection inner) { Inner = inner; }

        internal MySqlConnection Inner { get; }

        public override string ConnectionString { get => Inner.ConnectionString; set => Inner.ConnectionString = value; }
        public override string Database => Inner.Database;
        public override string DataSource => Inner.DataSource;
        public override string ServerVersion => Inner.ServerVersion;
        public override ConnectionState State => Inner.State;
        public override void ChangeDatabase(string databaseName) => Inner.ChangeDatabase(databaseName);
        public override void Close() => Inner.Close();
        public override void Open() => Inner.Open();
        protected override DbProviderFactory DbProviderFactory => TSqlOnMariaDbFactory.Instance;
        /// <summary>
        /// The transaction comes straight from MySqlConnector, so its Connection is the inner
        /// MySqlConnection rather than this wrapper, and the command's DbTransaction setter accepts
        /// only such a transaction; any other type throws InvalidCastException.
        /// </summary>
        protected override DbTransaction BeginDbTransaction(IsolationLevel isolationLevel) => Inner.BeginTransaction(isolationLevel);
        protected override DbCommand CreateDbCommand() => new TSqlCommand(new MySqlCommand()) { Connection = this };

        protected override void Dispose(bool disposing)
        {
            if (disposing) Inner.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>A MySqlConnector command that runs its T-SQL text as MariaDB's.</summary>
    public sealed class TSqlCommand : DbCommand
    {
        private readonly MySqlCommand _inner;
        private TSqlConnection _connection;

        internal TSqlCommand(MySqlCommand inner) { _inner = inner; }

        public override string CommandText { get; set; }
        public override int CommandTimeout { get => _inner.CommandTimeout; set => _inner.CommandTimeout = value; }
        public override CommandType CommandType { get => _inner.CommandType; set => _inner.CommandType = value; }
        public override bool DesignTimeVisible { get; set; }
        public override UpdateRowSource UpdatedRowSource { get => _inner.UpdatedRowSource; set => _inner.UpdatedRowSource = value; }
        protected override DbParameterCollection DbParameterCollection => _inner.Parameters;
        protected override DbTransaction DbTransaction { get => _inner.Transaction; set => _inner.Transaction = (MySqlTransaction)value; }

        protected override DbConnection DbConnection
        {
            get => _connection;
            set
            {
                _connection = (TSqlConnection)value;
                _inner.Connection = _connection?.Inner;
            }
        }

        public override void Cancel() => _inner.Cancel();
        protected override DbParameter CreateDbParameter() => _inner.CreateParameter();

        private MySqlCommand Ready()
        {
            // CommandText lives only in this wrapper and is copied to the inner command at each
            // run, so a Text command is rewritten again on every execution and after any change to
            // its text; other command types pass their text unchanged.
            _inner.CommandText = CommandType == CommandType.Text ? TSqlRewriter.Rewrite(CommandText, _inner) : CommandText;
            return _inner;
        }

        public override void Prepare() => Ready().Prepare();
        public override int ExecuteNonQuery() => Ready().ExecuteNonQuery();
        public override object ExecuteScalar() => Ready().ExecuteScalar();
        protected override DbDataReader ExecuteDbDataReader(CommandBehavior behavior) => Ready().ExecuteReader(behavior);

        protected override void Dispose(bool disposing)
        {
            if (disposing) _inner.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>Fills DataSets through the commands above.</summary>
    public sealed class TSqlDataAdapter : DbDataAdapter
    {
    }
}
