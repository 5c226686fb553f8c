using Prilelia.DTO.Base.Interfaces;

namespace Prilelia.Sage200.SalesOrder.Server
{
    /// <summary>
    /// Reset comes from IReset, so a cached default can be cleared between orders.
    /// </summary>
    public interface IDefaultWarehouseProvider : IReset
    {
        /// <summary>
        /// Returns the default warehouse for the current Sales Order/Quotation
        /// No need to send incoming warehouse because it either uses the global default or populated from the current sales item
        /// This gives us a chance to override any desired sales order/Quotation defaults e.g. Check tag, department etc. 
        /// "DEFAULTFORORDERS" 
        /// </summary>
        string GetDefaultWarehouse();
        /// <summary>
        /// Returns the default warehouse for the given warehouse or if it is blank or null, uses the default
        /// "DEFAULTFORORDERS" 
        /// </summary>
        string GetDefaultWarehouse(string warehouseInCaseNull);
    }
}
