/*
 * Copies unit-of-measure settings from a StockDto onto the Sage StockItem's Units and UnitUoMTypes
 * collections. When the item's product group uses units, it first changes the base unit and
 * updates the entries typed BaseUnit and StockUnit from the product-group fields. Then, for each
 * named sales or purchase unit, it either updates the additional entry with that name or adds a
 * new unit. Last, it may delete additional units that are missing from the DTO. Unit names are
 * resolved through a process-level cache, failures are reported with AddMessage, and changes mark
 * the stock item dirty.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using StockItem = Sage.Accounting.Stock.StockItem;

namespace Prilelia.Sage200.Stock.Server
{
    public class UnitsOfMeasureValidator : DTOValidatorBase<StockDto>
    {
        /// <summary>
        /// Holds Unit objects found by name in FindUnit, stored under the UOM key at process level.
        /// </summary>
        private readonly ICacheManager _cacheManager;

        public UnitsOfMeasureValidator(ICacheManager cacheManager)
        {
            _cacheManager = cacheManager;
        }

        protected override bool InternalValidate(StockDto objectToValidate)
        {
            // BaseUnit is read here before any other check, so the DTO must carry a BaseUnit
            // object even when its name is blank.
            MessageParameters = new List<string> { objectToValidate.BaseUnit.UnitName }.ToList();

            // get the stock item
            var stockItem = objectToValidate.SageObject as StockItem;

            // The as-cast gives null both for a missing SageObject and for one of another type,
            // and either case stops validation with an exception instead of a message.
            if (stockItem == null)
            {
                throw new Exception("Stock item required");
            }

            // if the sotck items do not have units there is no need to check anything
            if (!stockItem.ProductGroup.DoItemsUseUnits)
            {
                // Items in groups without units skip every unit step, including deletion, and
                // pass.
                return true;
            }

            // SetBaseUnit is called only for a non-blank base unit name, and besides the name it
            // also applies BaseUnit.UnitPrecision to the stock-unit entry.
            bool toReturn = true;

            // check the base unit
            if (!string.IsNullOrWhiteSpace(objectToValidate.BaseUnit.UnitName) && !SetBaseUnit(objectToValidate, stockItem))
            {
                toReturn = false;
            }

            // Only the first entry typed BaseUnit is updated; the loop ends after it whether or
            // not the update succeeds.
            if (!string.IsNullOrWhiteSpace(objectToValidate.ProductGroupBaseUnit.UnitName))
            {
                foreach (StockItemUnitUOMType unitUoMType in stockItem.UnitUoMTypes)
                {
                    if (unitUoMType.UnitOfMeasureType == UnitTypeEnum.BaseUnit)
                    {
                        if (UpdateUnitUOMType(objectToValidate.ProductGroupBaseUnit, unitUoMType, stockItem))
                        {
                            break;
                        }

                        toReturn = false;
                        break;
                    }
                }
            }

            // Same pattern as the base unit block, applied to the first entry typed StockUnit.
            if (!string.IsNullOrWhiteSpace(objectToValidate.ProductGroupStockUnit.UnitName))
            {
                foreach (StockItemUnitUOMType unit in stockItem.UnitUoMTypes)
                {
                    if (unit.UnitOfMeasureType == UnitTypeEnum.StockUnit)
                    {
                        if (UpdateUnitUOMType(objectToValidate.ProductGroupStockUnit, unit, stockItem))
                        {
                            break;
                        }

                        toReturn = false;
                        break;
                    }
                }
            }

            // do the processing of sells and purchase units
            if (objectToValidate.SalesAndPurchaseUnits != null && objectToValidate.SalesAndPurchaseUnits.Count > 0)
            {
                //  for each sales and purchased unit check if it exists, if not then we add it
                foreach (var salesPurchaseUnit in objectToValidate.SalesAndPurchaseUnits)
                {
                    // Entries with a blank name are skipped entirely, so they neither update nor
                    // add a unit.
                    if (!string.IsNullOrWhiteSpace(salesPurchaseUnit.UnitName))
                    {
                        // we need to check if the substitute units effect the manufactured stocked base unit though.
                        bool updateSubstituteUnits = true;

                        // Only additional entries are matched by name, so a sales unit with the
                        // same name as the base or stock unit leaves updateSubstituteUnits true
                        // and is added as a new unit.
                        foreach (StockItemUnitUOMType unitUoMType in stockItem.UnitUoMTypes)
                        {
                            if (unitUoMType.UnitOfMeasureType != UnitTypeEnum.BaseUnit && unitUoMType.UnitOfMeasureType != UnitTypeEnum.StockUnit) // ignore base and stock units
                            {
                                if (unitUoMType.Unit.Name == salesPurchaseUnit.UnitName)
                                {
                                    updateSubstituteUnits = false;

                                    // try an update the unit
                                    if (UpdateUnitUOMType(salesPurchaseUnit, unitUoMType, stockItem))
                                    {
                                        break;
                                    }

                                    toReturn = false;
                                    break;
                                }
                            }
                        }

                        if (updateSubstituteUnits)
                        {
                            // ArrayOffset is the position shown in the missing-field messages, so
                            // the caller can tell which entry was incomplete.
                            if (AddAdditionalUnitUOMType(salesPurchaseUnit, stockItem, salesPurchaseUnit.ArrayOffset) == null)
                            {
                                toReturn = false;
                            }
                        }
                    }
                }
            }


            // Deletion runs last, after the DTO's units have been added or updated.
            toReturn |= DeleteUnits(objectToValidate, stockItem);

            return toReturn;
        }

        // delete the units if needed
        private bool DeleteUnits(StockDto objectToValidate, StockItem stockItem)
        {
            // Acts only when DeleteUnitsNotInCollection is true; null or false leaves every unit
            // in place. Base and stock entries are never deleted, and a missing unit that is
            // linked to orders is kept, with a message that makes this method's result false.
            bool toReturn = true;

            if (objectToValidate.DeleteUnitsNotInCollection.HasValue)
            {
                if (objectToValidate.DeleteUnitsNotInCollection.Value)
                {
                    // Units to drop are collected first and removed after the scan, so
                    // UnitUoMTypes is not changed while it is being enumerated.
                    var deletableUnits = new List<StockItemUnitUOMType>();
                    foreach (StockItemUnitUOMType unit in stockItem.UnitUoMTypes)
                    {
                        if (unit.UnitOfMeasureType != UnitTypeEnum.BaseUnit && unit.UnitOfMeasureType != UnitTypeEnum.StockUnit)
                        {
                            bool foundInDTO = false;

                            // go through the units in the DTO looking for units in the SDO that are not in there
                            // if we find one then delete it
                            foreach (StockUnitUOM salesAndPurchaseUnit in objectToValidate.SalesAndPurchaseUnits)
                            {
                                // Names are matched exactly, including case: a DTO name of box
                                // does not keep a unit named Box.
                                if (salesAndPurchaseUnit.UnitName == unit.Unit.Name)
                                {
                                    foundInDTO = true;
                                    break;
                                }
                            }

                            if (!foundInDTO)
                            {
                                if (unit.LinkedToOrders)
                                {
                                    AddMessage("Cannot delete " + unit.Unit.Name + " because it is used in order(s)");
                                    toReturn = false;
                                }
                                else
                                {
                                    deletableUnits.Add(unit);
                                    stockItem.UnitUoMTypes.IsDirty = true;
                                }
                            }
                        }
                    }

                    foreach (StockItemUnitUOMType unit in deletableUnits)
                    {
                        try
                        {
                            // The StockItemUnit and its UOM type entry are removed together; an
                            // ArgumentOutOfRangeException from either removal is ignored and the
                            // loop goes on.
                            stockItem.Units.Remove(unit.StockItemUnit);
                            stockItem.UnitUoMTypes.Remove(unit);
                        }
                        catch (ArgumentOutOfRangeException)
                        {
                            
                        }
                    }
                }
            }

            return toReturn;
        }


        /// <summary>
        /// Changes the stock item's base unit to the named unit, then copies BaseUnit.UnitPrecision
        /// into the stock-unit entry's MultipleOfBaseUnit. It returns false only when the current
        /// base unit is linked to orders or the name does not resolve, and both cases add a
        /// message. Example: a precision of 12, with base unit Each and stock unit Box, sets the
        /// Box entry's multiple to 12.
        /// </summary>
        private bool SetBaseUnit(StockDto copyFrom, StockItem stockItem)
        {
            // A blank name means no change is requested, and the precision step below is skipped
            // too.
            if (string.IsNullOrWhiteSpace(copyFrom.BaseUnit.UnitName))
            {
                return true;
            }

            var baseUnitofMeasure = stockItem.BaseUnitOfMeasure;

            // see if it is different
            if (baseUnitofMeasure.Unit.Name != copyFrom.BaseUnit.UnitName)
            {
                // can not update if it has orders
                if (baseUnitofMeasure.LinkedToOrders)
                {
                    AddMessage("UnitOfMeasureIsInUse");
                    return false;
                }

                // try find the Unit
                var unit = FindUnit(copyFrom.BaseUnit.UnitName);

                if (unit == null)
                {
                    AddMessage("InvalidBaseUnit");
                    return false;
                }

                // find the base unit and set it
                foreach (StockItemUnitUOMType unitUoMType in stockItem.UnitUoMTypes)
                {
                    // A SageAccountingException while handling an entry is ignored, and the loop
                    // moves on to the next entry.
                    try
                    {
                        if (unitUoMType.UnitOfMeasureType == UnitTypeEnum.BaseUnit)
                        {
                            try
                            {
                                // The handler is attached only around the assignment and removed
                                // in finally, so its suppression of validation errors does not
                                // outlast this call, even if the assignment throws.
                                unitUoMType.StockItemUnit.Validated += OnValidated;
                                unitUoMType.StockItemUnit.Unit = unit;
                                // only do this if the item is new because it causes error if not
                                if (copyFrom.IsNew)
                                {                                   
                                    // For new items, the base unit's precision is taken from the
                                    // chosen unit's MultipleOfBaseUnit, and the unit is also set
                                    // on the base unit of measure.
                                    baseUnitofMeasure.StockItemUnit.UnitPrecision = unit.MultipleOfBaseUnit;
                                    baseUnitofMeasure.Unit = unit;
                                }
                            }
                            finally
                            {
                                unitUoMType.StockItemUnit.Validated -= OnValidated;
                            }
                            break;
                        }
                    }
                    catch (SageAccountingException)
                    {
                    }
                }

                // Set whenever the name differed, so the change is saved with the item.
                stockItem.IsDirty = true;
            }

            // check the unit precision
            if (copyFrom.BaseUnit.UnitPrecision.HasValue)
            {
                // Zero or negative precision is ignored, and so is any precision when the base and
                // stock units have the same name.
                if (copyFrom.BaseUnit.UnitPrecision.Value > new decimal(0))
                {
                    if (baseUnitofMeasure.Unit.Name != stockItem.StockUnitOfMeasure.Unit.Name)
                    {
                        // only do it when it is different
                        try
                        {
                            // A SageUOMConverterException from setting the multiple is ignored,
                            // and the method still returns true.
                            foreach (StockItemUnitUOMType unitUoMType in stockItem.UnitUoMTypes)
                            {
                                if (unitUoMType.UnitOfMeasureType == UnitTypeEnum.StockUnit)
                                {
                                    if (unitUoMType.MultipleOfBaseUnit != copyFrom.BaseUnit.UnitPrecision.Value)
                                    {
                                        unitUoMType.MultipleOfBaseUnit = copyFrom.BaseUnit.UnitPrecision.Value;
                                        stockItem.IsDirty = true;
                                        break;
                                    }
                                }
                            }
                        }
                        catch (SageUOMConverterException)
                        {
                        }
                    }
                }
            }

            return true;
        }

        // Ignore validation rules - this is done to get around a Sage limitation on decimal places with units
        private void OnValidated(object sender, ValidatedEventArgs e)
        {
            // Suppressing the exception and clearing Cancel lets the assigned unit stand even
            // though its validation failed.
            e.SuppressException = true;
            e.Cancel = false;
        }


        /// <summary>
        /// Creates a StockItemUnit from the DTO entry, adds it to the item's Units and links it to
        /// a new entry from UnitUoMTypes.AddNew. It returns that entry, or null on failure. All
        /// three required fields are checked before returning, so an entry missing both multiple
        /// and precision yields two messages; the unit name is looked up only when all three are
        /// present.
        /// </summary>
        private StockItemUnitUOMType AddAdditionalUnitUOMType(StockUnitUOM salesPurchaseUnit, StockItem stockItem, int index)
        {
            // check required fields
            bool allRequiredFieldsSupplied = true;

            if (salesPurchaseUnit.MultipleOfBaseUnit == null)
            {
                AddMessage(string.Format("Multiple of base unit missing for '{0}' unit ", index));
                allRequiredFieldsSupplied = false;
            }

            if (salesPurchaseUnit.UnitPrecision == null)
            {
                AddMessage(string.Format("Unit precision missing for '{0}' unit", index));
                allRequiredFieldsSupplied = false;
            }

            if (string.IsNullOrWhiteSpace(salesPurchaseUnit.UseOwnPrice))
            {
                AddMessage(string.Format("Unit price basis missing for '{0}' unit", index));
                allRequiredFieldsSupplied = false;
            }

            if (!allRequiredFieldsSupplied)
            {
                return null;
            }

            var unit = FindUnit(salesPurchaseUnit.UnitName);

            if (unit == null)
            {
                AddMessage(string.Format("'{0}' is not a valid unit", salesPurchaseUnit.UnitName));
                return null;
            }

            // add a new unit
            var stockItemUnit = new StockItemUnit();
            stockItemUnit.Unit = unit;
            stockItemUnit.MultipleOfBaseUnit = (decimal)salesPurchaseUnit.MultipleOfBaseUnit;
            stockItemUnit.UnitPrecision = salesPurchaseUnit.UnitPrecision.Value;
            // UseOwnPrice is true only for exactly Y; y or any other text gives false.
            stockItemUnit.UseOwnPrice = salesPurchaseUnit.UseOwnPrice == "Y";

            stockItem.Units.Add(stockItemUnit);

            var newStockItemUnitUOMType = stockItem.UnitUoMTypes.AddNew();
            newStockItemUnitUOMType.StockItemUnit = stockItemUnit;

            return newStockItemUnitUOMType;
        }

        // update the Base,Stock, purchase unit
        private bool UpdateUnitUOMType(StockUnitUOM salesPurchaseUnit, StockItemUnitUOMType stockItemUnitUOMType, StockItem stockItem)
        {
            // Applies the DTO's multiple, precision and own-price flag to an existing unit. Only
            // the fields the DTO supplies are touched, the item is marked dirty on a change, and
            // the method returns true on every path.
            var stockItemUnit = stockItemUnitUOMType.StockItemUnit;

            // The multiple is changed only on entries typed SalesUnit, so base, stock and other
            // entries keep theirs.
            if (stockItemUnitUOMType.UnitOfMeasureType == UnitTypeEnum.SalesUnit)
            {
                // check multiples, but only if supplied by calling code
                if (salesPurchaseUnit.MultipleOfBaseUnit != null)
                {
                    if (salesPurchaseUnit.MultipleOfBaseUnit.Value != (double)stockItemUnit.MultipleOfBaseUnit)
                    {
                        stockItemUnit.MultipleOfBaseUnit = (decimal)Sage.Common.Helper.NumberHelper.Round(salesPurchaseUnit.MultipleOfBaseUnit.Value, 5);
                        stockItem.IsDirty = true;
                    }
                }
            }

            // precision, but only if supplied by calling code
            if (salesPurchaseUnit.UnitPrecision != null)
            {
                // Rounding to five places with NumberHelper.Round happens before the comparison,
                // so a DTO value that rounds to the stored precision causes no change.
                if (Sage.Common.Helper.NumberHelper.Round(salesPurchaseUnit.UnitPrecision.Value, 5) != stockItemUnit.UnitPrecision)
                {
                    stockItemUnit.UnitPrecision = Sage.Common.Helper.NumberHelper.Round(salesPurchaseUnit.UnitPrecision.Value, 5);
                    stockItem.IsDirty = true;
                }
            }

            // A blank value leaves the flag unchanged; Y sets it true and any other text sets it
            // false.
            if (!String.IsNullOrWhiteSpace(salesPurchaseUnit.UseOwnPrice))
            {
                if ((salesPurchaseUnit.UseOwnPrice == "Y") != stockItemUnit.UseOwnPrice)
                {
                    stockItemUnit.UseOwnPrice = salesPurchaseUnit.UseOwnPrice == "Y";
                    stockItem.IsDirty = true;
                }
            }

            return true;
        }

        /// <summary>
        ///  Finds a unit from the name
        /// </summary>
        private Unit FindUnit(string name)
        {
            // Looks the name up in the cache under UOM; on a miss, the delegate queries Units
            // filtered by Name and yields the first match, or null if there is none.
            bool fromCache = false;
            // The delegate ignores its argument and uses the captured name, which is the same
            // value passed as the cache key.
            Func<string, object> getObject = x =>
                {
                    var units = new Sage.Accounting.Stock.Units
                    {
                        Query =
                        {
                            Filters = { new Sage.ObjectStore.Filter("Name", name) }
                        }
                    };

                    if (units.IsEmpty)
                    {
                        return null;
                    }

                    return units.First;
                };

            // use the cache
            return (Unit)_cacheManager.GetCacheItem(CacheLevel.ProcessLevel, "UOM", name, getObject,
                ref fromCache); 
        }
    }
}
