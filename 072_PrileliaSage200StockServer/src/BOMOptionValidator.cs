/*
 * Reconciles a stock item's bill-of-materials settings with its manufacturing record. It reads the
 * accounting StockItem from the DTO's SageObject and the MseStockItem from
 * ManufacturingDTO.SageObject, then compares the item's BOMItemType with the manufacturing
 * record's type. It records a new type only when the two differ, and marks the manufacturing DTO
 * dirty when it does. For manufactured items it also checks the BuiltOrBought text against the
 * options from StockServerDAO and sets the default-make flag. The new type goes to the accounts
 * stock item reached through the manufacturing record when there is one, otherwise to the
 * manufacturing record itself.
 */
using System;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Server.Validation;
using Manu = Sage.Manufacturing.BusinessObjects;

namespace Prilelia.Sage200.Stock.Server
{
    public class BOMOptionValidator : DTOValidatorBase<StockDto>
    {
        /// <summary>
        /// Source of the permitted BuiltOrBought options; it is required, so the constructor
        /// rejects null.
        /// </summary>
        private readonly StockServerDAO _stockServerDAO;

        public BOMOptionValidator(StockServerDAO stockServerDAO)
        {
            if (stockServerDAO == null)
            {
                throw new ArgumentNullException("stockServerDAO");
            }

            _stockServerDAO = stockServerDAO;
        }

        /// <summary>
        /// Both SageObject casts are explicit, so a DTO whose SageObject or
        /// ManufacturingDTO.SageObject is not of the expected type fails with InvalidCastException
        /// rather than with a message.
        /// </summary>
        protected override bool InternalValidate(StockDto objectToValidate)
        {
            bool toReturn = true;

            // get the Manufacturing DTO
            var manuDTO = objectToValidate.ManufacturingDTO;

            // set the criteria
            MessageParameters = new[] { objectToValidate.BuiltOrBought }.ToList();

            // get the Stock item
            var stockItem = (Sage.Accounting.Stock.StockItem)objectToValidate.SageObject;

            // get the MseStockItem so we can see if item is a BOM or not
            var mseStockItem = (Manu.Stock.MseStockItem)manuDTO.SageObject;

            // if it is new then we need to set the stock code
            if (stockItem.IsNew)
            {
                mseStockItem.StockCode = stockItem.Code;
            }

            // are the accounts items in the self service items or the legacy ones?
            var accountStockItem = mseStockItem.StockItem.AccountsStockItem as Sage.Accounting.Stock.StockItem;

            // Stays null when the manufacturing type already matches, so the write-back below is
            // skipped and nothing changes.
            int? bomStockitemType = null;

            switch (stockItem.BOMItemType)
            {
                case Sage.Accounting.Stock.BOMItemTypeEnum.Manufactured:
                    if (mseStockItem.BomStockItemType != Manu.Stock.BomStockItemType.Manufactured)
                    {
                        bomStockitemType = (int) Sage.Accounting.Stock.BOMItemTypeEnum.Manufactured;
                        manuDTO.IsDirty = true;
                    }

                    // A blank BuiltOrBought leaves the default-make flag as it is; the match below
                    // is case-insensitive, since both sides are upper-cased.
                    if (!(string.IsNullOrWhiteSpace(objectToValidate.BuiltOrBought)))
                    {
                        // check that the BuiltOrBought value is valid
                        string builtOrBought = objectToValidate.BuiltOrBought.ToUpper();
                        bool isValid = false;

                        foreach (CodeAndNameDTO option in _stockServerDAO.BuiltOrBoughtOption())
                        {
                            if (option.Code.ToUpper() == builtOrBought)
                            {
                                // Only the option whose code is Default Built, in any letter case,
                                // sets the flag to true; every other valid option sets it to
                                // false.
                                bool bitValue = option.Code.ToUpper() == "Default Built".ToUpper();

                                if (mseStockItem.BuiltBoughtDefaultMake != bitValue)
                                {
                                    mseStockItem.BuiltBoughtDefaultMake = bitValue;
                                    manuDTO.IsDirty = true;
                                }

                                isValid = true;
                                break;
                            }
                        }

                        // An unknown option adds a message and makes the result false, but the BOM
                        // type change worked out in this switch still goes ahead.
                        if (!isValid)
                        {
                            AddMessage("InvalidBuiltBoughtOption");
                            toReturn = false;
                        }
                    }
                    break;
                case Sage.Accounting.Stock.BOMItemTypeEnum.NormalStockItem:
                    if (mseStockItem.BomStockItemType != Manu.Stock.BomStockItemType.NormalStockItem)
                    {
                        bomStockitemType = (int) Sage.Accounting.Stock.BOMItemTypeEnum.NormalStockItem;
                        manuDTO.IsDirty = true;
                    }
                    break;
                case Sage.Accounting.Stock.BOMItemTypeEnum.Phantom:
                    if (mseStockItem.BomStockItemType != Manu.Stock.BomStockItemType.Phantom)
                    {
                        bomStockitemType = (int) Sage.Accounting.Stock.BOMItemTypeEnum.Phantom;
                        manuDTO.IsDirty = true;
                    }
                    break;
                // set the stock item as a Stock BOM
                case Sage.Accounting.Stock.BOMItemTypeEnum.StockBOM:
                    if (mseStockItem.BomStockItemType != Manu.Stock.BomStockItemType.StockBom)
                    {
                        bomStockitemType = (int) Sage.Accounting.Stock.BOMItemTypeEnum.StockBOM;
                        manuDTO.IsDirty = true;
                    }
                    break;
            }

            // The cast to either enum keeps only the numeric value, so it relies on the accounting
            // and manufacturing enums numbering their matching members alike.
            if (bomStockitemType != null)
            {
                if (accountStockItem != null)
                {
                    accountStockItem.BOMItemType = (Sage.Accounting.Stock.BOMItemTypeEnum) bomStockitemType;
                }
                else
                {
                    mseStockItem.BomStockItemType = (Manu.Stock.BomStockItemType) bomStockitemType;
                }
            }

            return toReturn;
        }
    }
}
