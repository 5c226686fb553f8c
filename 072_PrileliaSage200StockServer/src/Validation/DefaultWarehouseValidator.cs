/*
 * Checks the default works-order warehouse named on a stock DTO's manufacturing part and applies
 * it to the manufacturing stock item held in that part's SageObject. Subcontract and Requirement
 * items may not name one. An unnamed warehouse passes unless the item has no saved default, its
 * status is still at its enum default and it has no locations. A named warehouse is looked for
 * first among the item's manufacturing warehouse items, then among the stock item's warehouses,
 * then among the DTO's locations, and a miss fails with InvalidDefaultWarehouse. Matches are made
 * the default and queued on SageWarhouses with the default first, and IsDirty flags are raised so
 * the changes are picked up.
 */
using System;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Manufacturing.BusinessObjects.Stock;
using Sage.Manufacturing.BusinessObjects.Stock.Factories;

namespace Prilelia.Sage200.Stock.Server.Validation {
    public class DefaultWarehouseValidator : DTOValidatorBase<StockDto> {
        IWarehouseSDAO _warehouseSDAO;

        public DefaultWarehouseValidator(IWarehouseSDAO warehouseSDAO) {
            if(warehouseSDAO == null) {
                throw new ArgumentNullException("warehouseSDAO");
            }

            _warehouseSDAO = warehouseSDAO;
        }

        protected override bool InternalValidate(StockDto objectToValidate) {
            ManufacturingDTO manufacturingStockItemDTO = objectToValidate.ManufacturingDTO;
            // The warehouse name and stock code are set as message parameters before any
            // AddMessage call below, so every message added here carries them.
            MessageParameters = new[] { manufacturingStockItemDTO.DefaultWarehouse, objectToValidate.Code }.ToList();
            Sage.Accounting.Stock.StockItem newItem = (Sage.Accounting.Stock.StockItem) objectToValidate.SageObject;
            MseStockItem sageMfgStockItem = (MseStockItem) manufacturingStockItemDTO.SageObject;
            if(!string.IsNullOrWhiteSpace(manufacturingStockItemDTO.DefaultWarehouse)) {
                // A Subcontract or Requirement item may not hold a default warehouse, so naming
                // one fails at once.
                if(sageMfgStockItem.BomStockItemType == BomStockItemType.Subcontract || sageMfgStockItem.BomStockItemType == BomStockItemType.Requirement) {
                    AddMessage("CannotUseDefaultWarehouse");
                    return false;
                }
            }

            // With no warehouse named, these two item types need no further checks.
            if(sageMfgStockItem.BomStockItemType == BomStockItemType.Subcontract || sageMfgStockItem.BomStockItemType == BomStockItemType.Requirement)
                return true;

            // With no name given, an item that has no saved default and whose status is still at
            // its enum default must already have at least one location. If it has locations, it
            // falls through to the checks below with an empty name, where empty and null names
            // compare as equal. Every other unnamed case passes with nothing changed.
            if(string.IsNullOrWhiteSpace(manufacturingStockItemDTO.DefaultWarehouse)) {
                if(sageMfgStockItem.DefaultWorksOrderWarehouseItem.PrimaryKey.IsNull
                && newItem.StockItemStatus == default(Sage.Accounting.Stock.StockItemStatusEnum)) {
                    if(newItem.Locations.Count == 0) {
                        AddMessage("MustDefineLocations");
                        return false;
                    }
                } else {
                    return true;
                }
            }

            // The requested name is already the saved default, with null names counting as empty,
            // so nothing needs changing.
            if((sageMfgStockItem.DefaultWorksOrderWarehouseItem.WarehouseName ?? "") == (manufacturingStockItemDTO.DefaultWarehouse ?? "")
                && sageMfgStockItem.DefaultWorksOrderWarehouseItem.IsDefaultWorksOrderWarehouse) {
                return true;
            }

            // Walks the item's manufacturing warehouse items. The item with the requested name
            // becomes the default only when no default is saved or the saved one has a different
            // name. Every other item is marked non-default, appended to SageWarhouses and flags
            // the manufacturing DTO dirty.
            bool wrhFound = false;
            foreach(MseWarehouseItem mfgWarehouseItem in sageMfgStockItem.MseWarehouseItems) {
                if(((mfgWarehouseItem.WarehouseName ?? "") == (manufacturingStockItemDTO.DefaultWarehouse ?? ""))) {
                    wrhFound = true;
                    if(sageMfgStockItem.DefaultWorksOrderWarehouseItem.PrimaryKey.IsNull || (sageMfgStockItem.DefaultWorksOrderWarehouseItem.WarehouseName ?? "") != (manufacturingStockItemDTO.DefaultWarehouse ?? "")) {
                        manufacturingStockItemDTO.IsDirty = true;
                        objectToValidate.IsDirty = true;
                        sageMfgStockItem.DefaultWorksOrderWarehouseItem = mfgWarehouseItem;
                        mfgWarehouseItem.IsDefaultWorksOrderWarehouse = true;
                        // Inserting at index 0 keeps the new default ahead of any items already
                        // queued; on an empty list both branches leave it as the only entry.
                        if(manufacturingStockItemDTO.SageWarhouses.Count > 0) {
                            manufacturingStockItemDTO.SageWarhouses.Insert(0, mfgWarehouseItem);
                        } else {
                            manufacturingStockItemDTO.SageWarhouses.Add(mfgWarehouseItem);
                        }
                    }
                } else {
                    manufacturingStockItemDTO.IsDirty = true;
                    mfgWarehouseItem.IsDefaultWorksOrderWarehouse = false;
                    manufacturingStockItemDTO.SageWarhouses.Add(mfgWarehouseItem);
                }
            }

            // No manufacturing warehouse item matched, so the stock item's own warehouses are
            // searched by name and the first match is used.
            if(wrhFound == false) {
                manufacturingStockItemDTO.IsDirty = true;
                Sage.Accounting.Stock.WarehouseItem defWarehouseItem = null;
                foreach(Sage.Accounting.Stock.WarehouseItem warehouseItem in newItem.Warehouses) {
                    if((warehouseItem.Warehouse.Name ?? "") == (manufacturingStockItemDTO.DefaultWarehouse ?? "")) {
                        defWarehouseItem = warehouseItem;
                        break;
                    }
                }
                // The stock item has no such warehouse either. A DTO location whose Sage warehouse
                // has that name is also accepted, but it gives no warehouse item to link to.
                if(defWarehouseItem == null) {
                    if(objectToValidate.Locations != null) {
                        foreach(var location in objectToValidate.Locations) {
                            if(location.SageWarehouse != null) {
                                var sageWarehouse = (Sage.Accounting.Stock.Warehouse)(location.SageWarehouse as Sage.Accounting.Stock.Warehouse);
                                if(sageWarehouse != null) {
                                    if((sageWarehouse.Name ?? "") == (manufacturingStockItemDTO.DefaultWarehouse ?? "")) {
                                        wrhFound = true;
                                        manufacturingStockItemDTO.IsDirty = true;
                                        break;
                                    }
                                }
                            }
                        }
                    }

                    // The name was found nowhere, so the requested default is rejected.
                    if(defWarehouseItem == null && wrhFound == false) {
                        AddMessage("InvalidDefaultWarehouse");
                        return false;
                    }
                }

                {
                    // A new manufacturing warehouse item is created on every path that reaches
                    // this point. It is stored as DefaultSageWarehouse and placed first in
                    // SageWarhouses. It is linked to the stock warehouse by database key and made
                    // the default only when a stock warehouse item was found.
                    MseWarehouseItem mfgWarehouseItemForDefWarehouse = MseWarehouseItemFactory.Factory.CreateNew();
                    if(defWarehouseItem != null) {
                        // The manufacturing DTO's flag is recomputed by comparing the new item's
                        // WarehouseName with the requested name. The stock DTO's flag can only
                        // gain true from this step, never lose it.
                        manufacturingStockItemDTO.IsDirty = ((mfgWarehouseItemForDefWarehouse.WarehouseName ?? "") != (manufacturingStockItemDTO.DefaultWarehouse ?? ""));
                        objectToValidate.IsDirty = manufacturingStockItemDTO.IsDirty || objectToValidate.IsDirty;
                        mfgWarehouseItemForDefWarehouse.WarehouseItemDbKey = defWarehouseItem.PrimaryKey.GetDbKey();
                        sageMfgStockItem.DefaultWorksOrderWarehouseItem = mfgWarehouseItemForDefWarehouse;
                        mfgWarehouseItemForDefWarehouse.IsDefaultWorksOrderWarehouse = true;
                    }

                    manufacturingStockItemDTO.DefaultSageWarehouse = mfgWarehouseItemForDefWarehouse;
                    if(manufacturingStockItemDTO.SageWarhouses.Count > 0) {
                        manufacturingStockItemDTO.SageWarhouses.Insert(0, mfgWarehouseItemForDefWarehouse);
                    } else {
                        manufacturingStockItemDTO.SageWarhouses.Add(mfgWarehouseItemForDefWarehouse);
                    }
                }
            }

            // Reached only after a matching warehouse was found or recorded.
            return true;
        }
    }
}
