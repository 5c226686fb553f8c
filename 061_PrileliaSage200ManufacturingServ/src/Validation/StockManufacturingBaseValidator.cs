/*
 * Shared base for the manufacturing tab validators. InternalValidate first requires that
 * manufacturing is enabled and that the stock DTO carries a manufacturing Sage object. It then
 * fills MessageParameters from the DTO and passes the StockItem, the manufacturing DTO and its
 * MseStockItem to ValidateManufacturingDetails. Subclasses override only that hook, and the
 * default accepts everything.
 */
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Manufacturing.Server.Support;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Stock;
using Sage.Manufacturing.BusinessObjects;
using Sage.Manufacturing.BusinessObjects.Stock;
using System;
using System.Linq;

namespace Prilelia.Sage200.Manufacturing.Server.Validation
{
    /// <summary>
    /// Basic Stock manufacturing page logic
    /// </summary>
    public abstract class StockManufacturingBaseValidator : DTOValidatorBase<StockDto>
    {
        /// <summary>
        /// Set once in the constructor and consulted on every validation.
        /// </summary>
        private IManufacturingModuleCheck _manufacturingModuleCheck;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="manufacturingModuleCheck"></param>
        protected StockManufacturingBaseValidator(IManufacturingModuleCheck manufacturingModuleCheck)
        {
            // A missing check fails at construction rather than at the first validation.
            if (manufacturingModuleCheck == null)
            {
                throw new ArgumentNullException("manufacturingModuleCheck");
            }
            _manufacturingModuleCheck = manufacturingModuleCheck;
        }

        /// <summary>
        /// Internal validation method
        /// </summary>
        /// <param name="objectToValidate"></param>
        /// <returns></returns>
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            // Both conditions raise the same exception. An item without an MseStockItem is
            // therefore treated like a disabled module, and validation throws instead of adding a
            // message and returning false.
            if (_manufacturingModuleCheck.IsManufcturingEnabled() == false ||
                objectToValidate.ManufacturingDTO.SageObject == null)
            {
                throw new Exception("Manufacturing module is not available");
            }

            var manufacturing = objectToValidate.ManufacturingDTO;

            // Rebuilt from the current DTO on every call, before the hook runs. The stock code is
            // the eleventh and last entry.
            MessageParameters = new[]
            {
                manufacturing.CostHeading,
                manufacturing.CanCancelWorksOrders,
                manufacturing.CanCancelPurchaseOrders,
                manufacturing.RecommendationLocation,
                manufacturing.ReplenishmentLocation,
                manufacturing.ApplyReorderLevelAfterMaximum,
                manufacturing.BulkIssue,
                manufacturing.Linked,
                manufacturing.MrpReplenishmentRulesType,
                manufacturing.DefaultWarehouse,
                objectToValidate.Code
            }.ToList();

            // Direct casts, so the two Sage objects must be a StockItem and an MseStockItem.
            var stockItem = (StockItem) objectToValidate.SageObject;
            var manufacturingStockItem = (MseStockItem) manufacturing.SageObject;
            // The hook's result becomes the validator's result.
            return ValidateManufacturingDetails(stockItem, manufacturing, manufacturingStockItem);
        }

        /// <summary>
        /// Validate the details from the manufacturing tab
        /// </summary>
        /// <param name="stockItem">The main stock item.</param>
        /// <param name="manufacturingDto">The manufacturing dto.</param>
        /// <param name="mseStockItem">The mfg stock item.</param>
        /// <returns></returns>
        protected virtual bool ValidateManufacturingDetails(StockItem stockItem, ManufacturingDTO manufacturingDto,
            MseStockItem mseStockItem)
        {
            // Default for a subclass with no checks of its own: there is nothing to apply, so the
            // item is valid.
            return true;
        }
    }
}
