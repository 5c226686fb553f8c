// Stand-in for Spring.NET (Spring.Data): Spring.Data.Common parameters: the parameter collection
// handed to AdoTemplate and the fluent builder (Create().Name().Type().Size().Value()).
using System;
using System.Collections.Generic;
using System.Data;

namespace Spring.Data.Common
{
    public partial interface IDbParameters
    {
        int Count { get; }
        IDataParameterCollection DataParameterCollection { get; }
        IDataParameter this[string parameterName] { get; }
        IDataParameter this[int index] { get; }
        IDbDataParameter Add(string name, Enum parameterType);
        IDbDataParameter Add(string name, Enum parameterType, int size);
        IDbDataParameter AddWithValue(string name, object parameterValue);
        void SetValue(string parameterName, object parameterValue);
        object GetValue(string parameterName);
        bool Contains(string parameterName);
    }

    /// <summary>Parameters for one statement, made by the provider the statement runs on.</summary>
    public partial class DbParameters : IDbParameters
    {
        private readonly IDbProvider _provider;
        private readonly IDbCommand _holder;

        public DbParameters(IDbProvider dbProvider)
        {
            _provider = dbProvider ?? throw new ArgumentNullException(nameof(dbProvider));
            _holder = dbProvider.CreateCommand();
        }

        public int Count => _holder.Parameters.Count;

        public IDataParameterCollection DataParameterCollection => _holder.Parameters;

        public IDataParameter this[string parameterName]
        {
            get
            {
                string name = _provider.CreateParameterName(parameterName);
                if (!_holder.Parameters.Contains(name))
                {
                    throw new ArgumentException("No parameter named '" + parameterName + "'.", nameof(parameterName));
                }
                return (IDataParameter)_holder.Parameters[name];
            }
        }

        public IDataParameter this[int index] => (IDataParameter)_holder.Parameters[index];

        public bool Contains(string parameterName) => _holder.Parameters.Contains(_provider.CreateParameterName(parameterName));

        internal IDbDataParameter AddParameter(string name)
        {
            IDbDataParameter parameter = _provider.CreateParameter();
            parameter.ParameterName = _provider.CreateParameterName(name);
            _holder.Parameters.Add(parameter);
            return parameter;
        }

        public IDbDataParameter Add(string name, Enum parameterType) => Add(name, parameterType, 0);

        public IDbDataParameter Add(string name, Enum parameterType, int size)
        {
            IDbDataParameter parameter = AddParameter(name);
            SetType(parameter, parameterType);
            if (size > 0) parameter.Size = size;
            return parameter;
        }

        public IDbDataParameter AddWithValue(string name, object parameterValue)
        {
            IDbDataParameter parameter = AddParameter(name);
            parameter.Value = parameterValue ?? DBNull.Value;
            return parameter;
        }

        public void SetValue(string parameterName, object parameterValue) => this[parameterName].Value = parameterValue ?? DBNull.Value;

        public object GetValue(string parameterName) => this[parameterName].Value;

        /// <summary>System.Data.DbType sets DbType; a provider's own type enum sets the property of that enum's name.</summary>
        internal static void SetType(IDataParameter parameter, Enum parameterType)
        {
            if (parameterType == null) return;
            if (parameterType is DbType dbType)
            {
                parameter.DbType = dbType;
                return;
            }
            // The stub finds the property to set by the name of the enum's type. Spring.NET takes
            // it from the provider's metadata, its parameter type property, so the two differ when
            // that property is named differently from the enum.
            System.Reflection.PropertyInfo property = parameter.GetType().GetProperty(parameterType.GetType().Name);
            if (property == null) throw new ArgumentException("Parameters of " + parameter.GetType() + " take no " + parameterType.GetType() + ".");
            property.SetValue(parameter, parameterType, null);
        }

        /// <summary>Copies the parameters into the command that runs (a parameter belongs to one command at a time).</summary>
        internal static void CopyInto(IDbParameters parameters, IDbCommand command)
        {
            if (parameters == null) return;
            foreach (IDataParameter parameter in parameters.DataParameterCollection)
            {
                IDataParameter copy = parameter is ICloneable cloneable ? (IDataParameter)cloneable.Clone() : parameter;
                if (copy.Value == null || (copy.Value is System.Data.SqlTypes.INullable sqlValue && sqlValue.IsNull)) copy.Value = DBNull.Value;
                command.Parameters.Add(copy);
            }
        }

        /// <summary>Copies the values of output parameters back after the command ran.</summary>
        internal static void CopyOutputValues(IDbParameters parameters, IDbCommand command)
        {
            if (parameters == null) return;
            foreach (IDataParameter parameter in parameters.DataParameterCollection)
            {
                if (parameter.Direction == ParameterDirection.Input) continue;
                parameter.Value = ((IDataParameter)command.Parameters[parameter.ParameterName]).Value;
            }
        }
    }

    /// <summary>Sets up one parameter; every call returns the same configurer.</summary>
    public partial interface IDbParameterConfigurer
    {
        IDbParameterConfigurer Name(string name);
        IDbParameterConfigurer Type(Enum dbType);
        IDbParameterConfigurer Size(int size);
        IDbParameterConfigurer Value(object value);
        IDbParameterConfigurer Direction(ParameterDirection direction);
        IDbParameterConfigurer Precision(byte precision);
        IDbParameterConfigurer Scale(byte scale);
    }

    public partial interface IDbParametersBuilder
    {
        IDbParameterConfigurer Create();
        IDbParameters GetParameters();
    }

    /// <summary>Builds parameters one by one: Create() adds a parameter, the configurer sets it up.</summary>
    public partial class DbParametersBuilder : IDbParametersBuilder
    {
        private readonly DbParameters _parameters;
        private readonly IDbProvider _provider;

        public DbParametersBuilder(IDbProvider dbProvider)
        {
            _provider = dbProvider;
            _parameters = new DbParameters(dbProvider);
        }

        public IDbParameterConfigurer Create()
        {
            IDbDataParameter parameter = _provider.CreateParameter();
            parameter.Value = DBNull.Value;
            _parameters.DataParameterCollection.Add(parameter);
            return new Configurer(parameter, _provider);
        }

        public IDbParameters GetParameters() => _parameters;

        private sealed class Configurer : IDbParameterConfigurer
        {
            private readonly IDbDataParameter _parameter;
            private readonly IDbProvider _provider;

            public Configurer(IDbDataParameter parameter, IDbProvider provider)
            {
                _parameter = parameter;
                _provider = provider;
            }

            public IDbParameterConfigurer Name(string name)
            {
                _parameter.ParameterName = _provider.CreateParameterName(name);
                return this;
            }

            public IDbParameterConfigurer Type(Enum dbType)
            {
                DbParameters.SetType(_parameter, dbType);
                return this;
            }

            public IDbParameterConfigurer Size(int size)
            {
                _parameter.Size = size;
                return this;
            }

            public IDbParameterConfigurer Value(object value)
            {
                _parameter.Value = value ?? DBNull.Value;
                return this;
            }

            public IDbParameterConfigurer Direction(ParameterDirection direction)
            {
                _parameter.Direction = direction;
                return this;
            }

            public IDbParameterConfigurer Precision(byte precision)
            {
                _parameter.Precision = precision;
                return this;
            }

            public IDbParameterConfigurer Scale(byte scale)
            {
                _parameter.Scale = scale;
                return this;
            }
        }
    }
}
