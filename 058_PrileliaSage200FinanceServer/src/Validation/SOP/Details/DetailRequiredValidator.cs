/*
 * Checks a sales order item DTO and copies its values onto the matching Sage SOP line object: a
 * standard stock line, an additional charge line, a free text line or a comment line. Each
 * line-type method looks up what it needs, calls AddMessage against the offending DTO property for
 * each failure, and writes to the line only after every check has passed. Warehouse lookups for
 * standard lines go through a per-instance cache keyed by warehouse and stock code, which Reset
 * empties. A separate public method posts a stock allocation adjustment for the customer on a
 * standard line's order.
 */
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using Application = Sage.Accounting.Application;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    /// <summary>
    /// Validator for one sales order item DTO; messages are raised through the base class's
    /// AddMessage and point at the DTO property that failed.
    /// </summary>
    public class DetailRequiredValidator : DTOValidatorBase<SalesOrderItemDTO>
    {
        private readonly IStockSDAO _stockSDAO;
        private readonly IWarehouseSDAO _warehouseSDAO;
        private readonly IDateTimeProvider _dateTimeprovider;

        #region Warehouse cache

        /// <summary>
        /// Keys are the warehouse name joined directly to the stock item code, for example "MAIN"
        /// and "A100" giving "MAINA100"; only lookups that found a warehouse are stored.
        /// </summary>
        private readonly Dictionary<string, WarehouseItem> _warehousesCache = new Dictionary<string, WarehouseItem>();
        #endregion

        /// <summary>
        /// All three dependencies are required; a null argument throws ArgumentNullException before
        /// the validator can be used.
        /// </summary>
        public DetailRequiredValidator(IStockSDAO stockSDAO,
             IWarehouseSDAO warehouseSDAO, IDateTimeProvider dateTimeprovider)
        {
            _stockSDAO = stockSDAO ?? throw new ArgumentNullException(nameof(stockSDAO));
            _warehouseSDAO = warehouseSDAO ?? throw new ArgumentNullException(nameof(warehouseSDAO));
            _dateTimeprovider = dateTimeprovider ?? throw new ArgumentNullException(nameof(dateTimeprovider));
        }

        /// <summary>
        /// Returns true without checking anything itself; the field checks live in the
        /// line-specific methods below.
        /// </summary>
        protected override bool InternalValidate(SalesOrderItemDTO objectToValidate)
        {
            return true;
        }

        /// <summary>
        /// Requires a stock item that exists for the DTO code; an unknown code ends validation at
        /// once with InvalidCode.
        /// </summary>
        private bool ValidateStandardLine(SOPStandardItemLine standardLine, SalesOrderItemDTO objectToValidate)
        {
            bool allIsValid = true;

            var item = _stockSDAO.GetStockItem(objectToValidate.Code);
            if (item == null)
            {
                AddMessage("InvalidCode", c => c.Code);
                return false;
            }

            //Check Warehouse            
            WarehouseItem warehouseItem = null;
            // Warehouse is resolved in order: the DTO's own value, then the order's SupplyFrom,
            // then the item's only location when it has exactly one; otherwise WarehouseRequired
            // is raised.
            if (string.IsNullOrWhiteSpace(objectToValidate.Warehouse))
            {
                if (!string.IsNullOrWhiteSpace(objectToValidate.OrderDTO.SupplyFrom))
                {
                    objectToValidate.Warehouse = objectToValidate.OrderDTO.SupplyFrom;
                }
                else if (item.Locations.Count == 1)
                {
                    // In the single-location case the warehouse item is already known, so the
                    // lookup by name further down is skipped.
                    warehouseItem = item.Locations[0].WarehouseItem;
                    objectToValidate.Warehouse = warehouseItem.Warehouse.Name;
                }
                else
                {
                    AddMessage("WarehouseRequired", c => c.Warehouse);
                    allIsValid = false;
                }
            }

            // Quantity is checked even when the warehouse is missing, so both messages can be
            // reported in one pass.
            if (!ValidateLineQuantity((decimal?)objectToValidate.LineQuantity))
            {
                allIsValid = false;
            }

            if (!allIsValid)
                return allIsValid;

            // Reached when the warehouse name came from the DTO or from SupplyFrom, so it still
            // has to be matched to a warehouse holding this stock item.
            if (warehouseItem == null)
            {
                //Get the warehouse
                warehouseItem = GetWarehouse(objectToValidate.Warehouse, item);
                if (warehouseItem == null)
                {
                    AddMessage("InvalidWarehouse", new[] { objectToValidate.Code, objectToValidate.Warehouse }, c => c.Warehouse);
                    return false;
                }
            }

            // The line is changed only from here on, so a DTO that fails any check leaves the line
            // untouched.
            standardLine.Item = item;
            standardLine.WarehouseItem = warehouseItem;

            //prepare the SOPLine for with standard Sage SOP
            Application.AllowableWarnings.Add(standardLine, typeof(StockItemHoldingInsufficientException));

            // Besides the insufficient-holding warning registered above, the Ex20284Exception
            // warning is allowed for this line only when the ledger setting records cancelled
            // order lines.
            if (standardLine.SOPOrderReturn.SOPLedger.Setting.RecordCancelledOrdLines)
            {
                Application.AllowableWarnings.Add(standardLine, typeof(Ex20284Exception));
            }

            // LineQuantity was checked above to be non-null and non-zero, so the cast has a value;
            // negative quantities are not rejected.
            standardLine.LineQuantity = (decimal)objectToValidate.LineQuantity;
            // Description falls back from the DTO value to the stock item's description, then to
            // the stock item's name.
            if (!string.IsNullOrWhiteSpace(objectToValidate.ItemDescription))
            {
                standardLine.ItemDescription = objectToValidate.ItemDescription;
            }
            else if (!string.IsNullOrWhiteSpace(standardLine.Item.Description))
            {
                standardLine.ItemDescription = standardLine.Item.Description;
            }
            else
            {
                standardLine.ItemDescription = standardLine.Item.Name;
            }

            return allIsValid;
        }

        /// <summary>
        /// Looks up the additional charge by the DTO code and takes the first match; no match
        /// raises InvalidCode and leaves the line unchanged.
        /// </summary>
        private bool ValidAdditionalChargeLine(SOPAdditionalChargeLine additionalChargeLine, SalesOrderItemDTO objectToValidate)
        {
            bool allIsValid = true;

            SOPAdditionalCharges additionalCharges = new SOPAdditionalCharges();
            additionalCharges.Query.Filters.Add(new Filter("Code", objectToValidate.Code));
            SOPAdditionalCharge additionalCharge = additionalCharges.First;
            if (additionalCharge == null)
            {
                AddMessage("InvalidCode", c => c.Code);
                allIsValid = false;
            }

            if (!allIsValid)
                return allIsValid;

            additionalChargeLine.StoredCharge = additionalCharge;
            // A blank DTO description falls back to the stored charge's name.
            if (objectToValidate.ItemDescription != null && !string.IsNullOrWhiteSpace(objectToValidate.ItemDescription))
            {
                additionalChargeLine.ItemDescription = objectToValidate.ItemDescription;
            }
            else
            {
                additionalChargeLine.ItemDescription = additionalChargeLine.StoredCharge.Name;
            }

            return allIsValid;
        }

        /// <summary>
        /// A missing description is recorded but the quantity is still checked, so both messages
        /// can appear; a bad quantity returns straight away.
        /// </summary>
        private bool ValidateFreeTextLine(SOPFreeTextLine freeTextLine, SalesOrderItemDTO objectToValidate)
        {
            bool allIsValid = true;

            if (!ValidateItemDescription(objectToValidate.ItemDescription))
            {
                allIsValid = false;
            }

            if (!ValidateLineQuantity((decimal?)objectToValidate.LineQuantity))
            {
                return false;
            }

            if (!allIsValid)
                return allIsValid;

            freeTextLine.ItemDescription = objectToValidate.ItemDescription;
            freeTextLine.LineQuantity = (decimal)objectToValidate.LineQuantity;


            return allIsValid;
        }

        /// <summary>
        /// Comment lines need only a non-blank description, which is copied as given.
        /// </summary>
        private bool ValidateCommentLine(SOPCommentLine commentLine, SalesOrderItemDTO objectToValidate)
        {
            if (!ValidateItemDescription(objectToValidate.ItemDescription))
            {
                return false;
            }
            commentLine.ItemDescription = objectToValidate.ItemDescription;

            return true;
        }

        private bool ValidateItemDescription(string itemDescription)
        {
            if (string.IsNullOrWhiteSpace(itemDescription))
            {
                AddMessage("ItemDescriptionRequired", c => c.ItemDescription);
                return false;
            }
            return true;
        }
        /// <summary>
        /// Null and zero fail, for example 0.0m raises LineQuantityRequired, while -1 passes.
        /// </summary>
        private bool ValidateLineQuantity(decimal? lineQuantity)
        {
            if (lineQuantity == null || lineQuantity == 0.0m)
            {
                AddMessage("LineQuantityRequired", c => c.LineQuantity);
                return false;
            }
            return true;
        }

        
        /// <summary>
        /// Finds the stock item by the line's item code and fetches the customer by the order's
        /// customer reference; if either is absent nothing is posted.
        /// </summary>
        public void AmendStockAllocationCustomer(SOPStandardItemLine standardLine)
        {
            { 
                using(var stocks = new StockItems()){
                    stocks.Query.Filters.Add(new Filter("Code", standardLine.ItemCode));
                    stocks.Find();
                    if (stocks.First != null)
                    {
                        using (var stock = (StockItem)stocks.First)
                        {
                            using (var customer = (Customer)Sage.Accounting.SalesLedger.CustomerFactory.Factory.Fetch(standardLine.SOPOrderReturn.Customer.Reference))
                            {
                                if (customer != null)
                                {
                                    using (var adj = new StockAllocationAdjustment())
                                    {
                                        try
                                        {
                                            // Takes only the date part of the provider's current
                                            // time, so the adjustment carries no time of day.
                                            adj.AdjustmentDate = _dateTimeprovider.Now.Date;
                                            adj.AdjustmentDescription = "adjustment";
                                            adj.Customer = customer;
                                            adj.StockItem = stock;
                                            // Allocations is filled here and must be populated
                                            // before the loop can change any quantities.
                                            adj.PopulateAllocations();

                                            foreach (StockAllocationAdjustmentItem item in adj.Allocations)
                                            {
                                                // Only allocations whose description equals this
                                                // exact text get a new quantity of 2; all others are
                                                // posted unchanged.
                                                if (item.AdjustmentDescription == "ABB001 - ABC123") item.NewQuantity = 2;
                                            }
                                            // Any exception from setting up or posting the
                                            // adjustment is caught and dropped, so callers get no
                                            // sign of whether the post succeeded.
                                            adj.Post();
                                        }
                                        catch (Exception)
                                        {

                                        }
                                        
                                    }
                                }
                            }
                        }
                    }
                }
            }
        }

        #region Warehouse cache
        //Add cache section to avoid too many database access 

        private WarehouseItem GetWarehouse(string code, StockItem stockItem)
        {
            // A cached hit returns the same WarehouseItem instance found earlier in this
            // validator's lifetime without calling the DAO.
            if (_warehousesCache.ContainsKey(code + stockItem.Code))
            {
                return _warehousesCache[code + stockItem.Code];
            }

            var warehouseItem = _warehouseSDAO.FindWarehouseByStockItem(code, stockItem);

            // Failed lookups are not cached, so a repeated unknown warehouse calls the DAO each
            // time.
            if (warehouseItem != null)
            {
                _warehousesCache.Add(code + stockItem.Code, warehouseItem);
            }

            return warehouseItem;

        }

        /// <summary>
        /// Clears cached warehouses so that the next validation run looks them up again from the
        /// DAO.
        /// </summary>
        public override void Reset()
        {
            _warehousesCache.Clear();
        }
        #endregion
    }
}
