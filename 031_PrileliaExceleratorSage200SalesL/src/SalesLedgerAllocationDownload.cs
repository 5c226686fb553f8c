/*
 * Specialises the generic ledger allocation download for the sales ledger in three ways. It reads
 * customer values out of browse rows by column name. It writes the VAT adjustment flag as Y/N
 * after the base detail columns. It fetches outstanding customer credit and debit items from the
 * sales ledger browse services.
 */
using System;
using System.Collections.Generic;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.Allocation;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using BrowseSchema = Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.SalesLedgerAllocation
{
    public class SalesLedgerAllocationDownload : LedgerAllocationDownload<
        SalesAllocationBaseDTO,
        SalesBankAllocationDTO,
        SalesAllocationDTO,
        SalesAllocationDetailDTO>
    {

        readonly ISLBrowseServices _slBrowseServices;

        public SalesLedgerAllocationDownload(
            IExceleratorServicesBaseParams servicesBaseParams,
            ExceleratorServicesBase exceleratorServicesBase,
            ISLBrowseServices slBrowseServices,
            IProductState productState)
            : base(servicesBaseParams, exceleratorServicesBase, productState)
        {
            _slBrowseServices = slBrowseServices ?? throw new ArgumentNullException(nameof(slBrowseServices));
        }

        /// <summary>
        /// The trader list holds one browse row whose values line up by position with the field
        /// names. Each value is found through the index of its field name, and an absent field
        /// leaves that slot empty. Example: fields hold only the reference and name columns and the
        /// row is ["C01","Cust A"]. The result is code "C01", name "Cust A", and short name,
        /// balance and currency "".
        /// </summary>
        protected override (string code, string shortName, string name, string balance, string currency)
            GetTraderValues(List<object> trader, List<string> fields)
        {
            var traders = string.Empty;
            var tradersShort = string.Empty;
            var balance = string.Empty;
            var tradersFullName = string.Empty;
            var currency = string.Empty;

            if (fields.Contains(BrowseSchema.CustomerSchema.Reference))
            {
                traders = trader[fields.IndexOf(BrowseSchema.CustomerSchema.Reference)].ToString();
            }

            if (fields.Contains(BrowseSchema.CustomerSchema.ShortName))
            {
                tradersShort = trader[fields.IndexOf(BrowseSchema.CustomerSchema.ShortName)].ToString();
            }

            if (fields.Contains(BrowseSchema.CustomerSchema.Name))
            {
                tradersFullName = trader[fields.IndexOf(BrowseSchema.CustomerSchema.Name)].ToString();
            }

            // Balance and currency are located by literal column names, not by customer schema
            // constants.
            if (fields.Contains("AccountBalance"))
            {
                balance = trader[fields.IndexOf("AccountBalance")].ToString();
            }

            if (fields.Contains("CurrencySymbol"))
            {
                currency = trader[fields.IndexOf("CurrencySymbol")].ToString();
            }

            // The tuple is positional: the full name goes in the third slot and the balance in the
            // fourth, matching the declared order code, shortName, name, balance, currency.
            return (traders, tradersShort, tradersFullName, balance, currency);
        }

        protected override void PopulateAllocationDetails(ref int rowIndex, SalesAllocationDetailDTO allocation)
        {
            // The base call writes the shared detail columns and may move rowIndex through the ref
            // parameter. The flag below is written on whatever row the base call leaves.
            base.PopulateAllocationDetails(ref rowIndex, allocation);
            // A missing (null) value is written as "N", the same as false, so only an explicit
            // true gives "Y".
            SpreadsheetIOAPI.PutValue<SalesAllocationDetailDTO>(rowIndex, p => p.IsVATAdjustmentDocumentExpected,
                !allocation.IsVATAdjustmentDocumentExpected.HasValue ||
                !allocation.IsVATAdjustmentDocumentExpected.Value
                    ? "N"
                    : "Y");
        }

        protected override LedgerAllocationCreditDebitDTO GetOutstandingItems(AccountItemsGetDataArgs dataArgs)
        {
            // The cast requires the caller to pass a BrowseGetDataArgs; any other
            // AccountItemsGetDataArgs type throws InvalidCastException.
            return _slBrowseServices.GetCustomersCreditDebitEntries((BrowseGetDataArgs)dataArgs);
        }
    }
}
