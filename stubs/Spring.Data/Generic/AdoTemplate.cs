// Stand-in for Spring.NET (Spring.Data): Spring.Data.Generic, AdoTemplate and its callbacks. The
// template runs each statement through ADO.NET on the DB provider's connection (the thread's
// transaction connection when a transaction manager has bound one), maps rows with the caller's
// row mapper or result set extractor, and turns database errors into Spring.Dao exceptions.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Spring.Dao;
using Spring.Data.Common;
using Spring.Data.Support;

namespace Spring.Data.Generic
{
    public partial interface IRowMapper<T>
    {
        T MapRow(IDataReader reader, int rowNum);
    }

    public partial interface IResultSetExtractor<T>
    {
        T ExtractData(IDataReader reader);
    }

    public delegate T RowMapperDelegate<T>(IDataReader dataReader, int rowNum);

    public delegate T ResultSetExtractorDelegate<T>(IDataReader dataReader);

    public partial class AdoTemplate
    {
        private Type _dataReaderWrapperType;

        public AdoTemplate() { }

        public AdoTemplate(IDbProvider provider) { DbProvider = provider; }

        public IDbProvider DbProvider { get; set; }

        /// <summary>Seconds a command may run; 0 keeps the provider's default.</summary>
        public int CommandTimeout { get; set; }

        /// <summary>A reader type (IDataReaderWrapper with a parameterless constructor) that wraps each query's reader.</summary>
        public Type DataReaderWrapperType
        {
            get => _dataReaderWrapperType;
            set
            {
                if (value != null && !typeof(IDataReaderWrapper).IsAssignableFrom(value))
                {
                    throw new ArgumentException(value + " does not implement IDataReaderWrapper.");
                }
                _dataReaderWrapperType = value;
            }
        }

        /// <summary>The template for DataSet and DataTable queries, sharing this template's settings.</summary>
        public Spring.Data.Core.AdoTemplate ClassicAdoTemplate => new Spring.Data.Core.AdoTemplate(this);

        public IDbParameters CreateDbParameters() => new DbParameters(RequiredProvider);

        internal IDbProvider RequiredProvider => DbProvider ?? throw new InvalidOperationException("The AdoTemplate has no DbProvider.");

        #region Running a command

        /// <summary>Runs the action with a command on an open connection, in the bound transaction if there is one.</summary>
        internal TResult Execute<TResult>(CommandType commandType, string sql, IDbParameters parameters, string task, Func<IDbCommand, TResult> action)
        {
            IDbProvider provider = RequiredProvider;
            ConnectionHolder holder = ConnectionUtils.GetConnection(provider, out bool isNew);
            try
            {
                using (IDbCommand command = holder.Connection.CreateCommand())
                {
                    command.CommandType = commandType;
                    command.CommandText = sql;
                    if (holder.Transaction != null) command.Transaction = holder.Transaction;
                    if (CommandTimeout > 0) command.CommandTimeout = CommandTimeout;
                    DbParameters.CopyInto(parameters, command);
                    TResult result = action(command);
                    DbParameters.CopyOutputValues(parameters, command);
                    return result;
                }
            }
            catch (Exception e) when (provider.IsDataAccessException(e))
            {
                throw Translate(provider, task, sql, e);
            }
            finally
            {
                if (isNew) holder.Connection.Dispose();
            }
        }

        /// <summary>
        /// Only duplicate-key and integrity codes get their own exception here, and every other
        /// database error becomes UncategorizedAdoException, including bad SQL grammar and
        /// deadlocks. Spring.NET's error code translator maps those to their own exception types.
        /// </summary>
        internal static DataAccessException Translate(IDbProvider provider, string task, string sql, Exception e)
        {
            string code = provider.ExtractError(e);
            ErrorCodes codes = provider.DbMetadata.ErrorCodes;
            if (code != null && codes.DuplicateKeyCodes.Contains(code))
            {
                return new DuplicateKeyException(task + "; duplicate key for SQL [" + sql + "]; " + e.Message, e);
            }
            if (code != null && codes.DataIntegrityViolationCodes.Contains(code))
            {
                return new DataIntegrityViolationException(task + "; integrity violation for SQL [" + sql + "]; " + e.Message, e);
            }
            return new UncategorizedAdoException(task, sql, code, e);
        }

        private IDataReader Wrap(IDataReader reader)
        {
            if (_dataReaderWrapperType == null) return reader;
            var wrapper = (IDataReaderWrapper)Activator.CreateInstance(_dataReaderWrapperType);
            wrapper.WrappedReader = reader;
            return wrapper;
        }

        private T Query<T>(CommandType commandType, string sql, IDbParameters parameters, Func<IDataReader, T> extract)
        {
            return Execute(commandType, sql, parameters, "Query", command =>
            {
                using (IDataReader reader = command.ExecuteReader())
                {
                    return extract(Wrap(reader));
                }
            });
        }

        private static IDbParameters Single(IDbProvider provider, string name, Enum dbType, int size, object parameterValue)
        {
            var parameters = new DbParameters(provider);
            parameters.Add(name, dbType, size).Value = parameterValue ?? DBNull.Value;
            return parameters;
        }

        #endregion

        #region ExecuteScalar / ExecuteNonQuery

        public object ExecuteScalar(CommandType commandType, string sql) => ExecuteScalar(commandType, sql, (IDbParameters)null);

        public object ExecuteScalar(CommandType commandType, string sql, IDbParameters parameters)
            => Execute(commandType, sql, parameters, "ExecuteScalar", command => command.ExecuteScalar());

        public object ExecuteScalar(CommandType commandType, string sql, string parameterName, Enum dbType, int size, object parameterValue)
            => ExecuteScalar(commandType, sql, Single(RequiredProvider, parameterName, dbType, size, parameterValue));

        public int ExecuteNonQuery(CommandType commandType, string sql) => ExecuteNonQuery(commandType, sql, (IDbParameters)null);

        public int ExecuteNonQuery(CommandType commandType, string sql, IDbParameters parameters)
            => Execute(commandType, sql, parameters, "ExecuteNonQuery", command => command.ExecuteNonQuery());

        public int ExecuteNonQuery(CommandType commandType, string sql, string parameterName, Enum dbType, int size, object parameterValue)
            => ExecuteNonQuery(commandType, sql, Single(RequiredProvider, parameterName, dbType, size, parameterValue));

        #endregion

        #region Row mappers

        private static IList<T> MapRows<T>(IDataReader reader, Func<IDataReader, int, T> mapRow)
        {
            var results = new List<T>();
            int rowNum = 0;
            while (reader.Read()) results.Add(mapRow(reader, rowNum++));
            return results;
        }

        public IList<T> QueryWithRowMapper<T>(CommandType commandType, string sql, IRowMapper<T> rowMapper)
            => QueryWithRowMapper(commandType, sql, rowMapper, (IDbParameters)null);

        public IList<T> QueryWithRowMapper<T>(CommandType commandType, string sql, IRowMapper<T> rowMapper, IDbParameters parameters)
            => Query(commandType, sql, parameters, reader => MapRows(reader, rowMapper.MapRow));

        public IList<T> QueryWithRowMapper<T>(CommandType commandType, string sql, IRowMapper<T> rowMapper, string parameterName, Enum dbType, int size, object parameterValue)
            => QueryWithRowMapper(commandType, sql, rowMapper, Single(RequiredProvider, parameterName, dbType, size, parameterValue));

        public IList<T> QueryWithRowMapperDelegate<T>(CommandType commandType, string sql, RowMapperDelegate<T> rowMapperDelegate)
            => QueryWithRowMapperDelegate(commandType, sql, rowMapperDelegate, (IDbParameters)null);

        public IList<T> QueryWithRowMapperDelegate<T>(CommandType commandType, string sql, RowMapperDelegate<T> rowMapperDelegate, IDbParameters parameters)
            => Query(commandType, sql, parameters, reader => MapRows(reader, (r, n) => rowMapperDelegate(r, n)));

        #endregion

        #region Result set extractors

        public T QueryWithResultSetExtractor<T>(CommandType commandType, string sql, IResultSetExtractor<T> resultSetExtractor)
            => QueryWithResultSetExtractor(commandType, sql, resultSetExtractor, (IDbParameters)null);

        public T QueryWithResultSetExtractor<T>(CommandType commandType, string sql, IResultSetExtractor<T> resultSetExtractor, IDbParameters parameters)
            => Query(commandType, sql, parameters, resultSetExtractor.ExtractData);

        public T QueryWithResultSetExtractor<T>(CommandType commandType, string sql, IResultSetExtractor<T> resultSetExtractor, string parameterName, Enum dbType, int size, object parameterValue)
            => QueryWithResultSetExtractor(commandType, sql, resultSetExtractor, Single(RequiredProvider, parameterName, dbType, size, parameterValue));

        public T QueryWithResultSetExtractorDelegate<T>(CommandType commandType, string sql, ResultSetExtractorDelegate<T> resultSetExtractorDelegate, IDbParameters parameters)
            => Query(commandType, sql, parameters, reader => resultSetExtractorDelegate(reader));

        #endregion

        #region QueryForObject

        /// <summary>The one row the query gives, mapped; no row or several rows is an error.</summary>
        public T QueryForObject<T>(CommandType commandType, string sql, IRowMapper<T> rowMapper)
            => QueryForObject(commandType, sql, rowMapper, (IDbParameters)null);

        public T QueryForObject<T>(CommandType commandType, string sql, IRowMapper<T> rowMapper, IDbParameters parameters)
            => RequiredSingleResult(QueryWithRowMapper(commandType, sql, rowMapper, parameters));

        public T QueryForObject<T>(CommandType commandType, string sql, IRowMapper<T> rowMapper, string parameterName, Enum dbType, int size, object parameterValue)
            => RequiredSingleResult(QueryWithRowMapper(commandType, sql, rowMapper, parameterName, dbType, size, parameterValue));

        public T QueryForObjectDelegate<T>(CommandType commandType, string sql, RowMapperDelegate<T> rowMapperDelegate, IDbParameters parameters)
            => RequiredSingleResult(QueryWithRowMapperDelegate(commandType, sql, rowMapperDelegate, parameters));

        private static T RequiredSingleResult<T>(IList<T> results)
        {
            if (results.Count == 0) throw new EmptyResultDataAccessException(1);
            if (results.Count > 1) throw new IncorrectResultSizeDataAccessException(1, results.Count);
            return results[0];
        }

        #endregion
    }

    /// <summary>Base of data access objects: a DB provider and the AdoTemplate over it.</summary>
    public abstract partial class AdoDaoSupport
    {
        private AdoTemplate _adoTemplate;

        public IDbProvider DbProvider
        {
            get => _adoTemplate?.DbProvider;
            set => _adoTemplate = value == null ? null : CreateAdoTemplate(value);
        }

        public AdoTemplate AdoTemplate
        {
            get => _adoTemplate;
            set => _adoTemplate = value;
        }

        protected virtual AdoTemplate CreateAdoTemplate(IDbProvider dbProvider) => new AdoTemplate(dbProvider);

        protected IDbParametersBuilder CreateDbParametersBuilder() => new DbParametersBuilder(DbProvider);

        protected IDbParameters CreateDbParameters() => new DbParameters(DbProvider);
    }
}
