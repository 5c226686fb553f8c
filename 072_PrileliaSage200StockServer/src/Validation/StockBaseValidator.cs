/*
 * Holds shared pieces of stock validation. An abstract warning-capable base keeps the stock DAO
 * and system-values provider for subclasses and offers Y/N text checks. One validator marks a
 * stock DTO dirty when its Sage stock item, child collections, manufacturing part or selling
 * prices report changes. Another attaches the manufacturing stock item for the DTO's code, fetched
 * or newly created, to ManufacturingDTO.SageObject, which the manufacturing validators cast and
 * read.
 */
using System;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;

namespace Prilelia.Sage200.Stock.Server.Validation {
    /// <summary>
    /// Base for stock validators that can raise ignorable warnings; both dependencies are required,
    /// and a null one throws ArgumentNullException.
    /// </summary>
    public abstract class StockBaseValidator : DTOWarningValidator<StockDto> {
        protected StockServerDAO _stockServerDAO;
        protected IStockSystemValuesProvider _stockSystemValuesProvider;

        protected StockBaseValidator(Prilelia.Sage200.Server.Types.IValidatorServiceAggregate validatorServiceAggregate, StockServerDAO stockServerDAO, IStockSystemValuesProvider stockSystemValuesProvider)
            : base(validatorServiceAggregate) {

            if(stockServerDAO == null) {
                throw new ArgumentNullException("stockServerDAO");
            }

            if(stockSystemValuesProvider == null) {
                throw new ArgumentNullException("stockSystemValuesProvider");
            }

            _stockServerDAO = stockServerDAO;
            _stockSystemValuesProvider = stockSystemValuesProvider;
        }

        /// <summary>
        /// Compares after trimming and upper-casing, so " y " passes and "Yes" does not. A null
        /// value throws from Trim.
        /// </summary>
        protected bool ValidateBooleanValue(string valueToValidate) {
            bool result = valueToValidate.Trim().ToUpper() == "Y" || (valueToValidate.Trim().ToUpper() == "N") ? true : false;
            return result;
        }

        /// <summary>
        /// Uses the same Y/N test, but adds the given message with the offending value as its
        /// parameter when the test fails.
        /// </summary>
        protected bool ValidateBooleanValue(string valueToValidate, string message) {
            if(!(valueToValidate.Trim().ToUpper() == "Y") && !(valueToValidate.Trim().ToUpper() == "N")) {
                AddMessage(message, valueToValidate);
                return false;
            }
            return true;
        }

    }



	/// <summary>
	/// Never fails; it only raises stockDTO.IsDirty and never clears it.
	/// </summary>
	public class StockChangeValidator : DTOValidatorBase<StockDto> {
       protected override bool InternalValidate(StockDto stockDTO) {
            StockItem newItem = (StockItem)stockDTO.SageObject;
			
            // A new item always counts as changed, as does any dirty flag on the item, its child
            // collections or the manufacturing DTO.
            bool hasChanged = newItem.IsNew || newItem.IsDirty ||
                    stockDTO.ManufacturingDTO.IsDirty ||
                    newItem.Suppliers.IsDirty ||
                    newItem.StockItemNominalCodes.IsDirty ||
                    newItem.AlternativeItems.IsDirty ||
                    newItem.Locations.IsDirty ||
                    newItem.MemoNotes.IsDirty;

            // Unit-of-measure collection changes only count when the stock unit is not exactly one
            // base unit, for example a multiple of 12.
            hasChanged = hasChanged || 
						(newItem.StockMultOfBaseUnit != 1.0M && newItem.UnitUoMTypes.IsDirty);

            // For existing items with no change found so far, per-row flags are also scanned:
            // every selling price, and each unit-of-measure row when the stock unit is not one
            // base unit.
            if(!hasChanged && !newItem.IsNew) {
                foreach(SellingPriceDTO dto in stockDTO.SellingPrice) {
                    if(dto.IsDirty) {
                        hasChanged = true;
                        break;
                    }
                }
				//this is an edge scenario hence above check to be first
				if(newItem.StockMultOfBaseUnit != 1.0M) {
					foreach(StockItemUnitUOMType stockItemUnitUOMType in newItem.UnitUoMTypes) {
						if(stockItemUnitUOMType.IsDirty) {
							hasChanged = true;
							break;
						}
					}
				}
            }

            if(hasChanged) {
                // Only sets the flag when a change was found, so a DTO already flagged dirty stays
                // dirty.
                stockDTO.IsDirty = hasChanged;
            }

            return true;
        }

    }

    /// <summary>
    /// Always passes with no messages; MessageParameters is reset to an empty list.
    /// </summary>
    public class StockItemManufacturingValidator : DTOValidatorBase<StockDto> {
        protected override bool InternalValidate(StockDto objectToValidate) {
            bool result = true;
            ManufacturingDTO manufacturingStockItemDTO = objectToValidate.ManufacturingDTO;
            MessageParameters = new System.Collections.Generic.List<string>();
            Sage.Accounting.Stock.StockItem newItem = (Sage.Accounting.Stock.StockItem)objectToValidate.SageObject;

            // Looks up the manufacturing item by the stock item's code; when none exists, a new
            // one is created with that code.
            var stockItemManufacturing = Sage.Manufacturing.BusinessObjects.Stock.Factories.MseStockItemFactory.Factory.Fetch(newItem.Code);
            if(stockItemManufacturing == null) {
                stockItemManufacturing = Sage.Manufacturing.BusinessObjects.Stock.Factories.MseStockItemFactory.Factory.CreateNew();
                stockItemManufacturing.StockCode = newItem.Code;
            }

            // The manufacturing DTO starts clean here, so its IsDirty afterwards reflects only
            // changes made by later validators.
            manufacturingStockItemDTO.IsDirty = false;
            objectToValidate.ManufacturingDTO.SageObject = stockItemManufacturing;

            return result;
        }
    }
}
