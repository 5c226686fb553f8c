/*
 * Applies one selling-price row to the price with the same band name on the stock item held by the
 * row's parent StockDto. The price is rounded to two places before it is compared. A differing
 * price is written, stored on the row's SageObject and flagged dirty. A band name missing from the
 * item's prices fails with InvalidPriceBandName, and a blank name passes with no change. Sage
 * accounting exceptions become a message and a false result.
 */
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Server.Validation;
using Sage.Accounting.Exceptions;
using Sage.Accounting.PriceBook;
using Sage.Accounting.PriceBook.Factories;
using Sage.Accounting.Stock;
using Sage.Common.Helper;

namespace Prilelia.Sage200.Stock.Server.Validation {
    public class SellingPriceValidator : DTOValidatorBase<SellingPriceDTO> {
        protected override bool InternalValidate(SellingPriceDTO objectToValidate) {
            MessageParameters = new[] { objectToValidate.PriceBandName }.ToList();
            try {
                bool result = true;
                Sage.Accounting.Stock.StockItem newItem = (Sage.Accounting.Stock.StockItem)objectToValidate.Stock.SageObject;

                if(!string.IsNullOrWhiteSpace(objectToValidate.PriceBandName)) {
                    bool priceBandFound = false;
                    foreach(Sage.Accounting.PriceBook.StockItemPrice sip in newItem.StockItemPrices) {
                        // SageObject is cleared on each pass, so once any price has been looked
                        // at, it ends up holding a price only when the loop broke after changing
                        // it.
                        objectToValidate.SageObject = null;
                        if(sip.PriceBand.Name == objectToValidate.PriceBandName) {
                            priceBandFound = true;
                            // The rounded value is written back to the DTO, so its Price no longer
                            // carries more than two decimal places after this step.
                            objectToValidate.Price = NumberHelper.Round(objectToValidate.Price, 2);
                            // The stored decimal price is cast to double for the comparison; an
                            // equal price keeps looking through the remaining prices.
                            if((double)sip.Price != objectToValidate.Price) {
                                sip.Price = (decimal)objectToValidate.Price;
                                objectToValidate.SageObject = sip;
                                objectToValidate.IsDirty = true;
                                break;
                            }
                        }
                    }
                    if(!priceBandFound) {
                        result = false;
                        AddMessage("InvalidPriceBandName");
                    }

                }

                return result;
            } catch(SageAccountingException ex) {
                AddMessage(ex.Message);
                return false;
            }
        }
    }
}
