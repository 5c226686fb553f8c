/*
 * Checks the locations and bins a client sent for a stock item against the Sage stock item and the
 * company's location settings, and marks each warehouse and bin as new, matched, changed or to be
 * deleted. InternalValidate chooses the path from the item's BOM type and the multiple-locations
 * setting, and hands real checking to ValidateLocations. ValidateLocations tidies the DTO lists,
 * matches them by name to the item's existing warehouses and bins, then runs ValidateWarehouse and
 * ValidateWarehouseLevels on each location. Results go back through DTO flags, Sage object links
 * and delete lists, and a false return ends validation at the first failure.
 */
using Sage.Accounting.Stock;
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Validation;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Stock.Server.Validation
{
    public class LocationValidator : StockBaseValidator
    {
        /// <summary>
        /// Looks up Sage warehouses by name for ValidateWarehouse, which is the only place it is
        /// read.
        /// </summary>
        private Finance.Server.Stock.IWarehouseSDAO _warehouseSDAO;

        public LocationValidator(IValidatorServiceAggregate validatorServiceAggregate,
            StockServerDAO stockServerDAO,
            IStockSystemValuesProvider stockSystemValuesProvider,
            Finance.Server.Stock.IWarehouseSDAO warehouseSDAO) : base(validatorServiceAggregate, stockServerDAO, stockSystemValuesProvider)
        {
            // Rejects a missing lookup here, so ValidateWarehouse can call it without a null
            // check.
            if (warehouseSDAO == null) throw new ArgumentNullException("warehouseSDAO");
            _warehouseSDAO = warehouseSDAO;
        }

        protected override bool InternalValidate(StockDto stockDTO)
        {
            // The stock code is set as the message parameters before any message or warning below
            // can be raised for this item.
            MessageParameters = new[] { stockDTO.Code }.ToList();
            // The DTO must carry a Sage StockItem, or this cast throws.
            var stock = (StockItem)stockDTO.SageObject;

            // Only the first settings entry is read, for the multiple-locations flag.
            var settings = new StockSettings();
            // Phantom BOM items keep no locations: sent locations raise a warning, and once it is
            // accepted the item's existing locations are cleared and validation passes.
            if (stock.BOMItemType == BOMItemTypeEnum.BomItemTypePhantom)
            {
                if (AreLocations(stockDTO))
                {
                    if (!IgnoreWarning(stockDTO, "LocationValidator.LocationsOnPhantom"))
                        return false;
                    stock.Locations.Clear();
                }
                return true;
            }
            if (settings[0].UseMultipleLocations)
            {
                return ValidateLocations(stockDTO);
            }
            else
            {
                // Without multiple locations, the checks run only when the first location has a
                // bin list, so a null or empty list passes untouched.
                if (stockDTO.Locations != null && stockDTO.Locations.Count > 0 && stockDTO.Locations[0].BinItems != null)
                {
                    var locationDtos = stockDTO.Locations;
                    // The && binds before ||, so this fails on two or more locations, or on one
                    // location with two or more bins; one location with one bin goes on to full
                    // validation.
                    if (locationDtos.Count > 1 || locationDtos.Count == 1 && locationDtos[0].BinItems.Count > 1)
                    {
                        AddMessage("LocationValidator.SingleOnlyAllowed");
                        return false;
                    }
                    return ValidateLocations(stockDTO);
                }
            }
            return true;
        }

        private bool ValidateLocations(StockDto stockDTO)
        {
            var stock = (StockItem)stockDTO.SageObject;
            var validationPassed = true;
            // A new item with no usable locations may still be saved once the warning is accepted:
            // the no-location exception is allowed for this item and the item is put on hold.
            if (stock.IsNew && !AreLocations(stockDTO))
            {
                if (!IgnoreWarning(stockDTO, "LocationValidator.BlankLocationException"))
                    return false;

                Sage.Accounting.Application.AllowableWarnings.Add(stock, typeof(Sage.Accounting.Exceptions.StockItemHasNoLocationException));
                stock.StockItemStatus = Sage.Accounting.Stock.StockItemStatusEnum.OnHold;
                return true;
            }
            if (stockDTO.Locations != null)
            {
                // Grouping uses exact string equality, so "Main" and "main" are different
                // warehouses, while two locations with the same blank value count as a duplicate.
                var duplicateWarehouses = stockDTO.Locations.GroupBy(i => i.Warehouse)
                    .Where(g => g.Count() > 1);

                if (duplicateWarehouses.Any())
                {
                    AddMessage("LocationValidator.DuplicateWarehouse", new[] { duplicateWarehouses.ElementAtOrDefault(0).First().Warehouse });
                    return false;
                }

                // The delete list is rebuilt on each run, so a repeated validation does not
                // schedule the same warehouse twice.
                stockDTO.LocationsToDelete.Clear();
                foreach (var locationStockDto in stockDTO.Locations)
                {
                    if (locationStockDto.BinItems != null)
                    {
                        // A bin cannot be named without a warehouse; a location with no warehouse
                        // and only blank bins is dropped a few lines below instead.
                        if (string.IsNullOrWhiteSpace(locationStockDto.Warehouse) && locationStockDto.BinItems.Count > 0 &&
                            locationStockDto.BinItems.Any(x => !string.IsNullOrWhiteSpace(x.Bin)))
                        {
                            AddMessage("LocationValidator.MustEnterWarehouse");
                            return false;
                        }

                        // Every location and bin starts as new; matching against the Sage item
                        // below flips the ones that already exist back to false.
                        locationStockDto.BinsToDelete.Clear();
                        locationStockDto.IsNew = true;
                        foreach (var binStockDto in locationStockDto.BinItems)
                            binStockDto.IsNew = true;
                    }

                    locationStockDto.IsNew = true;
                }

                // Iterating a copy lets blank-warehouse locations be removed from the live list
                // during the loop.
                foreach (var toRemove in stockDTO.Locations.ToArray())
                {
                    if (string.IsNullOrWhiteSpace(toRemove.Warehouse))
                        stockDTO.Locations.Remove(toRemove);
                }
                
                // An item that already has warehouses cannot lose all of them in one save.
                if (stock.Warehouses.Count > 0 && stockDTO.Locations.Count == 0)
                {
                    AddMessage("LocationValidator.DeleteLastWarehouse", new[] { stock.Name });
                    return false;
                }

                //Find deleted stores
                if (!stock.IsNew && AreLocations(stockDTO))
                {
                    // Each existing Sage warehouse is matched to sent locations by name, with null
                    // treated as an empty string on both sides.
                    foreach (WarehouseItem wh in stock.Warehouses)
                    {
                        var existingWh = wh.Warehouse.Name;
                        var warehouseDtos = stockDTO.Locations.Where(x => (x.Warehouse ?? "") == (existingWh ?? "")).ToArray();
                        if (!warehouseDtos.Any())
                        {
                            // When IgnoreMissingLocations is set, warehouses the client left out
                            // are kept rather than scheduled for deletion.
                            if (stockDTO.IgnoreMissingLocations == false)
                            {
                                // The deletion warning blocks the save unless the caller has
                                // explicitly accepted it.
                                if (!IgnoreWarning(stockDTO, "LocationValidator.DeleteWarehouseWarning", new[] { wh.Warehouse.Name }))
                                    return false;
                                stockDTO.LocationsToDelete.Add(wh);
                                stockDTO.IsDirty = true;
                            }
                        }
                        else
                        {
                            // Duplicate warehouses were rejected above, so the first match is the
                            // only one; it is linked to its Sage warehouse item and marked
                            // existing.
                            warehouseDtos.ElementAtOrDefault(0).IsNew = false;
                            warehouseDtos.ElementAtOrDefault(0).SageWarehouseItem = wh;

                            var locationStockDto = warehouseDtos.ElementAtOrDefault(0).BinItems;
                            var warehouseItem = wh.Bins;
                            if (locationStockDto != null)
                            {
                                //Remove any bins left blank on the client
                                foreach (var toRemove in locationStockDto.ToArray())
                                {
                                    if (string.IsNullOrWhiteSpace(toRemove.Bin))
                                        locationStockDto.Remove(toRemove);
                                }
                                // The last bin can be removed only when the warehouse holds
                                // nothing but the default bin. Example: a warehouse with bins "A"
                                // and "B" and none sent fails; a warehouse with only the default
                                // bin and none sent passes.
                                if (locationStockDto.Count == 0 && (warehouseItem.Count > 1 || warehouseItem.Count > 0 && (warehouseItem[0].BinName ?? "") != (BinDTO.DefaultBinName ?? "")))
                                {
                                    AddMessage("LocationValidator.DeleteLastBin", new[] { wh.Warehouse.Name });
                                    return false;
                                }

                                //Remove any binitems that have been removed on the client
                                foreach (BinItem binItem in warehouseItem)
                                {
                                    // Bins are matched by name, again treating null as empty.
                                    var binDTos = locationStockDto.Where(x => (x.Bin ?? "") == (binItem.BinName ?? ""));
                                    if (binDTos.Count() == 0)
                                    {
                                        // The default bin is never scheduled for deletion, even
                                        // when the client leaves it out.
                                        if ((binItem.BinName ?? "") != (BinDTO.DefaultBinName ?? ""))
                                        {
                                            if (stockDTO.IgnoreMissingLocations == false)
                                            {
                                                if (!IgnoreWarning(stockDTO, "LocationValidator.DeleteBinWarning", new[] { binItem.BinName, wh.Warehouse.Name }))
                                                    return false;
                                                warehouseDtos.ElementAtOrDefault(0).BinsToDelete.Add(binItem);
                                                stockDTO.IsDirty = true;
                                            }
                                        }
                                        continue;
                                    }
                                    else
                                    {
                                        // A matched bin is linked to its Sage bin item, which the
                                        // allocation priority update below relies on.
                                        binDTos.ElementAtOrDefault(0).IsNew = false;
                                        binDTos.ElementAtOrDefault(0).SageBinItem = binItem;
                                    }
                                }
                            }
                        }
                    }
                }

                foreach (var locationStockDto in stockDTO.Locations)
                {
                    if (!string.IsNullOrWhiteSpace(locationStockDto.Warehouse))
                    {
                        //Warehouse is new so we need to create a location
                        if (locationStockDto.IsNew)
                        {
                            // Only new locations look up their warehouse; an unknown name stops
                            // the loop and fails with the message added by ValidateWarehouse.
                            var warehouse = ValidateWarehouse(locationStockDto.Warehouse);
                            if (warehouse == null)
                            {
                                validationPassed = false;
                                break;
                            }
                            locationStockDto.SageWarehouse = warehouse;
                            stockDTO.IsDirty = true;
                        }

                        if (!ValidateWarehouseLevels(stockDTO, locationStockDto))
                        {
                            validationPassed = false;
                            break;
                        }

                        if (locationStockDto.BinItems != null)
                        {
                            //Find duplicates
                            var duplicateBins = locationStockDto.BinItems.GroupBy(i => i.Bin)
                                .Where(g => g.Count() > 1);

                            // Blank bins were removed only for matched warehouses, so in a new
                            // location two bins with the same blank value also count as
                            // duplicates.
                            if (duplicateBins.Any())
                            {
                                AddMessage("LocationValidator.DuplicateBin", new[] { duplicateBins.ElementAtOrDefault(0).First().Bin, locationStockDto.Warehouse });
                                validationPassed = false;
                                break;
                            }

                            foreach (var binStockDto in locationStockDto.BinItems)
                            {
                                //Bin is new so we need to create a bin
                                if (binStockDto.IsNew && !string.IsNullOrWhiteSpace(binStockDto.Bin))
                                {
                                    // Each new named bin looks up its warehouse again and stores
                                    // it on the location, so locations that already existed also
                                    // get their Sage warehouse set.
                                    var warehouse = ValidateWarehouse(locationStockDto.Warehouse);
                                    locationStockDto.SageWarehouse = warehouse;

                                    //Make sure this has an allocation priority
                                    if (!binStockDto.AllocationPriority.HasValue)
                                    {
                                        // A new bin without a priority is given 9.
                                        binStockDto.AllocationPriority = 9;
                                    }
                                    stock.IsDirty = true;
                                    locationStockDto.IsDirty = true;
                                }
                                else if (!binStockDto.IsNew)
                                {
                                    // An existing bin's priority is copied to its Sage bin item
                                    // only when one was sent and it differs, which marks the bin
                                    // and its location dirty.
                                    if (binStockDto.AllocationPriority.HasValue && ((BinItem)binStockDto.SageBinItem).AllocationPriority != binStockDto.AllocationPriority.Value)
                                    {
                                        ((BinItem)binStockDto.SageBinItem).AllocationPriority = binStockDto.AllocationPriority.Value;
                                        locationStockDto.IsDirty = true;
                                        binStockDto.IsDirty = true;
                                    }
                                }
                            }
                        }
                        if (locationStockDto.IsDirty)
                        {
                            //If the location is dirty, we need to mark the parent as dirty so it gets saved
                            stockDTO.IsDirty = true;
                        }
                    }
                }
            }
            return validationPassed;
        }

        private bool AreLocations(StockDto stockDTO)
        {
            // Only the first location is checked, and an empty warehouse name still counts as a
            // location; only null does not.
            return stockDTO.Locations != null && stockDTO.Locations.Count > 0 && stockDTO.Locations[0].Warehouse != null;
        }

        private bool ValidateWarehouseLevels(StockDto stockDTO, LocationStockDto locationDTO)
        {
            // An existing location without a linked Sage warehouse item has nothing to compare or
            // update, so its levels pass.
            var warehouseItem = locationDTO.SageWarehouseItem as WarehouseItem;
            if (warehouseItem == null && !locationDTO.IsNew)
                return true;

            if (!locationDTO.IsNew)
            {
                if (locationDTO.ReorderLevel.HasValue)
                {
                    // Reorder levels are written only to existing Sage warehouse items, and only
                    // when the sent value differs.
                    if (warehouseItem.ReorderLevel != (decimal)locationDTO.ReorderLevel.Value)
                    {
                        warehouseItem.ReorderLevel = (decimal)locationDTO.ReorderLevel.Value;
                        locationDTO.IsDirty = true;
                    }
                }
            }

            // The levels are compared as doubles, with Sage's decimal values cast to match.
            double minValue = 0;
            double maxValue = 0;

            if (locationDTO.IsNew)
            {
                // For a new location a missing level counts as 0.
                minValue = locationDTO.MinimumLevel ?? 0;
                maxValue = locationDTO.MaximumLevel ?? 0;
            }
            else
            {
                // For an existing location each level is the sent value when it differs from Sage,
                // which is also written back to Sage; otherwise it is the Sage value. Example:
                // Sage min 10 and max 20 with a sent min of 25 gives 25 against 20.
                if (locationDTO.MinimumLevel.HasValue && warehouseItem.MinimumLevel != (decimal)locationDTO.MinimumLevel.Value)
                {
                    warehouseItem.MinimumLevel = (decimal)locationDTO.MinimumLevel.Value;
                    minValue = locationDTO.MinimumLevel.Value;
                    locationDTO.IsDirty = true;
                }
                else
                {
                    minValue = (double)warehouseItem.MinimumLevel;
                }

                if (locationDTO.MaximumLevel.HasValue && warehouseItem.MaximumLevel != (decimal)locationDTO.MaximumLevel.Value)
                {
                    warehouseItem.MaximumLevel = (decimal)locationDTO.MaximumLevel.Value;
                    maxValue = locationDTO.MaximumLevel.Value;
                    locationDTO.IsDirty = true;
                }
                else
                {
                    maxValue = (double)warehouseItem.MaximumLevel;
                }
            }
            // The order check runs only when a level was sent. Example: a new location with min 5
            // and no max gives max 0, so 5 > 0 raises the warning, and the check fails unless that
            // warning is accepted.
            if ((locationDTO.MinimumLevel.HasValue || (locationDTO.MaximumLevel.HasValue)) && minValue > maxValue &&
                !IgnoreWarning(stockDTO, "LocationValidator.MinimumStockValueGreater"))
                return false;

            return true;
        }

        private Sage.Accounting.Stock.Warehouse ValidateWarehouse(string warehouseName)
        {
            // The lookup is given the base validator's cache manager.
            var warehouse = _warehouseSDAO.FindWarehouse(warehouseName, CacheManager);

            // An unknown name adds an invalid-warehouse message naming it and returns null for the
            // caller to act on.
            if (warehouse == null)
            {
                AddMessage("LocationValidator.InvalidWarehouse", new[] { warehouseName });
                return null;
            }
            return warehouse;
        }
    }
}
