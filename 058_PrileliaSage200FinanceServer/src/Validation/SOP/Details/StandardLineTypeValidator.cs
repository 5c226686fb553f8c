/*
 * Validates a normal sales order line DTO and copies its values onto the Sage standard item line
 * held in the DTO's SageObject. ValidateLine runs fixed steps in order: fulfilment, stock item and
 * warehouse, quantity, description, units, tax, prices, discount, warehouse name, dates, picking
 * and despatch, nominal. A failed stock/warehouse or quantity step returns at once, while other
 * failures only mark the result false. Only if every step succeeds are line values recalculated
 * and the line confirmed, retrying after purchase-order shortfall warnings are accepted. Accepted
 * warnings are registered in Application.AllowableWarnings, and OnWarningIgnored flags lines that
 * need a purchase order.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Enums;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.SOP;
using Prilelia.Sage200.Finance.Server.SOP.Customisation;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server.Types;
using Sage.Accounting;
using Sage.Accounting.Stock;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SOP;

namespace Prilelia.Sage200.Finance.Server.Validation.SOP.Details
{
    public class StandardLineTypeValidator : FreeTextLineTypeValidator<SalesOrderItemDTO>
    {
        private readonly IStockSDAO _stockSDAO;
        private readonly IWarehouseSDAO _warehouseSDAO;
        private readonly IDefaultWarehouseProvider _defaultWarehouseProvider;
        private readonly SOPStandardCustomisationDAO _sopStandardCustomisationDAO;

        public override bool IsCritical => true;

        public StandardLineTypeValidator(IValidatorServiceAggregate validatorServiceAggregate,
                                         ISOPDAOBase sopdaoBase, ITaxCodesAndTypesSDAO taxSdao, 
                                         IStockSDAO stockSDAO, IWarehouseSDAO warehouseSDAO, IDefaultWarehouseProvider defaultWarehouseProvider,
                                         SOPStandardCustomisationDAO sopStandardCustomisationDao)
            : base(validatorServiceAggregate, sopdaoBase, taxSdao)
        {
            // Every dependency is required; a null argument fails construction rather than failing
            // later during validation.
            _stockSDAO = stockSDAO ?? throw new ArgumentNullException(nameof(stockSDAO));
            _warehouseSDAO = warehouseSDAO ?? throw new ArgumentNullException(nameof(warehouseSDAO));
            _defaultWarehouseProvider = defaultWarehouseProvider ?? throw new ArgumentNullException(nameof(defaultWarehouseProvider));
            _sopStandardCustomisationDAO = sopStandardCustomisationDao ?? throw new ArgumentNullException(nameof(sopStandardCustomisationDao));
        }

        protected override LineType ValidatorFor => LineType.Normal;

        /// <summary>
        /// Returns false as soon as the stock item, warehouse or quantity cannot be set, because
        /// later steps read standardLine.Item; other failures are collected in result so more
        /// messages can be reported in one pass.
        /// </summary>
        protected override bool ValidateLine(SalesOrderItemDTO salesOrderItem)
        {
            var result = true;
            // Reset for each line so message parameters from an earlier call are not reused.
            MessageParameters = new List<string>();

            // Both casts assume the SageObject properties were already filled with these Sage
            // types; any other type throws InvalidCastException.
            var standardLine = (SOPStandardItemLine)salesOrderItem.SageObject;
            var sopOrder = (SOPOrderReturn)salesOrderItem.OrderDTO.SageObject;
            // In Patch mode insufficient-holding exceptions are accepted for this line before any
            // property is assigned.
            if (ValidationMode == ValidationMode.Patch)
                Application.AllowableWarnings.Add(standardLine, typeof(StockItemHoldingInsufficientException));

            //Validate the Fulfilment before anything else
            if (!ValidateFulfilment(standardLine, salesOrderItem, sopOrder))
                result = false;

            // Must run after ValidateFulfilment, which may default a blank Fulfilment to Stock;
            // this step reads that value to decide whether a warehouse is needed.
            if (!PopulateStockItemAndWarehouse(standardLine, salesOrderItem))
                return false;
            if (!PopulateQuantity(standardLine, salesOrderItem))
                return false;

            PopulateItemDescription(standardLine, salesOrderItem);

            // When a Unit is given, PopulateUnits sets the selling and pricing units and then runs
            // PopulateQuantity again, so LineQuantity is re-applied after the unit change.
            if (!PopulateUnits(standardLine, salesOrderItem, sopOrder))    // & Qty
                result = false;

            if (!PopulateTaxCode(standardLine, salesOrderItem))
                result = false;

            if (!PopulatePrices(sopOrder, standardLine, salesOrderItem))
                result = false;

            if (!PopulateDiscount(sopOrder, standardLine, salesOrderItem))
                result = false;

            // For non-stock fulfilment the warehouse was set to null while the stock item was
            // populated, so this block runs only for a named warehouse on an order that is not a
            // quotation.
            if (!string.IsNullOrWhiteSpace(salesOrderItem.Warehouse) && !(salesOrderItem.OrderDTO is QuotationDTO))
            {
                var itemWarehouse = standardLine.WarehouseItem.Warehouse;
                itemWarehouse.Name = salesOrderItem.Warehouse;
            }

            PopulateDates(standardLine, salesOrderItem);

            PopulatePickingListAndDespatchNote(standardLine, salesOrderItem);

            if(!SetNominalSpecification(salesOrderItem,standardLine))
                result = false;
            //Recalculated the values when everything is good so that the values calculated will be right
            if (result) 
                standardLine.RecalculateValues();

            if (result)
            {
                // Confirm is tried in a loop: on either shortfall exception the user is asked
                // through IgnoreWarning; accepting registers the exception as allowable and tries
                // again, declining ends the loop while result stays true.
                var retry = true;
                while (retry) //this is where we retry sometimes
                {
                    try
                    {
                        standardLine.Confirm();
                        retry = false;
                    }
                    catch (Ex21098Exception)
                    {
                        //793 Remember that this SOP order was confirmed when quantity of o/s PO is not sufficient to cover the quantity to be allocated to this SOP order. %d units of stock needs to be purchased for this SOP order.
                        var options =
                            new WarningOption[]
                            {
                                new WarningOption("Yes", "Yes"),
                                new WarningOption("No", "No")
                            }.ToList();
                        // The warning parameter is the current allocation, e.g. "5" when five
                        // stock units are still to be allocated.
                        if (IgnoreWarning(salesOrderItem, "POSetToBeGenerated", new[] {standardLine.StockUnitToAllocateQuantity.ToString()}, options))

                        {
                            Application.AllowableWarnings.Add(standardLine, typeof(Ex21098Exception));
                            // GeneratePOForThisLine is set by OnWarningIgnored when "No" or no
                            // option was chosen; the allocation is then zeroed before the retry,
                            // and in every accepted case the whole order is marked to generate a
                            // purchase order.
                            if (salesOrderItem.GeneratePOForThisLine)
                            {
                                standardLine.StockUnitToAllocateQuantity = 0.0M;
                            }
                            ((SalesOrderDTOBase)salesOrderItem.OrderDTO).GeneratePO = true;
                        }
                        else
                        {
                            retry = false;
                        }
                        //This message will appear when the user has not specified a PO quantity to allocate.
                        //It is primarily used to be certain that items are on order prior to confirming the Sales Order.
                    }
                    catch (Ex21097Exception)
                    {
                        //794 This SOP order was confirmed when quantity of o/s PO is not sufficient to cover the allocation quantity of this SOP order. %d units of stock needs to be purchased for this SOP order.
                        var options =
                            new WarningOption[]
                            {
                                new WarningOption("Yes", "Yes"),
                                new WarningOption("No", "No")
                            }.ToList();
                        if (IgnoreWarning(salesOrderItem, "POSetToBeGenerated", new[] { standardLine.StockUnitToAllocateQuantity.ToString() }, options))

                        {
                            // Same handling as the other shortfall exception: accept, optionally
                            // zero the allocation, mark the order for PO generation and retry
                            // Confirm.
                            Application.AllowableWarnings.Add(standardLine, typeof(Ex21097Exception));
                            if (salesOrderItem.GeneratePOForThisLine)
                            {
                                standardLine.StockUnitToAllocateQuantity = 0.0M;
                            }
                            ((SalesOrderDTOBase)salesOrderItem.OrderDTO).GeneratePO = true;
                        }
                        else
                        {
                            retry = false;
                        }
                    }
                }
            }
            return result;
        }


        /// <summary>
        /// A null choice is treated the same as "No"; any other option leaves GeneratePOForThisLine
        /// unchanged, and the confirm loop reads it to decide whether to zero the allocation.
        /// </summary>
        protected override void OnWarningIgnored(WarningOption optionChosen, WarningMessageDTO warning,
            SalesOrderItemDTO objectToValidate)
        {
            if (optionChosen == null || optionChosen.Id == "No") //means that the user wants to add PO
            {
                objectToValidate.GeneratePOForThisLine = true;
            }
        }

        /// <summary>
        /// Sets the line quantity from the DTO, turning an insufficient-holding exception into a
        /// user warning, then applies allocation for orders that are not quotations.
        /// </summary>
        private bool PopulateQuantity(SOPStandardItemLine standardLine, SalesOrderItemDTO objectToValidate)
        {
            var result = true;
            // When the ledger records cancelled order lines, this exception is accepted for the
            // line before the quantity is assigned.
            if (standardLine.SOPOrderReturn.SOPLedger.Setting.RecordCancelledOrdLines)
            {
                Application.AllowableWarnings.Add(standardLine, typeof(Ex20284Exception));//: Remember that the Order Quantity for this  
            }
            try
            {
                standardLine.LineQuantity = (decimal)objectToValidate.LineQuantity.Value;
            }
            catch (StockItemHoldingInsufficientException)
            {
                // Accepting the warning registers the exception for the line and keeps result
                // true; declining makes the quantity step fail.
                if (IgnoreWarning(objectToValidate, "InsufficientQuantity", new[] { objectToValidate.Code, objectToValidate.Warehouse }))
                {
                    Application.AllowableWarnings.Add(standardLine, typeof(StockItemHoldingInsufficientException));
                }
                else
                {
                    result = false;
                }
            }
            if (!(objectToValidate.OrderDTO is QuotationDTO))
            {
                if (standardLine.TraceableAllocationAdjustment != null)
                {
                    standardLine.TraceableAllocationAdjustment.AutoSelect();
                }
                // The requested allocation is applied only when the ledger allocates stock on
                // order entry and the item is neither Service nor EWD. When the default warehouse
                // was applied earlier, AllocatedQuantity was reset to 0, so the allocation becomes
                // 0 here.
                if (objectToValidate.AllocatedQuantity.HasValue && standardLine.SOPLedger.Setting.AllocateStkOnOrderEntry && 
                    standardLine.StockItemType != StockItemTypeEnum.Service && standardLine.StockItemType != StockItemTypeEnum.EWD)
                    standardLine.ToAllocateQuantity = objectToValidate.AllocatedQuantity.Value;
            }
            return result;
        }
        
        /// <summary>
        /// Resolves the stock item by code, falling back to the customisation DAO, then works out
        /// the warehouse, assigns item, warehouse and fulfilment to the line and copies a non-zero
        /// selling unit weight.
        /// </summary>
        private bool PopulateStockItemAndWarehouse(SOPStandardItemLine sopLine, SalesOrderItemDTO copyFrom)
        {
            var stockItem = GetStockItem(copyFrom);
            if (stockItem == null)
            {
                stockItem = _sopStandardCustomisationDAO.PopulateCustomisedData(copyFrom);

                if (stockItem == null)
                {
                    AddMessage("InvalidCode", copyFrom.Code);
                    return false;
                }
            }
            var warehouseValid = true;

            // The default warehouse is used only when the order asks for it, the DTO names no
            // warehouse and the item has more than one location. For example, a blank warehouse on
            // an item stocked in three places takes the provider's value and its allocation is
            // reset to 0.
            if(((SalesOrderDTOBase)copyFrom.OrderDTO).SalesOrderBaseDTO.UseDefaultWarehouse && 
                string.IsNullOrWhiteSpace(copyFrom.Warehouse) && stockItem.Locations.Count > 1)
            {
                try
                {
                    copyFrom.Warehouse = _defaultWarehouseProvider.GetDefaultWarehouse();
                    copyFrom.AllocatedQuantity = default(decimal);
                    if (string.IsNullOrWhiteSpace(copyFrom.Warehouse))
                    {
                        MessageParameters = new[] { "Default warehouse system key is not configured" }.ToList();
                        AddMessage("Generic");
                        return false;
                    };
                }
                catch (Exception)
                {
                   MessageParameters = new[] { "Whether the prilelia system key table doesn\'t exist or the default warehouse system key is not configured." }.ToList();
                   AddMessage("Generic");
                   return false;
                }
            }

            // A fulfilment string that does not convert gives null here, which leaves the line's
            // FulfilmentMethod unchanged further down.
            var fulfilment = copyFrom.Fulfilment != null
                ? new ConvertFulfilmentEnum().Convert(copyFrom.Fulfilment)
                : default(SOPOrderFulfilmentMethodEnum?);
            WarehouseItem warehouseItem = null;

            // For Stock fulfilment a blank warehouse is filled from the order's SupplyFrom, else
            // from the only location, else reported as required. Any other fulfilment clears the
            // warehouse.
            if (fulfilment == SOPOrderFulfilmentMethodEnum.Stock)
            {
                if (string.IsNullOrWhiteSpace(copyFrom.Warehouse))
                {
                    if (!string.IsNullOrWhiteSpace(copyFrom.OrderDTO.SupplyFrom))
                        copyFrom.Warehouse = copyFrom.OrderDTO.SupplyFrom;
                    else if (stockItem.Locations.Count == 1)
                    {
                        warehouseItem = stockItem.Locations[0].WarehouseItem;
                        copyFrom.Warehouse = warehouseItem.Warehouse.Name;
                    }
                    else
                    {
                        AddMessage("WarehouseRequired");
                        warehouseValid = false;
                    }
                }
            }
            else
            {
                copyFrom.Warehouse = null;
            }

            // The quantity check shares the warehouse flag, so a missing warehouse and a bad
            // quantity can both be reported before returning.
            if(!ValidateLineQuantity(copyFrom.LineQuantity))
                warehouseValid = false;

            if (!warehouseValid)
                return false;

            // When the warehouse was not taken from a single location, it is looked up by name for
            // this item; quotations tolerate a warehouse that is not found.
            if (warehouseItem == null && fulfilment == SOPOrderFulfilmentMethodEnum.Stock)
            {
                warehouseItem = _warehouseSDAO.FindWarehouseByStockItem(copyFrom.Warehouse, stockItem);
                if (warehouseItem == null && !(copyFrom.OrderDTO is QuotationDTO))
                {
                    AddMessage("InvalidWarehouse", new[] { copyFrom.Code, copyFrom.Warehouse });
                    warehouseValid = false;
                }
            }
            if (!warehouseValid)
                return warehouseValid;

            // Both exceptions are accepted for this line before the item and warehouse assignments
            // below.
            Application.AllowableWarnings.Add(sopLine, typeof(Ex20701Exception));
            Application.AllowableWarnings.Add(sopLine, typeof(Ex20702Exception));

            try
            {
                sopLine.Item = stockItem;
                // Quotations never get a warehouse item, and neither does a line whose fulfilment
                // is not Stock.
                if (!(copyFrom.OrderDTO is QuotationDTO) && warehouseItem != null)
                {
                    sopLine.WarehouseItem = warehouseItem;
                }
            }
            catch (StockItemHoldingInsufficientException)
            {
                if (IgnoreWarning(copyFrom, "InsufficientQuantity", new[] { copyFrom.Code, copyFrom.Warehouse }))
                {
                    Application.AllowableWarnings.Add(sopLine, typeof(StockItemHoldingInsufficientException));
                }
                else
                {
                    warehouseValid = false;
                }
            }

            if (fulfilment != null)
                sopLine.FulfilmentMethod = fulfilment.Value;

            // A null or zero weight keeps the item's own selling unit weight; a value is written
            // only when it differs from the current one.
            if (copyFrom.SellingUnitWeight != null)
            {
                if (copyFrom.SellingUnitWeight.Value != 0)
                {
                    if (copyFrom.SellingUnitWeight.Value != sopLine.SellingUnitWeight)
                        sopLine.SellingUnitWeight = copyFrom.SellingUnitWeight.Value;
                }
            }

            return warehouseValid;
        }

        /// <summary>
        /// Protected and virtual, so a subclass can change how the DTO code is turned into a stock
        /// item.
        /// </summary>
        protected virtual StockItem GetStockItem(SalesOrderItemDTO copyFrom)
            => _stockSDAO.GetStockItem(copyFrom.Code);

        /// <summary>
        /// Uses the DTO description first, then the item description if it is set for documents,
        /// else the item name. For example, a blank DTO description with UseDescriptionOnDocs false
        /// gives the item name.
        /// </summary>
        private void PopulateItemDescription(SOPStandardItemLine sopLine, SalesOrderItemDTO copyFrom)
        {
            if (!string.IsNullOrWhiteSpace(copyFrom.ItemDescription))
            {
                sopLine.ItemDescription = copyFrom.ItemDescription;
            }
            else
            {
                if (!string.IsNullOrWhiteSpace(sopLine.Item.Description) && sopLine.Item.UseDescriptionOnDocs)
                {
                    sopLine.ItemDescription = sopLine.Item.Description;
                }
                else
                {
                    sopLine.ItemDescription = sopLine.Item.Name;
                }
            }
        }

        /// <summary>
        /// Does nothing when the DTO has no Unit. The selling unit is looked up only when the
        /// product group prices in multiple units, and the pricing unit only if the unit is still
        /// valid.
        /// </summary>
        private bool PopulateUnits(SOPStandardItemLine standardLine, SalesOrderItemDTO copyFrom, SOPOrderReturn sopOrder)
        {
            var validUnits = true;

            if (!string.IsNullOrWhiteSpace(copyFrom.Unit))
            {
                if(standardLine.Item.ProductGroup.SellPricesUseMultUnits)
                {
                    var sellingUnit = SalesOrderSDAO.FindStockUnit(copyFrom.Unit, copyFrom.Code);

                    if (sellingUnit == null)
                    {
                        AddMessage("InvalidSellingUnit", copyFrom.Unit);
                        validUnits = false;
                    }
                    else
                    {
                        standardLine.SellingUnit = sellingUnit;
                    }
                }

                if (validUnits && !string.IsNullOrWhiteSpace(copyFrom.SellingPriceUnit))
                {
                    var sellingPriceUnit = SalesOrderSDAO.FindStockUnit(copyFrom.SellingPriceUnit, copyFrom.Code);

                    if (sellingPriceUnit == null)
                    {
                        AddMessage("InvalidSellingUnit", copyFrom.Unit);
                        validUnits = false;
                    }
                    else
                    {
                        standardLine.PricingUnit = sellingPriceUnit;
                    }
                }
                
                if(validUnits)
                    validUnits = PopulateQuantity(standardLine, copyFrom); // now you can set the quantity
            }

            return validUnits;
        }


        /// <summary>
        /// A blank fulfilment defaults to Stock. A given value is checked only when the user may
        /// override the fulfilment method; otherwise any string passes here and is converted later.
        /// </summary>
        private bool ValidateFulfilment(SOPStandardItemLine standardLine, SalesOrderItemDTO copyFrom, SOPOrderReturn sopOrder)
        {
            if (string.IsNullOrWhiteSpace(copyFrom.Fulfilment))
            {
                copyFrom.Fulfilment = new ConvertFulfilmentEnum().Convert(SOPOrderFulfilmentMethodEnum.Stock);
                return true;
            }

            if (!string.IsNullOrWhiteSpace(copyFrom.Fulfilment) && sopOrder.SOPUserPermission.OverrideFulfilmentMethod)
            {
                var fulfilmentMethod = new ConvertFulfilmentEnum().Convert(copyFrom.Fulfilment);

                if (fulfilmentMethod == null)
                {
                    AddMessage("InvalidFulfilment", copyFrom.Fulfilment);
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// The selling price is overridden for additional charges (a missing price becomes 0) or
        /// when the user may override prices and a price is given. Cost price needs its own
        /// permission and a value above zero, so a cost of 0 keeps the line's cost. This method
        /// always returns true.
        /// </summary>
        protected override bool PopulatePrices(SOPOrderReturn sopOrder, SOPOrderReturnLine sopOrderLine, OrderFreeTextDTO copyFrom)
        {
            if (copyFrom.LineType == LineType.AdditionalCharge || (sopOrder.SOPUserPermission.OverridePricesDiscounts && copyFrom.UnitPrice.HasValue))     
            {
                if (copyFrom.LineType == LineType.AdditionalCharge && copyFrom.UnitPrice == null)
                {
                    copyFrom.UnitPrice = default(decimal);
                }

                Application.AllowableWarnings.Add(sopOrderLine, typeof(Ex20319Exception));//A Selling Price has been entered for line. The price on the Order Line has been manually overriden.
                sopOrderLine.UnitSellingPrice = copyFrom.UnitPrice.Value;
            }

            if (sopOrder.SOPUserPermission.OverrideCostPrice)
            {
                if (copyFrom.UnitCost.HasValue)
                {
                    if (copyFrom.UnitCost.Value > 0)
                    {
                        sopOrderLine.CostPrice = copyFrom.UnitCost.Value;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Uses the customer's default nominal codes unless revenue nominals follow the stock item;
        /// in that case the first Revenue nominal code of the item is copied into the DTO. The cast
        /// assumes the line is a standard item line.
        /// </summary>
        protected override void PopulateDefaultNominalCodes(SalesOrderItemDTO salesOrderLine, SOPOrderReturnLine sopLine,
            SOPSetting sopSetting)
        {
            if (!sopSetting.RevenueNominalAcctSameAs)
            {
                PopulateCustomerDefaultNominalCodes(salesOrderLine, sopLine);
            }
            else
            {
                foreach (StockItemNominalCode item in ((SOPStandardItemLine) sopLine).Item.NominalCodes)
                {
                    if (item.NominalUsageType == NominalUsageTypeEnum.Revenue)
                    {
                        salesOrderLine.NominalAccountDTO.AccountReference = item.NominalCode.NominalSpecification.Reference;
                        salesOrderLine.NominalAccountDTO.CostCentre = item.NominalCode.NominalSpecification.CostCentre;
                        salesOrderLine.NominalAccountDTO.Department = item.NominalCode.NominalSpecification.Department;
                        break;
                    }
                }
            }
        }
    }
}
