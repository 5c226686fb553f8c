using System;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Core;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Handles the default warehouse for sales orders
    /// </summary>
    public class DefaultWarehouseProvider : IDefaultWarehouseProvider, IReset
    {
        /// <summary>
        ///     Key used by SOP to retrieve Default Warehouse from System Key.
        /// </summary>
        public const string DEFAULT_WAREHOUSE_KEY = "SOPDefaultWarehouse";

        /// <summary>
        /// Must be set before either GetDefaultWarehouse overload is called, or the call throws
        /// NullReferenceException.
        /// </summary>
        private ISystemKeyDAO _systemKeyDao;

        /// <summary>
        ///     Provides the SystemKeyDAO to be used.
        /// </summary>
        public ISystemKeyDAO SystemKeyDAO
        {
            get { return _systemKeyDao; }
            set { _systemKeyDao = value; }
        }

        /// <summary>
        ///     Retrieves the Default Warehouse.
        /// </summary>
        /// <returns>String containing Warehouse Code.</returns>
        public string GetDefaultWarehouse()
        {
            return SystemKeyDAO.GetKeyValue(DEFAULT_WAREHOUSE_KEY);
        }

        /// <summary>
        /// Retrieves the Default Warehouse.
        /// </summary>
        /// <param name="warehouseInCaseNull">Warehouse code returned when the key has no value.</param>
        /// <returns>String containing Warehouse Code.</returns>
        public string GetDefaultWarehouse(string warehouseInCaseNull)
        {
            // When the key has no value, the given warehouse is returned.
            return SystemKeyDAO.GetKeyValue(DEFAULT_WAREHOUSE_KEY, warehouseInCaseNull);
        }

        /// <summary>
        /// Lazy shared instance with no locking, so two threads arriving at the same time can each
        /// create one.
        /// </summary>
        private static IDefaultWarehouseProvider _instance;

        /// <summary>
        /// Gets the instance of the default warehouse provider
        /// </summary>
        public static IDefaultWarehouseProvider GetInstance
        {
            get
            {
                // The instance is created without a SystemKeyDAO, so callers must assign one
                // before use.
                if (_instance == null)
                {
                     _instance = new DefaultWarehouseProvider();
                }
                return _instance;
            }
        }

        /// <summary>
        /// Resets the instance.
        /// </summary>
        public void Reset()
        {
        }
    }
}
