// Stand-in for Spring.NET (Spring.Data): Spring.Data.Support connection handling. A transaction
// manager binds a connection and its ADO.NET transaction to the thread, per DB provider, and
// AdoTemplate uses that pair while it is bound; otherwise each statement opens and closes its own
// connection.
using System;
using System.Collections.Generic;
using System.Data;
using Spring.Dao;
using Spring.Data.Common;

namespace Spring.Data.Support
{
    /// <summary>A connection with its transaction (null outside a transaction).</summary>
    public partial class ConnectionHolder
    {
        public ConnectionHolder(IDbConnection connection, IDbTransaction transaction)
        {
            Connection = connection;
            Transaction = transaction;
        }

        public IDbConnection Connection { get; }
        public IDbTransaction Transaction { get; }
        /// <summary>Set when a joined transaction asked for rollback; the outer commit then rolls back.</summary>
        public bool RollbackOnly { get; set; }
    }

    public static partial class ConnectionUtils
    {
        [ThreadStatic]
        private static Dictionary<IDbProvider, ConnectionHolder> _bound;

        private static Dictionary<IDbProvider, ConnectionHolder> Bound => _bound ?? (_bound = new Dictionary<IDbProvider, ConnectionHolder>());

        public static ConnectionHolder GetBound(IDbProvider provider)
            => provider != null && Bound.TryGetValue(provider, out ConnectionHolder holder) ? holder : null;

        public static void Bind(IDbProvider provider, ConnectionHolder holder) => Bound[provider] = holder;

        public static void Unbind(IDbProvider provider) => Bound.Remove(provider);

        /// <summary>An open connection of the provider: the bound one, or a new one the caller disposes.</summary>
        public static ConnectionHolder GetConnection(IDbProvider provider, out bool isNew)
        {
            ConnectionHolder holder = GetBound(provider);
            if (holder != null)
            {
                isNew = false;
                return holder;
            }
            try
            {
                IDbConnection connection = provider.CreateConnection();
                connection.Open();
                isNew = true;
                return new ConnectionHolder(connection, null);
            }
            catch (Exception e) when (!(e is DataAccessException))
            {
                throw new CannotGetAdoConnectionException("Could not open a connection: " + e.Message, e);
            }
        }
    }
}
