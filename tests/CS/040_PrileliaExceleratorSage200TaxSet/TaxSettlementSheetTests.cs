/*
 * Posts, through the Sage accounting objects, a customer invoice that is paid all but its tax
 * discount. It then builds a tax settlement sheet whose one row names that invoice and a new
 * credit note. The sheet's ranges are validated, the sheet is loaded into a DTO, and that DTO goes
 * through the server's AutoAllocate and Save. The test checks the allocated amount, and then the
 * posted credit note's tax and outstanding value as Sage reports them.
 */
using System;
using System.Linq;
using Autofac;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.TaxSettlement;
using Prilelia.Excelerator.Sage200.TaxSettlement;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;
using Prilelia.Sage200.Finance.Types.SalesLedger.TaxSettlementCreditNote;
using Prilelia.Sage200.TaxSettlement.Server;
using Prilelia.Tests.OrderClients;
using Sage.Accounting.CashBook;
using Sage.Accounting.SalesLedger;
using Sage.Accounting.TradeLedger;
using Xunit;

namespace Prilelia.Tests.TaxSettlementClient
{
    // The tax settlement sheet as TaxSettlementObjectBindings (040) joins it - its options, 032's
    // layout and sheet service - over the tax settlement server (107). TaxSettlementExcelerator
    // takes the customers pick list (a WPF window) in its constructor, so it cannot be built under
    // Mono: the sheet is read and handed to the server as its jobs do.
    [Collection("Sage 200 company")]
    public class TaxSettlementSheetTests
    {
        // An invoice of 120 with a tax discount of 0.50 and a receipt of 119.50 allocated to it.
        private static string InvoicePaidButForItsTaxDiscount()
        {
            // The unique reference becomes the invoice's number. The receipt and the sheet's
            // credit note derive their numbers from it, so every later lookup by InstrumentNo
            // finds one entry.
            var reference = OrderSheet.Unique("TS");
            // Single throws unless the company has exactly one customer ABB001.
            var customer = new Customers().Cast<Customer>().Single(c => c.Reference == "ABB001");
            var invoice = SalesInvoiceInstrumentFactory.Factory.CreateNew();
            invoice.Customer = customer;
            invoice.InstrumentNo = reference;
            invoice.NetValue = 100m;
            invoice.TaxValue = 20m;
            invoice.TaxDiscountValue = 0.5m;
            // The tax analysis is cleared and given one item of 20, so it agrees with the 20 of
            // TaxValue.
            invoice.TaxAnalysisItems.Clear();
            invoice.TaxAnalysisItems.AddNew().TaxAmount = 20m;
            invoice.Update();
            var receipt = SalesBankReceiptInstrumentFactory.Factory.CreateNew();
            receipt.Customer = customer;
            // Single throws unless there is exactly one bank 1200.
            receipt.Bank = new Banks().Cast<Bank>().Single(b => b.Reference == "1200");
            receipt.InstrumentNo = reference + "R";
            receipt.NetValue = 119.5m;
            receipt.Update();
            var allocation = SalesAllocationAdjustmentFactory.Factory.CreateNew();
            allocation.Trader = customer;
            // Allocating 119.50 of the 120 gross (100 net plus 20 tax) leaves the invoice 0.50
            // outstanding, equal to its tax discount.
            allocation.DebitEntries.Cast<TradingAllocationEntryView>().Single(e => e.InstrumentNo == reference).AllocateThisTime = 119.5m;
            // The receipt is found by its number, which is the invoice's with "R" appended, and
            // all 119.50 of it is allocated.
            allocation.CreditEntries.Cast<TradingAllocationEntryView>().Single(e => e.InstrumentNo == reference + "R").AllocateThisTime = 119.5m;
            allocation.Allocate();
            return reference;
        }

        [Fact]
        public void TheSheetsCreditNoteIsAutoAllocatedToTheInvoiceOnItAndSettlesIt()
        {
            var reference = InvoicePaidButForItsTaxDiscount();
            using (var f = new OrderSheet(new StandardObjectBindings(), builder =>
            {
                builder.RegisterType<TaxSettlementOptionsService>().As<IOptionsConfigurationService>().InstancePerLifetimeScope();
                builder.Register<IExcelMetaDataSource>(c => new TaxSettlementExcelMetaDataSource(c.Resolve<IOptionsConfigurationService>(), () => 19));
                builder.RegisterType<TaxSettlementExceleratorService>().As<ExceleratorServicesBase>();
            }))
            {
                f.AddRange("TaxSettlementAccountDTO.Account", "$A$2:$A$4", true);
                f.AddRange("TaxSettlementAccountDTO.Reference", "$B$2:$B$4", true);
                f.AddRange("TaxSettlementDetailDTO.Reference", "$C$2:$C$4", true);
                f.AddRange("TaxSettlementDetailDTO.AllocateAmount", "$D$2:$D$4");
                // Row 2 names customer ABB001, the credit note "C" plus the invoice number, and
                // the invoice. Its allocate amount starts at 0 so that AutoAllocate has to fill
                // it.
                f.Set("A2", "ABB001"); f.Set("B2", "C" + reference); f.Set("C2", reference); f.Set("D2", 0);
                var api = f.Module<ITaxSettlementCreditNoteAPI>();

                // Range validation must report nothing before the sheet is loaded.
                Assert.Empty(f.Module<RangeStatusValidator>().ValidateRanges());
                var sheet = f.Module<ExceleratorServicesBase>().LoadSheet();
                var allocated = (TaxSettlementCreditNoteBaseDTO)api.AutoAllocate(sheet);
                // The order matters: AutoAllocate fills the allocation amounts into the loaded
                // DTO, and only that result is saved.
                var saved = api.Save(allocated);

                Assert.Empty(saved.ErrorList);
                // The allocation picks up exactly the invoice's remaining 0.50.
                Assert.Equal(0.5m, allocated.TraderAllocationList.Single().TaxDiscountDetailsList.Single().AllocateAmount);
                var credit = new PostedSalesAccountEntries().Cast<PostedSalesAccountEntry>().Single(e => e.InstrumentNo == "C" + reference);
                // The posted credit note carries 0.50 of tax and has nothing outstanding, so it is
                // wholly allocated against the invoice.
                Assert.Equal(new[] { 0.5m, 0m }, new[] { credit.DocumentTaxValue, credit.DocumentOutstandingValue });
            }
        }
    }
}
