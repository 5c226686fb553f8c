// Stand-in for Spring.NET (Spring.Data): Spring.Transaction, .Support and .Interceptor: transaction
// managers over ADO.NET (AdoPlatformTransactionManager) and System.Transactions
// (TxScopeTransactionManager), TransactionTemplate, and the [Transaction] attribute with the
// interceptor that runs marked methods in a transaction.
using System;
using System.Data;
using System.Linq;
using AopAlliance.Intercept;
using Spring.Aop.Support;
using Spring.Dao;
using Spring.Data.Common;
using Spring.Data.Support;
using Spring.Transaction.Support;

namespace Spring.Transaction
{
    public enum TransactionPropagation
    {
        Required,
        Supports,
        Mandatory,
        RequiresNew,
        NotSupported,
        Never,
        Nested,
    }

    public partial interface ITransactionDefinition
    {
        TransactionPropagation PropagationBehavior { get; }
        IsolationLevel TransactionIsolationLevel { get; }
        int TransactionTimeout { get; }
        bool ReadOnly { get; }
    }

    public partial interface ITransactionStatus
    {
        bool IsNewTransaction { get; }
        bool RollbackOnly { get; }
        bool IsCompleted { get; }
        void SetRollbackOnly();
    }

    public partial interface IPlatformTransactionManager
    {
        /// <summary>Starts a transaction or joins the current one, as the definition's propagation says (null: Required).</summary>
        ITransactionStatus GetTransaction(ITransactionDefinition definition);
        void Commit(ITransactionStatus transactionStatus);
        void Rollback(ITransactionStatus transactionStatus);
    }

    [Serializable]
    public partial class TransactionException : ApplicationException
    {
        public TransactionException(string message) : base(message) { }
        public TransactionException(string message, Exception rootCause) : base(message, rootCause) { }
    }

    [Serializable]
    public partial class IllegalTransactionStateException : TransactionException
    {
        public IllegalTransactionStateException(string message) : base(message) { }
    }

    /// <summary>A transaction that joined one already running asked for rollback, so the whole transaction was rolled back.</summary>
    [Serializable]
    public partial class UnexpectedRollbackException : TransactionException
    {
        public UnexpectedRollbackException(string message) : base(message) { }
    }
}

namespace Spring.Transaction.Support
{
    public partial class DefaultTransactionDefinition : ITransactionDefinition
    {
        public DefaultTransactionDefinition() { }
        public DefaultTransactionDefinition(TransactionPropagation propagationBehavior) { PropagationBehavior = propagationBehavior; }

        public TransactionPropagation PropagationBehavior { get; set; } = TransactionPropagation.Required;
        public IsolationLevel TransactionIsolationLevel { get; set; } = IsolationLevel.ReadCommitted;
        public int TransactionTimeout { get; set; } = -1;
        public bool ReadOnly { get; set; }
    }

    public delegate object TransactionDelegate(ITransactionStatus status);

    public partial interface ITransactionCallback
    {
        object DoInTransaction(ITransactionStatus status);
    }

    /// <summary>Runs code in a transaction: committed when it returns, rolled back when it throws or sets rollback-only.</summary>
    public partial class TransactionTemplate : DefaultTransactionDefinition
    {
        public TransactionTemplate() { }
        public TransactionTemplate(IPlatformTransactionManager platformTransactionManager) { PlatformTransactionManager = platformTransactionManager; }

        public IPlatformTransactionManager PlatformTransactionManager { get; set; }

        public object Execute(ITransactionCallback action) => Execute(action.DoInTransaction);

        public object Execute(TransactionDelegate transactionMethod)
        {
            if (PlatformTransactionManager == null) throw new InvalidOperationException("The TransactionTemplate has no transaction manager.");
            ITransactionStatus status = PlatformTransactionManager.GetTransaction(this);
            object result;
            try
            {
                result = transactionMethod(status);
            }
            catch
            {
                PlatformTransactionManager.Rollback(status);
                throw;
            }
            PlatformTransactionManager.Commit(status);
            return result;
        }
    }

    /// <summary>The state of one transaction as its starter sees it.</summary>
    public partial class DefaultTransactionStatus : ITransactionStatus
    {
        internal DefaultTransactionStatus(object transaction, bool isNew, object suspended)
        {
            Transaction = transaction;
            IsNewTransaction = isNew;
            SuspendedResources = suspended;
        }

        public object Transaction { get; }
        public bool IsNewTransaction { get; }
        public bool RollbackOnly { get; private set; }
        public bool IsCompleted { get; internal set; }
        internal object SuspendedResources { get; }

        public void SetRollbackOnly() => RollbackOnly = true;
    }

    /// <summary>Propagation rules shared by the transaction managers.</summary>
    public abstract partial class AbstractPlatformTransactionManager : IPlatformTransactionManager
    {
        private static readonly DefaultTransactionDefinition Default = new DefaultTransactionDefinition();

        protected abstract object DoGetTransaction();
        protected abstract bool IsExistingTransaction(object transaction);
        protected abstract object DoBegin(ITransactionDefinition definition);
        protected abstract object DoSuspend();
        protected abstract void DoResume(object suspendedResources);
        protected abstract void DoCommit(DefaultTransactionStatus status);
        protected abstract void DoRollback(DefaultTransactionStatus status);
        protected abstract void DoSetRollbackOnly(DefaultTransactionStatus status);
        protected abstract bool IsGlobalRollbackOnly(DefaultTransactionStatus status);

        public ITransactionStatus GetTransaction(ITransactionDefinition definition)
        {
            definition = definition ?? Default;
            object existing = DoGetTransaction();
            if (IsExistingTransaction(existing))
            {
                switch (definition.PropagationBehavior)
                {
                    case TransactionPropagation.Never:
                        throw new IllegalTransactionStateException("A transaction is running, and the propagation is Never.");
                    case TransactionPropagation.NotSupported:
                        return new DefaultTransactionStatus(null, false, DoSuspend());
                    case TransactionPropagation.RequiresNew:
                        object suspended = DoSuspend();
                        try
                        {
                            return new DefaultTransactionStatus(DoBegin(definition), true, suspended);
                        }
                        catch
                        {
                            DoResume(suspended);
                            throw;
                        }
                    // Supports, Required, Mandatory and Nested all join the running transaction
                    // here, so a Nested call gets no inner transaction of its own and its rollback
                    // marks the whole outer transaction rollback-only, unlike Spring.NET, which
                    // runs it as a nested transaction or throws when the manager does not allow
                    // nesting.
                    default:
                        return new DefaultTransactionStatus(existing, false, null);
                }
            }
            switch (definition.PropagationBehavior)
            {
                case TransactionPropagation.Mandatory:
                    throw new IllegalTransactionStateException("No transaction is running, and the propagation is Mandatory.");
                case TransactionPropagation.Required:
                case TransactionPropagation.RequiresNew:
                case TransactionPropagation.Nested:
                    return new DefaultTransactionStatus(DoBegin(definition), true, null);
                default:
                    return new DefaultTransactionStatus(null, false, null);
            }
        }

        public void Commit(ITransactionStatus transactionStatus)
        {
            var status = Check(transactionStatus);
            if (status.RollbackOnly)
            {
                Rollback(status);
                return;
            }
            try
            {
                if (status.IsNewTransaction)
                {
                    if (IsGlobalRollbackOnly(status))
                    {
                        DoRollback(status);
                        throw new UnexpectedRollbackException("The transaction was rolled back because a part of it asked for rollback.");
                    }
                    DoCommit(status);
                }
            }
            finally
            {
                Complete(status);
            }
        }

        public void Rollback(ITransactionStatus transactionStatus)
        {
            var status = Check(transactionStatus);
            try
            {
                if (status.IsNewTransaction) DoRollback(status);
                else if (status.Transaction != null) DoSetRollbackOnly(status);
            }
            finally
            {
                Complete(status);
            }
        }

        private static DefaultTransactionStatus Check(ITransactionStatus transactionStatus)
        {
            var status = transactionStatus as DefaultTransactionStatus ?? throw new ArgumentException("Not a status of this transaction manager.");
            if (status.IsCompleted) throw new IllegalTransactionStateException("The transaction is already completed.");
            return status;
        }

        private void Complete(DefaultTransactionStatus status)
        {
            status.IsCompleted = true;
            if (status.SuspendedResources != null) DoResume(status.SuspendedResources);
        }
    }
}

namespace Spring.Data.Core
{
    using Spring.Transaction;

    /// <summary>
    /// Transactions over ADO.NET: a new transaction opens a connection of DbProvider, begins an
    /// ADO.NET transaction and binds both to the thread, so AdoTemplates over the same provider
    /// run their statements in it.
    /// </summary>
    public partial class AdoPlatformTransactionManager : AbstractPlatformTransactionManager
    {
        public AdoPlatformTransactionManager() { }
        public AdoPlatformTransactionManager(IDbProvider dbProvider) { DbProvider = dbProvider; }

        public IDbProvider DbProvider { get; set; }

        private IDbProvider Provider => DbProvider ?? throw new InvalidOperationException("The transaction manager has no DbProvider.");

        protected override object DoGetTransaction() => ConnectionUtils.GetBound(Provider);

        protected override bool IsExistingTransaction(object transaction) => transaction != null;

        protected override object DoBegin(ITransactionDefinition definition)
        {
            IDbConnection connection = null;
            try
            {
                connection = Provider.CreateConnection();
                connection.Open();
                IDbTransaction transaction = connection.BeginTransaction(definition.TransactionIsolationLevel);
                var holder = new ConnectionHolder(connection, transaction);
                ConnectionUtils.Bind(Provider, holder);
                return holder;
            }
            catch (Exception e)
            {
                connection?.Dispose();
                throw new CannotCreateTransactionException("Could not open an ADO.NET connection for the transaction: " + e.Message, e);
            }
        }

        protected override object DoSuspend()
        {
            ConnectionHolder holder = ConnectionUtils.GetBound(Provider);
            ConnectionUtils.Unbind(Provider);
            return holder;
        }

        protected override void DoResume(object suspendedResources) => ConnectionUtils.Bind(Provider, (ConnectionHolder)suspendedResources);

        protected override void DoCommit(Spring.Transaction.Support.DefaultTransactionStatus status)
        {
            var holder = (ConnectionHolder)status.Transaction;
            try
            {
                holder.Transaction.Commit();
            }
            finally
            {
                Release(holder);
            }
        }

        protected override void DoRollback(Spring.Transaction.Support.DefaultTransactionStatus status)
        {
            var holder = (ConnectionHolder)status.Transaction;
            try
            {
                holder.Transaction.Rollback();
            }
            finally
            {
                Release(holder);
            }
        }

        protected override void DoSetRollbackOnly(Spring.Transaction.Support.DefaultTransactionStatus status)
            => ((ConnectionHolder)status.Transaction).RollbackOnly = true;

        protected override bool IsGlobalRollbackOnly(Spring.Transaction.Support.DefaultTransactionStatus status)
            => ((ConnectionHolder)status.Transaction).RollbackOnly;

        private void Release(ConnectionHolder holder)
        {
            ConnectionUtils.Unbind(Provider);
            holder.Transaction.Dispose();
            holder.Connection.Dispose();
        }
    }

    /// <summary>
    /// Transactions over System.Transactions: a TransactionScope per new transaction, which the
    /// connections opened inside it enlist in (several databases can take part).
    /// </summary>
    public partial class TxScopeTransactionManager : AbstractPlatformTransactionManager
    {
        private sealed class ScopeHolder
        {
            public System.Transactions.TransactionScope Scope;
            public bool RollbackOnly;
        }

        [ThreadStatic]
        private static ScopeHolder _current;

        protected override object DoGetTransaction() => _current;

        protected override bool IsExistingTransaction(object transaction) => transaction != null;

        protected override object DoBegin(ITransactionDefinition definition)
        {
            var options = new System.Transactions.TransactionOptions
            {
                IsolationLevel = (System.Transactions.IsolationLevel)Enum.Parse(typeof(System.Transactions.IsolationLevel), definition.TransactionIsolationLevel.ToString()),
            };
            if (definition.TransactionTimeout > 0) options.Timeout = TimeSpan.FromSeconds(definition.TransactionTimeout);
            _current = new ScopeHolder { Scope = new System.Transactions.TransactionScope(System.Transactions.TransactionScopeOption.RequiresNew, options) };
            return _current;
        }

        protected override object DoSuspend()
        {
            ScopeHolder holder = _current;
            _current = null;
            return holder;
        }

        protected override void DoResume(object suspendedResources) => _current = (ScopeHolder)suspendedResources;

        protected override void DoCommit(Spring.Transaction.Support.DefaultTransactionStatus status)
        {
            var holder = (ScopeHolder)status.Transaction;
            _current = null;
            holder.Scope.Complete();
            holder.Scope.Dispose();
        }

        protected override void DoRollback(Spring.Transaction.Support.DefaultTransactionStatus status)
        {
            var holder = (ScopeHolder)status.Transaction;
            _current = null;
            holder.Scope.Dispose();
        }

        protected override void DoSetRollbackOnly(Spring.Transaction.Support.DefaultTransactionStatus status)
            => ((ScopeHolder)status.Transaction).RollbackOnly = true;

        protected override bool IsGlobalRollbackOnly(Spring.Transaction.Support.DefaultTransactionStatus status)
            => ((ScopeHolder)status.Transaction).RollbackOnly;
    }
}

namespace Spring.Transaction
{
    [Serializable]
    public partial class CannotCreateTransactionException : TransactionException
    {
        public CannotCreateTransactionException(string message, Exception rootCause) : base(message, rootCause) { }
    }
}

namespace Spring.Transaction.Interceptor
{
    /// <summary>Marks a method (or interface method) that runs in a transaction when called through a transactional proxy.</summary>
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Class | AttributeTargets.Interface, AllowMultiple = false, Inherited = true)]
    public partial class TransactionAttribute : Attribute, ITransactionDefinition
    {
        public TransactionAttribute() { }
        public TransactionAttribute(TransactionPropagation transactionPropagation) { TransactionPropagation = transactionPropagation; }
        public TransactionAttribute(IsolationLevel isolationLevel) { IsolationLevel = isolationLevel; }

        public TransactionAttribute(TransactionPropagation transactionPropagation, IsolationLevel isolationLevel)
        {
            TransactionPropagation = transactionPropagation;
            IsolationLevel = isolationLevel;
        }

        public TransactionPropagation TransactionPropagation { get; set; } = TransactionPropagation.Required;
        public IsolationLevel IsolationLevel { get; set; } = IsolationLevel.ReadCommitted;
        public bool ReadOnly { get; set; }
        public int Timeout { get; set; } = -1;
        /// <summary>Exception types that don't roll back (all others do).</summary>
        public Type[] NoRollbackFor { get; set; } = new Type[0];

        TransactionPropagation ITransactionDefinition.PropagationBehavior => TransactionPropagation;
        IsolationLevel ITransactionDefinition.TransactionIsolationLevel => IsolationLevel;
        int ITransactionDefinition.TransactionTimeout => Timeout;
    }

    /// <summary>Runs methods marked [Transaction] in a transaction of TransactionManager; other methods run as they are.</summary>
    public partial class TransactionInterceptor : IMethodInterceptor
    {
        public TransactionInterceptor() { }
        public TransactionInterceptor(IPlatformTransactionManager transactionManager) { TransactionManager = transactionManager; }

        public IPlatformTransactionManager TransactionManager { get; set; }

        public object Invoke(IMethodInvocation invocation)
        {
            var attribute = (TransactionAttribute)AttributeLookup.Find(typeof(TransactionAttribute), invocation.Method, invocation.TargetType, true).FirstOrDefault()
                            ?? (TransactionAttribute)Attribute.GetCustomAttribute(invocation.TargetType, typeof(TransactionAttribute), true);
            if (attribute == null) return invocation.Proceed();
            ITransactionStatus status = TransactionManager.GetTransaction(attribute);
            object result;
            try
            {
                result = invocation.Proceed();
            }
            catch (Exception e)
            {
                if (attribute.NoRollbackFor.Any(t => t.IsInstanceOfType(e))) TransactionManager.Commit(status);
                else TransactionManager.Rollback(status);
                throw;
            }
            TransactionManager.Commit(status);
            return result;
        }
    }
}
