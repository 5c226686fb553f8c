/*
 * Checks how the customer service moves customers between DTO lists and a sheet whose
 * AccountReference and Name ranges cover only rows 2 to 4. CustomerSheet builds that sheet. Each
 * test resolves the service or a browse either from the sheet's container or from a child lifetime
 * scope. Registrations made in a child scope (an event handler that counts confirmations, or an
 * aggregate service for browse parameters) let a test observe or feed the service without touching
 * the shared container.
 */
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.Excelerator.Sage200.Services.Customers;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Xunit;

namespace Prilelia.Tests.Sage200
{
    // The customer sheet (032's trader layout and service): downloaded customers go into the
    // rows the sheet has free, and the user is told when the rows run out.
    [Collection(Sage200Sheet.Collection)]
    public class CustomerServiceTests
    {
        /// <summary>
        /// Counts each DisplayConfirmationEvent it handles; it is registered only in one test's
        /// child scope, so only that test's events reach it.
        /// </summary>
        private class Confirmations : IHandleEvent<DisplayConfirmationEvent>
        {
            public int Asked;
            public void Handle(DisplayConfirmationEvent @event) => Asked++;
        }

        // The Y/N list (049) that the trader browses attach to the On Hold column, in a form that
        // lets the user pick several rows, as a subclass may; the picked rows are copied as the
        // list's OK copies them.
        private class SeveralYesNo : YesNoBrowse
        {
            /// <summary>
            /// Multi-selection is switched on in the constructor, before any pick is made.
            /// </summary>
            public SeveralYesNo(IBrowseExceleratorBaseParams browseParams) : base(browseParams) => IsMultiSelectionAllowed = true;

            /// <summary>
            /// Codes with no match in GetData are dropped, and the rows keep GetData's order rather
            /// than the order of the arguments.
            /// </summary>
            public void Pick(params string[] codes) => InternalCopyResults(GetData().Where(x => codes.Contains(x.Code)).ToList());
        }

        private static Sage200Sheet CustomerSheet(CustomerOptions options = null)
        {
            // A null options argument falls back to a fresh CustomerOptions; the ranges hold three
            // rows, which caps how many customers fit.
            var sheet = new Sage200Sheet(typeof(CustomerBaseDTO), options ?? new CustomerOptions(), o => new CustomersExcelMetadataSource(o, () => 20));
            sheet.AddRange("CustomerDTO.AccountReference", "$A$2:$A$4");
            sheet.AddRange("CustomerDTO.Name", "$B$2:$B$4");
            return sheet;
        }

        [Fact]
        public void PutTraderToSheet_FromADownload_FillsOnlyTheRowsWithNoAccount()
        {
            using (var f = CustomerSheet())
            {
                // Row 2 already holds an account, so a download must leave it alone.
                f.Set("A2", "KEEP01"); f.Set("B2", "Kept Ltd");
                var customers = new List<CustomerDTO>
                {
                    new CustomerDTO { AccountReference = "NEW01", Name = "First Ltd" },
                    new CustomerDTO { AccountReference = "NEW02", Name = "Second Ltd" }
                };

                f.Container.Resolve<CustomerExceleratorService>().PutTraderToSheet(customers, 1, true);

                // With row 2 taken, the two downloaded customers land in rows 3 and 4, in list
                // order.
                Assert.Equal(new object[] { "KEEP01", "NEW01", "NEW02" }, new[] { f.Get("A2"), f.Get("A3"), f.Get("A4") });
                Assert.Equal(new object[] { "Kept Ltd", "First Ltd", "Second Ltd" }, new[] { f.Get("B2"), f.Get("B3"), f.Get("B4") });
            }
        }

        [Fact]
        public void PutTraderToSheet_WithMoreCustomersThanRows_WritesWhatFitsAndSaysSo()
        {
            var confirmations = new Confirmations();
            using (var f = CustomerSheet())
            using (var scope = f.Container.BeginLifetimeScope(b => b.RegisterInstance(confirmations).As<IHandleEvent<DisplayConfirmationEvent>>()))
            {
                // Four customers, C01 to C04, for three rows.
                var customers = Enumerable.Range(1, 4).Select(i => new CustomerDTO { AccountReference = "C0" + i, Name = "Customer " + i }).ToList();

                scope.Resolve<CustomerExceleratorService>().PutTraderToSheet(customers, 1, true);

                // C04 has no row left and is not written; the user is told through one
                // confirmation event.
                Assert.Equal(new object[] { "C01", "C02", "C03" }, new[] { f.Get("A2"), f.Get("A3"), f.Get("A4") });
                Assert.Equal(1, confirmations.Asked);
            }
        }

        [Fact]
        public void YesNoList_WithSeveralRowsPicked_WritesEachToItsOwnRow()
        {
            using (var f = CustomerSheet())
            using (var scope = f.Container.BeginLifetimeScope(b => b.RegisterAggregateService<IBrowseExceleratorBaseParams>()))
            {
                f.AddRange("CustomerDTO.OnHold", "$C$2:$C$4");
                var browseParams = scope.Resolve<IBrowseExceleratorBaseParams>();
                browseParams.ProductState = null;
                // CurrentRange is the OnHold column's metadata, which is where the picked codes
                // are written.
                var list = new SeveralYesNo(browseParams) { CurrentRange = scope.Resolve<IExcelMetaDataCache>().GetData()["CustomerDTO.OnHold"], Index = 1 };

                list.Pick("Y", "N");

                // Y goes to C2 and N to C3, one per row; C4 stays empty because only two codes
                // were picked.
                Assert.Equal(new object[] { "Y", "N", null }, new[] { f.Get("C2"), f.Get("C3"), f.Get("C4") });
            }
        }

        [Fact]
        public void Validate_ReadsOneCustomerARow_WithTheSaveImmediatelyOption()
        {
            var options = new CustomerOptions();
            // The option is stored as the string "True" and comes back as a bool on the loaded
            // DTO.
            options.Defaults["SavedValidatedImmediately"] = "True";
            using (var f = CustomerSheet(options))
            {
                f.Set("A2", "C01"); f.Set("B2", "One Ltd");
                f.Set("A3", "C02"); f.Set("B3", "Two Ltd");

                var loaded = (CustomerBaseDTO)f.Container.Resolve<CustomerExceleratorService>().Validate(null, null, null, null, "").DataLoaded;

                // One child per filled row, in row order, each with its own reference and name.
                Assert.Equal(new[] { "C01", "C02" }, loaded.Children.Cast<CustomerDTO>().Select(x => x.AccountReference));
                Assert.Equal(new[] { "One Ltd", "Two Ltd" }, loaded.Children.Cast<CustomerDTO>().Select(x => x.Name));
                Assert.True(loaded.SavedValidatedImmediately);
            }
        }
    }
}
