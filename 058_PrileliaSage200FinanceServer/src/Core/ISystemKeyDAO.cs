using Prilelia.Sage200.Finance.Server.SystemKeys;

namespace Prilelia.Sage200.Finance.Server.Core
{
    public interface ISystemKeyDAO
    {
        /// <summary>
        /// Unlike the two-argument overload, this one has no fallback value for a missing key.
        /// </summary>
        string GetKeyValue(string key);

        /// <summary>
        /// <param name="key"/>
        /// <param name="defaultValue">The default value to be returned for instances such as where no system key exists for the key value</param>
        /// </summary>
        /// <returns>The value of the key or the default value</returns>
        /// <exception cref="System.ArgumentOutOfRangeException">In the case that more than 1 record was returned for the specfied key</exception>
        /// <exception cref="System.Data.DataException">Database exceptions</exception>
        string GetKeyValue(string key, string defaultValue);

        /// <summary>
        /// <param name="key"/>
        /// </summary>
        /// <returns>The key that matches,Null if no record was found</returns>
        /// <exception cref="System.ArgumentOutOfRangeException">In the case that more than 1 record was returned for the specfied key</exception>
        /// <exception cref="System.Data.DataException">Database exceptions</exception>
        PrileliaSystemKey GetKey(string key);

        /// <exception cref="System.Data.SqlClient.SqlException">Unknown if the query failed</exception>
        /// <returns>True if the system keys table exists, false otherwise</returns>
        bool SystemKeysTableExists();
    }
}
