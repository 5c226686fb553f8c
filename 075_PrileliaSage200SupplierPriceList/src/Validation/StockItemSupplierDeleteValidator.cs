/*
 * Finds every stock item supplier link for one supplier account and keeps those whose item code is
 * selected, or all of them when DeleteAllCodes is true. It stores that list on the request's
 * SageObject and deletes each link in turn. DeleteItem turns each delete outcome into a pair: the
 * first flag means deleted, and the second means a warning was registered as allowable and the
 * delete should be tried again. Known failures add a keyed message and stop the run at the first
 * item that cannot be removed.
 */
using System;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using static Sage.Accounting.Application;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.SupplierPriceList.Server.Validation
{
    public class StockItemSupplierDeleteValidator : DTOValidatorBase<ItemToDelete>
    {
        private readonly ISupplierPriceListSDAO _supplierPriceListSDAO;

        public StockItemSupplierDeleteValidator(ISupplierPriceListSDAO supplierPriceListSDAO)
        {
            if (supplierPriceListSDAO == null) throw new ArgumentNullException("supplierPriceListSDAO");
            _supplierPriceListSDAO = supplierPriceListSDAO;
        }

        protected override bool InternalValidate(ItemToDelete objectToValidate)
        {
            StockItemSuppliers stockItemSuppliers = this._supplierPriceListSDAO.FindStockItemSupplier(objectToValidate.Supplier);

            var results = new List<StockItemSupplier>();

            foreach (StockItemSupplier stockItemSupplier in stockItemSuppliers)
            {
                // A null DeleteAllCodes counts as false, so when Codes is also null nothing is
                // selected, nothing is deleted and the result is true.
                if (objectToValidate.DeleteAllCodes.GetValueOrDefault() ||
                    (objectToValidate.Codes != null && objectToValidate.Codes.Contains(stockItemSupplier.Item.Code)))
                {
                    results.Add(stockItemSupplier);
                }
            }

            // The selection is stored before any delete is attempted, so it holds every matched
            // link even when the loop stops early.
            objectToValidate.SageObject = results;

            for (int i = 0; i <= results.Count - 1; i++) {
                var success = this.DeleteItem(objectToValidate.Supplier, results[i]);
                // On an allowable warning the same link is deleted a second time, now with its
                // warning type in AllowableWarnings. Only the second attempt's first flag decides
                // success, and items after a failing one are left untouched.
                if (success.Item2) {
                    success = this.DeleteItem(objectToValidate.Supplier, results[i]);
                }
                if (!success.Item1) {
                    return false;
                }
            }

            return true;

        }

        private (bool, bool) DeleteItem(string supplier, StockItemSupplier objectToDelete) {
            try {
                objectToDelete.Delete();
            }
            catch (CannotRemoveItemWithNonZeroStockLevelException)
            {
                this.AddMessage("CannotRemoveItemWithNonZeroStockLevelException", objectToDelete.Item.Code);
                return (false, false);
            }
            catch (SupplierHasOutstandingOrdersException)
            {
                this.AddMessage("SupplierHasOutstandingOrdersException", new[] { supplier, objectToDelete.Item.Code });
                return (false, false);
            }
            catch (PreferredSupplierDeletedException)
            {
                AllowableWarnings.Add(objectToDelete, typeof(PreferredSupplierDeletedException));
                return (false, true);
            }
            catch (DeleteSupplierException)
            {
                AllowableWarnings.Add(objectToDelete, typeof(DeleteSupplierException));
                return (false, true);
            }
            catch (DeleteLastSupplierException)
            {
                AllowableWarnings.Add(objectToDelete, typeof(DeleteLastSupplierException));
                return (false, true);
            }
            catch (Exception ex)
            {
                this.AddMessage("Generic", string.Concat(objectToDelete.Item.Code, " : " + ex.Message));
                return (false, false);
            }
            return (true, false);
        }
    }
}
