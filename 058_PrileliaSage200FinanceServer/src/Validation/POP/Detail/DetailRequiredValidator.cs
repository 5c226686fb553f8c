/*
 * Validates a purchase order detail DTO against Sage 200 accounting objects and, as it goes,
 * copies the DTO's values onto the Sage purchase order line it wraps. InternalValidate skips
 * deleted or ignored lines and rejects a warehouse given without a code. It then picks one routine
 * by the Sage line's type: standard item, additional charge, free text or comment. Each routine
 * records failures through AddMessage keys and returns false; on success it writes item,
 * warehouse, units, quantity and description onto the Sage line, so validation changes both the
 * DTO and the Sage object. A separate public method posts a stock allocation adjustment for a
 * standard line's item.
 */
using System;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using Prilelia.Sage200.Server.Types.Interfaces;
using Sage.Accounting.Financials;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.OrderProcessing;

namespace Prilelia.Sage200.Finance.Server.Validation.POP.Detail
{
    /// <summary>
    /// Runs as the detail-level validator and mutates the line it checks, so running it twice on
    /// the same DTO re-applies values rather than only re-checking them.
    /// </summary>
    public class DetailRequiredValidator : DTOValidatorBase<PurchaseOrderDetailDTO>
    {
        #region Fields

        /// <summary>
        /// Used to look up stock units by name and item code when buying or pricing units are
        /// changed.
        /// </summary>
        private IPurchaseOrderSDAO _purchaseOrderSDAO;
        /// <summary>
        /// Resolves a stock item from the DTO's code for standard lines.
        /// </summary>
        private IStockSDAO _stockSDAO;
        /// <summary>
        /// Used only in multi-location mode, to find a named warehouse among a stock item's
        /// locations.
        /// </summary>
        private IWarehouseSDAO _warehouseSDAO;
        /// <summary>
        /// Used only by AmendStockAllocationCustomer to date the allocation adjustment.
        /// </summary>
        IDateTimeProvider _dateTimeProvider;

        #endregion

        #region Constructors

        /// <summary>
        /// All four dependencies are required; a null one throws ArgumentNullException naming that
        /// parameter, so a half-built validator cannot exist.
        /// </summary>
        public DetailRequiredValidator(IPurchaseOrderSDAO purchaseOrderSDAO, IStockSDAO stockSDAO, IWarehouseSDAO warehouseSDAO, IDateTimeProvider dateTimeProvider)
        {
            this._purchaseOrderSDAO = purchaseOrderSDAO ?? throw new ArgumentNullException("purchaseOrderSDAO");
            this._stockSDAO = stockSDAO ?? throw new ArgumentNullException("stockSDAO");
            this._warehouseSDAO = warehouseSDAO ?? throw new ArgumentNullException("warehouseSDAO");
            this._dateTimeProvider = dateTimeProvider ?? throw new ArgumentNullException("dateTimeProvider");
        }

        #endregion

        #region Protected Methods

        /// <summary>
        /// Returns true without checks or changes for lines flagged deleted or ignored; otherwise
        /// the result is that of the routine chosen for the line type.
        /// </summary>
        protected override bool InternalValidate(PurchaseOrderDetailDTO objectToValidate)
        {
            if (objectToValidate.IsDeleted || objectToValidate.IsIgnored)
            {
                return true;
            }

            // Runs before the line type is known, so a warehouse on a codeless line is rejected
            // for every line type, including free text and comment lines.
            if (String.IsNullOrWhiteSpace(objectToValidate.Code) && !String.IsNullOrWhiteSpace(objectToValidate.Warehouse))
            {
                this.AddMessage("InvalidUseOfWarehouse", (string)null);
                return false;
            }
            bool ret = true;
            try
            {
                // A line type outside the four cases leaves ret at true, so such lines pass
                // without any check.
                switch (((Sage.Accounting.POP.POPOrderReturnLine)objectToValidate.SageObject).LineType)
                {
                    case LineTypeEnum.EnumLineTypeStandard:
                        ret = ValidateStandardLine((Sage.Accounting.POP.POPStandardItemLine)objectToValidate.SageObject, objectToValidate);
                        break;
                    case LineTypeEnum.EnumLineTypeCharge:
                        ret = ValidAdditionalChargeLine((Sage.Accounting.POP.POPAdditionalChargeLine)objectToValidate.SageObject, objectToValidate);
                        break;
                    case LineTypeEnum.EnumLineTypeFreeText:
                        ret = ValidateFreeTextLine((Sage.Accounting.POP.POPFreeTextLine)objectToValidate.SageObject, objectToValidate);
                        break;
                    case LineTypeEnum.EnumLineTypeComment:
                        ret = ValidateCommentLine((Sage.Accounting.POP.POPCommentLine)objectToValidate.SageObject, objectToValidate);
                        break;
                }
            }
            catch (Sage.Accounting.Exceptions.SageAccountingException sae)
            {
                // The Sage exception text becomes the message parameter for the Generic key, so
                // errors raised while assigning values to the Sage line are reported as validation
                // failures, not thrown to the caller.
                this.MessageParameters = new string[] { sae.Message }.ToList();
                this.AddMessage("Generic", (string)null);
                return false;
            }
            return ret;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Order matters here: the item is resolved, the warehouse found and the quantity checked
        /// before anything is written to the Sage line, so a failure in those steps leaves the line
        /// untouched.
        /// </summary>
        private bool ValidateStandardLine(Sage.Accounting.POP.POPStandardItemLine standardLine, PurchaseOrderDetailDTO objectToValidate)
        {
            bool isValid = true;

            Sage.Accounting.Stock.StockItem stockItem = _stockSDAO.GetStockItem(objectToValidate.Code);

            if (stockItem == null)
            {
                this.AddMessage("InvalidCode", objectToValidate.Code);
                return false;
            }
            else
            {
                // GetWarehouse adds its own message when it returns null, so this only stops
                // without adding another.
                Sage.Accounting.Stock.WarehouseItem warehouse = GetWarehouse(objectToValidate, stockItem);
                if(warehouse == null)
                {
                    return false;
                }

                // A null quantity stays null and any other value is converted to decimal, so both
                // a missing and a zero quantity produce LineQuantityRequired.
                if(!ValidateLineQuantity(objectToValidate.LineQuantity == null ? (decimal?)null : (decimal)(objectToValidate.LineQuantity == null ? 0 : objectToValidate.LineQuantity)))
                {
                    return false;
                }

               

                if (isValid)
                {
                    // Restricts the stock item's warehouse query to the chosen warehouse's key
                    // before the item is assigned to the line.
                    stockItem.Warehouses.Query.Filters.Add(new Sage.ObjectStore.Filter("Warehouse", warehouse.WarehouseDbKey));
                   
                    standardLine.Item = stockItem;
                    

                    if (warehouse != null)
                    {
                        ((OrderStandardItemDTO)objectToValidate).WarehouseItem = warehouse;
                        standardLine.WarehouseItem = warehouse;
                    }
                    // Registers the insufficient-holding exception type as an allowable warning
                    // for this line before the item, warehouse, units and quantity are set on it.
                    Sage.Accounting.Application.AllowableWarnings.Add(standardLine, typeof(Sage.Accounting.Exceptions.StockItemHoldingInsufficientException));
                    // The second exception type is registered only when the purchase ledger
                    // records cancelled order lines.
                    if (standardLine.POPOrderReturn.POPLedger.Setting.RecordCancelledOrdLines)
                    {
                        Sage.Accounting.Application.AllowableWarnings.Add(standardLine, typeof(Sage.Accounting.Exceptions.Ex20284Exception));
                    }
                    // Must follow the assignment of standardLine.Item, because SetBuyingUnits
                    // reads the item's product group. A unit failure marks the result invalid but
                    // the remaining values are still written.
                    if (!SetBuyingUnits(objectToValidate, standardLine))
                    {
                        isValid = false;
                    }
                    standardLine.SupplierPartRef = objectToValidate.PartReference;
                    Sage.Accounting.Application.AllowableWarnings.Add(standardLine, typeof(Sage.Accounting.Exceptions.Ex20378Exception));
                    // The cast is sound here because the quantity was checked above to be neither
                    // null nor zero.
                    standardLine.LineQuantity = (decimal)objectToValidate.LineQuantity;

                    if (objectToValidate.ItemDescription != null)
                    {
                        // Applied before the blank check, so a description that is empty after
                        // replacement falls back to the stock item's text.
                        objectToValidate.ItemDescription = objectToValidate.ItemDescription.ReplaceNewLineCharacter();
                    }
                    if (!String.IsNullOrWhiteSpace(objectToValidate.ItemDescription))
                    {
                        standardLine.ItemDescription = objectToValidate.ItemDescription;
                    }
                    else
                    {
                        // Fallback order: the DTO's description, then the stock description when
                        // it is non-blank and flagged for use on documents, otherwise the stock
                        // item's name.
                        if (!String.IsNullOrWhiteSpace(stockItem.Description) && stockItem.UseDescriptionOnDocs == true)
                        {
                            standardLine.ItemDescription = stockItem.Description;
                        }
                        else
                        {
                            standardLine.ItemDescription = stockItem.Name;
                        }
                    }
                }
            }

            return isValid;
        }

        /// <summary>
        /// Resolution trace: with no warehouse on the DTO, the order's SupplyFrom is used; failing
        /// that, an item with exactly one location returns that location at once and writes its
        /// name back to the DTO.
        /// </summary>
        private Sage.Accounting.Stock.WarehouseItem GetWarehouse(PurchaseOrderDetailDTO objectToValidate, Sage.Accounting.Stock.StockItem stockItem)
        {
            Sage.Accounting.Stock.WarehouseItem warehouse = null;
            if (String.IsNullOrWhiteSpace(objectToValidate.Warehouse))
            {
                if (!String.IsNullOrWhiteSpace(objectToValidate.OrderDTO.SupplyFrom))
                {
                    objectToValidate.Warehouse = objectToValidate.OrderDTO.SupplyFrom;
                }
                else if (stockItem.Locations.Count == 1)
                {
                    warehouse = stockItem.Locations[0].WarehouseItem;
                    objectToValidate.Warehouse = warehouse.Warehouse.Name;
                    return warehouse;
                }
            }
            // Reaching this with no warehouse name in multi-location mode means neither the DTO,
            // the order nor a single location supplied one.
            if (String.IsNullOrWhiteSpace(objectToValidate.Warehouse) && stockItem.StockLedger.Setting.UseMultipleLocations == true)
            {
                this.AddMessage("WarehouseRequired", (string)null);
                return null;
            }
            if (warehouse == null)
            {
                if (stockItem.StockLedger.Setting.UseMultipleLocations == true)
                {
                    // Multi-location mode looks up the warehouse by name among those linked to
                    // this stock item.
                    warehouse = _warehouseSDAO.FindWarehouseByStockItem(objectToValidate.Warehouse, stockItem);
                }
                else
                {
                    // In single-location mode any named warehouse is ignored and the item's first
                    // location is used; an item with no locations needs a warehouse.
                    if (stockItem.Locations.Count == 0)
                    {
                        this.AddMessage("WarehouseRequired", (string)null);
                        return null;
                    }
                    warehouse = stockItem.Locations[0].WarehouseItem;
                }
                if (warehouse == null)
                {
                    // Both the warehouse name and the item code are passed as message parameters.
                    this.AddMessage("InvalidWarehouse", new string[] { objectToValidate.Warehouse, objectToValidate.Code });
                    return null;
                }
            }
            return warehouse;
        }

        /// <summary>
        /// Checks buying and pricing units independently, so one call can add both failure
        /// messages. A unit equal to the current unit's name is left alone without a lookup.
        /// </summary>
        private bool SetBuyingUnits(PurchaseOrderDetailDTO objectToValidate, Sage.Accounting.POP.POPStandardItemLine popLine)
        {
            bool isValid = true;
            if (!String.IsNullOrWhiteSpace(objectToValidate.Unit))
            {
                if ((objectToValidate.Unit ?? "") != (popLine.BuyingUnit.Unit.Name ?? "")) //Allow changing of name with UoM code changes
                {
                    // The unit is resolved for this item's code, so a unit name that exists only
                    // for other items yields InvalidBuyingUnit.
                    Sage.Accounting.Stock.StockItemUnit unit = _purchaseOrderSDAO.FindStockUnit(objectToValidate.Unit, objectToValidate.Code);
                    if (unit == null)
                    {
                        this.AddMessage("InvalidBuyingUnit", objectToValidate.Unit);
                        isValid = false;

                    }
                    else if (!popLine.Item.ProductGroup.BuyQuantsUseMultUnits)
                    {
                        this.AddMessage("CannotChangeBuyingQuantitiesUnits", objectToValidate.Code);
                        isValid = false;
                    }
                    else
                    {
                        popLine.BuyingUnit = unit;
                    }
                }
            }
            if (!String.IsNullOrWhiteSpace(objectToValidate.SellingPriceUnit))
            {
                // The DTO's SellingPriceUnit drives the line's pricing unit, checked against the
                // product group's BuyPricesUseMultUnits flag.
                if ((objectToValidate.SellingPriceUnit ?? "") != (popLine.PricingUnit.Unit.Name ?? "")) //Allow changing of name with UoM code changes
                {
                    Sage.Accounting.Stock.StockItemUnit pricingUnit = _purchaseOrderSDAO.FindStockUnit(objectToValidate.SellingPriceUnit, objectToValidate.Code);
                    if (pricingUnit == null)
                    {
                        this.AddMessage("InvalidSellingUnit", objectToValidate.SellingPriceUnit);
                        isValid = false;

                    }
                    else if (!popLine.Item.ProductGroup.BuyPricesUseMultUnits)
                    {
                        this.AddMessage("CannotChangeBuyingPriceUnits", objectToValidate.Code);
                        isValid = false;
                    }
                    else
                    {
                        popLine.PricingUnit = pricingUnit;
                    }
                }
            }

            return isValid;
        }

        /// <summary>
        /// Unlike standard lines, the quantity here is neither required nor checked for zero; a
        /// missing quantity defaults to 1.
        /// </summary>
        private bool ValidAdditionalChargeLine(Sage.Accounting.POP.POPAdditionalChargeLine additionalChargeLine, PurchaseOrderDetailDTO objectToValidate)
        {
            bool isValid = true;
            var charges = new Sage.Accounting.POP.POPAdditionalCharges();
            charges.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", objectToValidate.Code));
            var charge = charges.First;
            if (charge == null)
            {
                // The extra expression argument ties this message to the DTO's Code property.
                this.AddMessage("InvalidCode", objectToValidate.Code, x => x.Code);
                return false;
            }
            if (!objectToValidate.LineQuantity.HasValue)
            {
                // The default is written back to the DTO, so callers see the quantity actually set
                // on the Sage line.
                objectToValidate.LineQuantity = 1;
            }
            additionalChargeLine.StoredCharge = charge;
            additionalChargeLine.LineQuantity = (decimal)objectToValidate.LineQuantity.Value;
            if (objectToValidate.ItemDescription != null && !String.IsNullOrWhiteSpace(objectToValidate.ItemDescription))
            {
                additionalChargeLine.ItemDescription = objectToValidate.ItemDescription;
            }
            else
            {
                // With no usable description, the stored charge's name is used.
                additionalChargeLine.ItemDescription = additionalChargeLine.StoredCharge.Name;
            }
            return isValid;
        }

        /// <summary>
        /// Example: a blank description with a zero quantity adds both ItemDescriptionRequired and
        /// LineQuantityRequired and returns false. A description failure is held so the quantity
        /// check can still report.
        /// </summary>
        private bool ValidateFreeTextLine(Sage.Accounting.POP.POPFreeTextLine freeTextLine, PurchaseOrderDetailDTO objectToValidate)
        {
            bool isValid = true;
            if (!ValidateItemDescription(objectToValidate.ItemDescription))
            {
                isValid = false;
            }
            if (!ValidateLineQuantity(objectToValidate.LineQuantity == null ? (decimal?)null : (decimal)(objectToValidate.LineQuantity == null ? 0 : objectToValidate.LineQuantity)))
            {
                return false;
            }
            if (!isValid)
            {
                return isValid;
            }
            if (!String.IsNullOrWhiteSpace(objectToValidate.SellingPriceUnit))
            {
                // A free text line has no stock unit, so the DTO's SellingPriceUnit text is stored
                // as the buying unit description.
                freeTextLine.BuyingUnitDescription = objectToValidate.SellingPriceUnit;
            }
            freeTextLine.ItemDescription = objectToValidate.ItemDescription;
            freeTextLine.LineQuantity = (decimal)objectToValidate.LineQuantity;

            return isValid;
        }

        /// <summary>
        /// Only the description is required; quantity, units and code are not read for comment
        /// lines.
        /// </summary>
        private bool ValidateCommentLine(Sage.Accounting.POP.POPCommentLine commentLine, PurchaseOrderDetailDTO objectToValidate)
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
            if (String.IsNullOrWhiteSpace(itemDescription))
            {
                this.AddMessage("ItemDescriptionRequired", (string)null);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Rejects only null and zero; negative quantities pass.
        /// </summary>
        private bool ValidateLineQuantity(decimal? lineQuantity)
        {
            if (lineQuantity == null || lineQuantity.Value == 0) 
            {
                this.AddMessage("LineQuantityRequired", (string)null);
                return false;
            }

            return true;
        }
        #endregion
        
        /// <summary>
        /// Finds the line's stock item by code and the supplier by the order's supplier reference.
        /// It then builds a stock allocation adjustment dated today, populates its allocations and
        /// sets a new quantity of 2 on those whose description equals a fixed text, then posts it.
        /// </summary>
        public void AmendStockAllocationCustomer(Sage.Accounting.POP.POPStandardItemLine standardLine)
        {
            Sage.Accounting.Stock.StockItems stockItems = new Sage.Accounting.Stock.StockItems();
            stockItems.Query.Filters.Add(new Sage.ObjectStore.Filter("Code", standardLine.ItemCode));
            stockItems.Find();

            if (stockItems.First != null)
            {
                var stockItem = stockItems.First;

                Sage.Accounting.PurchaseLedger.Supplier supplier = Sage.Accounting.PurchaseLedger.SupplierFactory.Factory.Fetch(standardLine.POPOrderReturn.Supplier.Reference);

                if (supplier != null)
                {
                    // Disposed in the finally block, so it is released even when populating or
                    // posting throws.
                    Sage.Accounting.Stock.StockAllocationAdjustment stockAdjustment = new Sage.Accounting.Stock.StockAllocationAdjustment();
                    try
                    {
                        stockAdjustment.AdjustmentDate = _dateTimeProvider.Today;stockAdjustment.AdjustmentDescription = "adjustment";

                        stockAdjustment.StockItem = stockItem;

                        stockAdjustment.PopulateAllocations();

                        foreach (Sage.Accounting.Stock.StockAllocationAdjustmentItem stockAdjust in stockAdjustment.Allocations)
                        {
                            if (stockAdjust.AdjustmentDescription == "ABB001 - ABC123")
                            {
                                stockAdjust.NewQuantity = 2;
                            }
                        }
                        stockAdjustment.Post();
                    }
                    finally
                    {
                        stockAdjustment.Dispose();
                    }
                }
                // The supplier and stock item are disposed after the adjustment, and the stock
                // item collection at the end in every case.
                supplier?.Dispose();

                stockItem.Dispose();
            }
            stockItems.Dispose();
        }
        
    }
    
    
}
