/*
 * Applies purchase-ledger details to the shared ledger-allocation download. It reads supplier
 * fields out of a browse row, and after each detail row it writes the VAT adjustment flag. It gets
 * a supplier's outstanding credit and debit entries from the purchase ledger browse services.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Linq;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger.Allocation;
using Prilelia.Excelerator.UI.ViewModels;
using BrowseSchema = Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
#nullable enable

namespace Prilelia.Excelerator.Sage200.PurchaseLedgerAllocation
{
    /// <summary>
    /// Supplier form of the allocation download. The base class calls these overrides while it
    /// writes the selected traders and their items into the sheet.
    /// </summary>
    public class PurchaseLedgerAllocationDownload : LedgerAllocationDownload<PurchaseAllocationBaseDTO, PurchaseBankAllocationDTO, PurchaseAllocationDTO, PurchaseAllocationDetailDTO>
    {
        private readonly IPLBrowseServices _plBrowseServices;

        public PurchaseLedgerAllocationDownload(IExceleratorServicesBaseParams servicesBaseParams, ExceleratorServicesBase exceleratorServicesBase, IPLBrowseServices plBrowseServices,
            IProductState productState) : base(servicesBaseParams, exceleratorServicesBase, productState)
        {
            _plBrowseServices = plBrowseServices ?? throw new ArgumentNullException(nameof(plBrowseServices));
        }

        /// <summary>
        /// `fields` and `trader` line up by index, and a field that is absent gives an empty
        /// string. For example, fields [Reference, Name] with values ["S01", "Supplier One"] give
        /// ("S01", "", "Supplier One", "", "").
        /// </summary>
        protected override (string code, string shortName, string name, string balance, string currency) GetTraderValues(List<object> trader, List<string> fields)
        {
            var accountRef = string.Empty;
            var shortName = string.Empty;
            var accountBalance  = string.Empty;
            var name = string.Empty;
            var currencySymbol = string.Empty;

            if (fields.Contains(BrowseSchema.SupplierSchema.Reference))
            {
                accountRef = trader[fields.IndexOf(BrowseSchema.SupplierSchema.Reference)].ToString();
            }

            if (fields.Contains(BrowseSchema.SupplierSchema.ShortName))
            {
                shortName = trader[fields.IndexOf(BrowseSchema.SupplierSchema.ShortName)].ToString();
            }

            if (fields.Contains(BrowseSchema.SupplierSchema.Name))
            {
                name = trader[fields.IndexOf(BrowseSchema.SupplierSchema.Name)].ToString();
            }

            // Balance and currency are matched by literal column name, not by schema constant.
            if (fields.Contains("AccountBalance"))
            {
                accountBalance = trader[fields.IndexOf("AccountBalance")].ToString();
            }

            if (fields.Contains("CurrencySymbol"))
            {
                currencySymbol = trader[fields.IndexOf("CurrencySymbol")].ToString();
            }

            return (accountRef, shortName, name, accountBalance, currencySymbol);
        }


        /// <summary>
        /// Writes the shared detail columns through the base call first, then adds the
        /// purchase-only flag on the same row.
        /// </summary>
        protected override void PopulateAllocationDetails(ref int rowIndex, PurchaseAllocationDetailDTO allocation)
        {
            base.PopulateAllocationDetails(ref rowIndex, allocation);
            // Only an explicit true writes "Y"; null and false both write "N".
            SpreadsheetIOAPI.PutValue<PurchaseAllocationDetailDTO>(rowIndex, x => x.IsVATAdjustmentDocumentExpected, allocation.IsVATAdjustmentDocumentExpected == null || allocation.IsVATAdjustmentDocumentExpected != true ? "N" : "Y");
        }


        /// <summary>
        /// Outstanding items come straight from the purchase ledger browse services for the given
        /// supplier arguments.
        /// </summary>
        protected override LedgerAllocationCreditDebitDTO GetOutstandingItems(AccountItemsGetDataArgs dataArgs)
        {
            return _plBrowseServices.GetSuppliersCreditDebitEntries(dataArgs);
        }

    }
}
