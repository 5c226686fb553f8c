namespace Prilelia.Sage200.Finance.Server.Core
{
    using Prilelia.Sage200.Finance.Server.SystemKeys;
    using Prilelia.Sage200.Server.Core;
    using Prilelia.Sage200.Types.DAO;

    using Sage.ObjectStore;

    /// <summary>
    /// The system key data access object.
    /// </summary>
    public class SystemKeyDAO : SageDAOBase, ISystemKeyDAO
    {
        /// <summary>
        /// Whether systemkeys table exists.
        /// </summary>
        private bool? _systemKeysTableExist;

        /// <summary>
        /// Initializes a new instance of the <see cref="SystemKeyDAO"/> class.
        /// </summary>
        /// <param name="daoServiceAggregate">
        /// The dao service aggregate.
        /// </param>
        public SystemKeyDAO(IDAOServiceAggregate daoServiceAggregate)
            : base(daoServiceAggregate)
        {
        }

        /// <summary>
        /// Gets the system key.
        /// </summary>
        /// <param name="key">
        /// The unique identifier for the key.
        /// </param>
        /// <returns>
        /// The system key.
        /// </returns>
        public PrileliaSystemKey GetSystemKey(string key)
        {
            // Returns the first key whose name matches, or whatever First gives for no match.
            var extendedSystemKeys = this.FilteredSystemKeys(key);
            return extendedSystemKeys.First;
        }

        PrileliaSystemKey ISystemKeyDAO.GetKey(string key)
        {
            return this.GetSystemKey(key);
        }

        /// <summary>
        /// Gets the value for string key.
        /// </summary>
        /// <param name="key">
        /// The key.
        /// </param>
        /// <returns>
        /// The system key value.
        /// </returns>
        public string GetKeyValue(string key)
        {
            var prileliaSystemKey = this.GetSystemKey(key);

            // A missing key gives null rather than throwing.
            if (prileliaSystemKey == null)
            {
                return null;
            }

            return prileliaSystemKey.KeyValue;
        }

        /// <summary>
        /// Gets the value for string key with a default value.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <param name="defaultValue">The default value.</param>
        /// <returns>The system key value.</returns>
        public string GetKeyValue(string key, string defaultValue)
        {
            var envValue = this.GetKeyValue(key);
            // An empty or whitespace value is treated the same as a missing key.
            if (string.IsNullOrWhiteSpace(envValue))
            {
                return defaultValue;
            }

            return envValue;
        }

        /// <summary>
        /// Gets whether prilelia system keys table exists.
        /// </summary>
        /// <returns>Whether prilelia system keys table exists.</returns>
        public bool SystemKeysTableExists()
        {
            // The result of the first check is cached, so a table created later is not seen by
            // this instance.
            if (_systemKeysTableExist.HasValue)
            {
                return _systemKeysTableExist.Value;
            }

            try
            {
                var filteredSystemKeys = new PrileliaSystemKeys();
                // Reading the first row is what triggers the check; an InvalidObjectException is
                // taken to mean the table does not exist.
                var unused = filteredSystemKeys.First;
                _systemKeysTableExist = true;
            }
            catch (InvalidObjectException)
            {
                _systemKeysTableExist = false;
            }

            return _systemKeysTableExist.Value;
        }

        /// <summary>
        /// Filters the system keys.
        /// </summary>
        /// <param name="key">
        /// The key.
        /// </param>
        /// <returns>
        /// The filtered list of extended system keys.
        /// </returns>
        private PrileliaSystemKeys FilteredSystemKeys(string key)
        {
            var filteredKeys = new PrileliaSystemKeys();

            // Any existing filters are cleared so that only the key name condition applies.
            filteredKeys.Query.Filters.Clear();
            filteredKeys.Query.Filters.Add(new Filter("KeyName", key));
            return filteredKeys;
        }
    }
}
