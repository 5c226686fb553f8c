// Stand-in for Spring.NET (Spring.Data): Spring.Data.Common DB providers. A provider pairs an
// ADO.NET provider factory with its connection string and the facts about the database that
// data access code needs (parameter prefix, error codes). DbProviderFactory.GetDbProvider takes
// the provider name the program gives; an appSettings key
//   <add key="Spring.Data.DbProvider:System.Data.SqlClient" value="TSqlOnMariaDb"/>
// sends that name to another provider, e.g. TSqlOnMariaDb (stubs/TSqlOnMariaDb: MySqlConnector
// running the program's T-SQL) for a MariaDB database that stands in for SQL Server.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.Common;
using System.Globalization;
using System.Linq;

namespace Spring.Data.Common
{
    /// <summary>Error numbers of the database, by the kind of error they report.</summary>
    public partial class ErrorCodes
    {
        public string[] DuplicateKeyCodes { get; set; } = new string[0];
        public string[] DataIntegrityViolationCodes { get; set; } = new string[0];
    }

    public partial interface IDbMetadata
    {
        string ProductName { get; }
        string ParameterNamePrefix { get; }
        ErrorCodes ErrorCodes { get; }
    }

    public partial class DbMetadata : IDbMetadata
    {
        public DbMetadata(string productName, string parameterNamePrefix, ErrorCodes errorCodes)
        {
            ProductName = productName;
            ParameterNamePrefix = parameterNamePrefix;
            ErrorCodes = errorCodes;
        }

        public string ProductName { get; }
        public string ParameterNamePrefix { get; }
        public ErrorCodes ErrorCodes { get; }
    }

    public partial interface IDbProvider
    {
        string ConnectionString { get; set; }
        IDbMetadata DbMetadata { get; }
        IDbConnection CreateConnection();
        IDbCommand CreateCommand();
        IDbDataParameter CreateParameter();
        IDbDataAdapter CreateDataAdapter();
        /// <summary>The name as written in SQL, e.g. "@name".</summary>
        string CreateParameterName(string name);
        /// <summary>The database's error number of an exception, or null when it has none.</summary>
        string ExtractError(Exception e);
        bool IsDataAccessException(Exception e);
    }

    /// <summary>An ADO.NET provider factory with a connection string.</summary>
    public partial class DbProvider : IDbProvider
    {
        private readonly System.Data.Common.DbProviderFactory _factory;
        private readonly Func<int, int> _errorNumberMap;
        private readonly bool _filterConnectionString;

        public DbProvider(DbMetadata metadata, System.Data.Common.DbProviderFactory factory)
            : this(metadata, factory, null, false) { }

        internal DbProvider(DbMetadata metadata, System.Data.Common.DbProviderFactory factory, Func<int, int> errorNumberMap, bool filterConnectionString)
        {
            DbMetadata = metadata;
            _factory = factory;
            _errorNumberMap = errorNumberMap;
            _filterConnectionString = filterConnectionString;
        }

        public string ConnectionString { get; set; }
        public IDbMetadata DbMetadata { get; }

        public virtual IDbConnection CreateConnection()
        {
            DbConnection connection = _factory.CreateConnection();
            connection.ConnectionString = _filterConnectionString ? FilterConnectionString(ConnectionString) : ConnectionString;
            return connection;
        }

        /// <summary>
        /// Keeps only the settings the provider knows, so a connection string written for SQL
        /// Server ("Data Source", "Initial Catalog", "User ID", "Password" ...) opens MariaDB too.
        /// </summary>
        private string FilterConnectionString(string connectionString)
        {
            if (string.IsNullOrEmpty(connectionString)) return connectionString;
            var source = new DbConnectionStringBuilder { ConnectionString = connectionString };
            DbConnectionStringBuilder target = _factory.CreateConnectionStringBuilder();
            foreach (string key in source.Keys)
            {
                try
                {
                    target[key] = source[key];
                }
                catch (Exception e) when (e is ArgumentException || e is NotSupportedException || e is FormatException || e is InvalidCastException)
                {
                }
            }
            return target.ConnectionString;
        }

        public virtual IDbCommand CreateCommand() => _factory.CreateCommand();
        public virtual IDbDataParameter CreateParameter() => _factory.CreateParameter();
        public virtual IDbDataAdapter CreateDataAdapter() => _factory.CreateDataAdapter();

        public virtual string CreateParameterName(string name)
        {
            string prefix = DbMetadata.ParameterNamePrefix;
            return name.StartsWith(prefix, StringComparison.Ordinal) ? name : prefix + name;
        }

        public virtual string ExtractError(Exception e)
        {
            object number = e?.GetType().GetProperty("Number")?.GetValue(e, null);
            if (number == null) return null;
            int code = Convert.ToInt32(number, CultureInfo.InvariantCulture);
            if (_errorNumberMap != null) code = _errorNumberMap(code);
            return code.ToString(CultureInfo.InvariantCulture);
        }

        public virtual bool IsDataAccessException(Exception e) => e is DbException;
    }

    /// <summary>A provider that hands every call to another one, which can be changed at run time.</summary>
    public partial class DelegatingDbProvider : IDbProvider
    {
        public DelegatingDbProvider() { }
        public DelegatingDbProvider(IDbProvider targetDbProvider) { TargetDbProvider = targetDbProvider; }

        public virtual IDbProvider TargetDbProvider { get; set; }

        private IDbProvider Target => TargetDbProvider ?? throw new InvalidOperationException("The delegating DB provider has no target provider.");

        public virtual string ConnectionString
        {
            get => Target.ConnectionString;
            set => Target.ConnectionString = value;
        }

        public virtual IDbMetadata DbMetadata => Target.DbMetadata;
        public virtual IDbConnection CreateConnection() => Target.CreateConnection();
        public virtual IDbCommand CreateCommand() => Target.CreateCommand();
        public virtual IDbDataParameter CreateParameter() => Target.CreateParameter();
        public virtual IDbDataAdapter CreateDataAdapter() => Target.CreateDataAdapter();
        public virtual string CreateParameterName(string name) => Target.CreateParameterName(name);
        public virtual string ExtractError(Exception e) => Target.ExtractError(e);
        public virtual bool IsDataAccessException(Exception e) => Target.IsDataAccessException(e);
    }

    /// <summary>Makes DB providers by name.</summary>
    public static partial class DbProviderFactory
    {
        /// <summary>The appSettings key that sends a provider name to another provider.</summary>
        public const string RedirectSettingPrefix = "Spring.Data.DbProvider:";

        private static readonly string[] SqlServerNames = { "SqlServer", "SqlServer-2.0", "SqlServer-1.1", "System.Data.SqlClient" };
        private static readonly string[] MariaDbNames = { "MySqlConnector", "MySql", "MariaDB", "TSqlOnMariaDb" };

        /// <summary>MariaDB error numbers and the SQL Server numbers that mean the same.</summary>
        private static readonly Dictionary<int, int> MariaDbToSqlServer = new Dictionary<int, int>
        {
            { 1062, 2627 }, { 1586, 2627 }, { 1022, 2601 }, { 1451, 547 }, { 1452, 547 }, { 1048, 515 }, { 1406, 8152 }, { 1264, 8115 },
        };

        private static ErrorCodes SqlServerErrorCodes() => new ErrorCodes
        {
            DuplicateKeyCodes = new[] { "2601", "2627" },
            DataIntegrityViolationCodes = new[] { "544", "547", "515", "2601", "2627", "8114", "8115", "8152" },
        };

        public static IDbProvider GetDbProvider(string providerInvariantName)
        {
            if (string.IsNullOrEmpty(providerInvariantName)) throw new ArgumentException("A provider name is required.", nameof(providerInvariantName));
            string name = ConfigurationManager.AppSettings[RedirectSettingPrefix + providerInvariantName] ?? providerInvariantName;
            if (SqlServerNames.Contains(name, StringComparer.OrdinalIgnoreCase))
            {
                return new DbProvider(new DbMetadata("Microsoft SQL Server", "@", SqlServerErrorCodes()), System.Data.SqlClient.SqlClientFactory.Instance);
            }
            if (MariaDbNames.Contains(name, StringComparer.OrdinalIgnoreCase))
            {
                // Error numbers are reported as their SQL Server equivalents, so code written for
                // SQL Server's numbers (duplicate keys etc.) works unchanged.
                System.Data.Common.DbProviderFactory factory = string.Equals(name, "TSqlOnMariaDb", StringComparison.OrdinalIgnoreCase)
                    ? TSqlOnMariaDb.TSqlOnMariaDbFactory.Instance : (System.Data.Common.DbProviderFactory)MySqlConnector.MySqlConnectorFactory.Instance;
                return new DbProvider(new DbMetadata("MariaDB", "@", SqlServerErrorCodes()), factory,
                    n => MariaDbToSqlServer.TryGetValue(n, out int mapped) ? mapped : n, true);
            }
            return new DbProvider(new DbMetadata(name, "@", new ErrorCodes()), DbProviderFactories.GetFactory(name));
        }
    }
}
