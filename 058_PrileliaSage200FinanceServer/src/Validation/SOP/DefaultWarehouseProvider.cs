/*
 * Reads the sales order default warehouse from a system key through the injected DAO. One overload
 * passes a fallback value for when the key is missing, and the provider keeps no state of its own
 * beyond that DAO.
 */
using System;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP
{
    public class DefaultWarehouseProvider : IDefaultWarehouseProvider, IReset
    {
        public const string DEFAULT_WAREHOUSE_KEY = "SOPDefaultWarehouse";

        private readonly ISystemKeyDAO _systemKeyDao;

        public DefaultWarehouseProvider(ISystemKeyDAO systemKeyDao)
        {
            _systemKeyDao = systemKeyDao ?? throw new ArgumentNullException("systemKeyDao");
        }

        public string GetDefaultWarehouse()
        {
            return _systemKeyDao.GetKeyValue(DEFAULT_WAREHOUSE_KEY);
        }

        /// <summary>
        /// A missing key returns the warehouse given.
        /// </summary>
        public string GetDefaultWarehouse(string warehouseInCaseNull)
        {
            return _systemKeyDao.GetKeyValue(DEFAULT_WAREHOUSE_KEY, warehouseInCaseNull);
        }

        /// <summary>
        /// Nothing is cleared here because the only field is the injected DAO, which is set once in
        /// the constructor.
        /// </summary>
        public void Reset()
        {
          
        }
    }
}
