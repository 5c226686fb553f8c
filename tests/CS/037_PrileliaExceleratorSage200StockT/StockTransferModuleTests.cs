/*
 * Runs the stock transfers Excelerator over a seven-column sheet and checks each outcome against
 * the bin quantities the company holds for BOLT. Sheet builds the module's container, with
 * printing replaced by a stub that throws, and names the transfer ranges for rows 2 to 4. Each
 * test reads the bin levels before the command and compares them afterwards, so stock moved by
 * earlier tests does not upset the checks. Failures come back through the fixture's User, either
 * as shown events or as an exception thrown out of SaveBatch.
 */
using System;
using System.Linq;
using Autofac;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.StockTransfers;
using Prilelia.Excelerator.Sage200.StockTransfers;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.StockTransfers.Server;
using Prilelia.Tests.Sage200Client;
using Prilelia.Tests.StockServer;
using Sage.Accounting.Exceptions;
using Sage.Accounting.Stock;
using Xunit;
using StockTransfersExcelerator = Prilelia.Excelerator.Sage200.StockTransfers.Excelerator;

namespace Prilelia.Tests.StockTransfersClient
{
    // The stock transfers module's options, kept under the tests' own application name.
    public class TransferOptions : StockTransfersOptionsService
    {
        protected override string ApplicationName => "Sage200StockTransfersTests";
    }

    public class NoTransferPrint : IItemPrint
    {
        /// <summary>
        /// Any call to print throws NotSupportedException, so a save that tried to print would fail
        /// the test.
        /// </summary>
        public void PrintItems() => throw new NotSupportedException();
    }

    // The stock transfers module as 037's StockTransferObjectBindings and 073's server bindings
    // join it (less the pick lists and the print picker), moving the demo company's M6 bolts
    // between the bins of the Home warehouse.
    [Collection(StockModule.Company)]
    public class StockTransferModuleTests
    {
        /// <summary>
        /// Each call builds a new container, so a test's service, Excelerator and registrations
        /// last only as long as its using block.
        /// </summary>
        private static ClientModule Sheet()
        {
            var f = new ClientModule(new StockTransfersStandardObjectBindings(), builder =>
            {
                builder.RegisterInstance(new TransferOptions()).As<IOptionsConfigurationService>();
                builder.Register(c =>
                {
                    var sageApp = c.Resolve<ISageApplication>();
                    return new StockTransfersExcelMetadataSource(c.Resolve<IOptionsConfigurationService>(), () => sageApp.SageVersion);
                }).As<IExcelMetaDataSource>();
                builder.RegisterType<StockTransfersExceleratorService>().As<ExceleratorServicesBase>().InstancePerLifetimeScope();
                builder.RegisterInstance(new NoTransferPrint()).As<IItemPrint>();
                builder.RegisterAggregateService<IS200ExceleratorBaseServiceAggregate>();
                // The Excelerator is registered both under the name Excelerator and as
                // ExceleratorBase, one instance per lifetime scope.
                builder.RegisterType<StockTransfersExcelerator>().Named("Excelerator", typeof(StockTransfersExcelerator)).As<ExceleratorBase>().InstancePerLifetimeScope();
            });
            // Every range covers rows 2 to 4, so the sheet holds at most three transfers.
            f.AddRange("StockTransferDTO.StockCode", "$A$2:$A$4");
            f.AddRange("StockTransferDTO.StockLocation.Warehouse", "$B$2:$B$4");
            f.AddRange("StockTransferDTO.StockLocation.BinDTO.Bin", "$C$2:$C$4");
            f.AddRange("StockTransferDTO.TransferredTo.Warehouse", "$D$2:$D$4");
            f.AddRange("StockTransferDTO.TransferredTo.BinDTO.Bin", "$E$2:$E$4");
            f.AddRange("StockTransferDTO.Reference", "$F$2:$F$4");
            f.AddRange("StockTransferDetailDTO.Quantity", "$G$2:$G$4");
            return f;
        }

        /// <summary>
        /// The source bin is always A1 and the destination always Home's A2, so only the source
        /// warehouse varies. The Nowhere test relies on this to make the warehouse the row's one
        /// fault.
        /// </summary>
        private static void Row(ClientModule f, int row, string code, string fromWarehouse, string reference, object quantity)
        {
            f.Set("A" + row, code); f.Set("B" + row, fromWarehouse); f.Set("C" + row, "A1");
            f.Set("D" + row, "Home"); f.Set("E" + row, "A2"); f.Set("F" + row, reference); f.Set("G" + row, quantity);
        }

        /// <summary>
        /// Reads the quantity straight from the accounting StockItems collection rather than the
        /// module's API, so it shows what posting changed. Single throws unless BOLT has exactly
        /// one bin of that name.
        /// </summary>
        private static decimal InBin(string bin) =>
            new StockItems()["BOLT"].Locations.Cast<BinItem>().Single(b => b.BinName == bin).QuantityInStock;

        [Fact]
        public void SaveBatch_MovesEachRowsQuantityBetweenItsBins()
        {
            using (var f = Sheet())
            {
                // Capturing both bins first turns the check into a difference: rows of 3 and 2
                // should leave A1 at a1 - 5 and A2 at a2 + 5.
                var (a1, a2) = (InBin("A1"), InBin("A2"));
                var (first, second) = (StockModule.Unique("T"), StockModule.Unique("T"));
                Row(f, 2, "BOLT", "Home", first, 3);
                Row(f, 3, "BOLT", "Home", second, 2);

                f.Excelerator<StockTransfersExcelerator>().SaveBatch();

                Assert.Equal((a1 - 5, a2 + 5), (InBin("A1"), InBin("A2")));
                var results = f.User.Results.Single();
                Assert.Equal("2 Stocks have been saved.", results.Header);
                // The results list keeps sheet order, and its first column holds each transfer's
                // reference.
                Assert.Equal(new[] { first, second }, results.ResultsList.Cast<System.Collections.IList>().Select(x => x[0]));
            }
        }

        [Fact]
        public void SaveBatch_ReportsAnInvalidRowsFailureWithItsRow_AndMovesNothing()
        {
            using (var f = Sheet())
            {
                var a1 = InBin("A1");
                Row(f, 2, "BOLT", "Nowhere", StockModule.Unique("T"), 3);

                f.Excelerator<StockTransfersExcelerator>().SaveBatch();

                var error = f.User.Shown.OfType<BusinessErrorDTOEvent>().Single().ErrorMessageDto;
                // SourceId counts data rows from 1, so the sheet's row 2 reports as 1, and row 3
                // as 2 in the validation test below.
                Assert.Equal(("Invalid Warehouse.", (object)1), (error.Description, error.SourceId));
                Assert.Equal(a1, InBin("A1"));
            }
        }

        [Fact]
        public void SaveBatch_OfMoreThanTheBinHolds_EndsWithTheStockLevelWarningOnItsRow_AndMovesNothing()
        {
            using (var f = Sheet())
            {
                var a1 = InBin("A1");
                // 999999 exceeds what A1 holds, so the save raises a stock-level warning. With
                // ContinueOnWarning not set, the warning ends the save and nothing is posted.
                Row(f, 2, "BOLT", "Home", StockModule.Unique("T"), 999999);

                f.Excelerator<StockTransfersExcelerator>().SaveBatch();

                var warning = f.User.Shown.OfType<BusinessWarningUIEvent>().Single().WarningArgs.WarningData;
                Assert.Equal(("The transfer would take the stock level of BOLT in A1 below zero.", (object)1), (warning.Parameters.Single(), warning.SourceId));
                Assert.Equal(a1, InBin("A1"));
            }
        }

        // Answered "Continue", the transfer is posted as the save builds it, with the stock check
        // on: refused with the stock-level message, and nothing is said saved.
        [Fact]
        public void SaveBatch_OfMoreThanTheBinHolds_AnsweredContinue_IsRefusedAtPosting_AndMovesNothing()
        {
            using (var f = Sheet())
            {
                var a1 = InBin("A1");
                // Answering Continue lets the save post. The stock check at posting then throws
                // StockLevelBelowZeroException out of SaveBatch before any results are reported.
                f.User.ContinueOnWarning = true;
                Row(f, 2, "BOLT", "Home", StockModule.Unique("T"), 999999);

                var refused = Assert.Throws<StockLevelBelowZeroException>(() => f.Excelerator<StockTransfersExcelerator>().SaveBatch());

                Assert.Equal("The transfer would take the stock level of BOLT in A1 below zero.", refused.Message);
                Assert.Empty(f.User.Results);
                Assert.Equal(a1, InBin("A1"));
            }
        }

        [Fact]
        public void ValidateBatch_ReportsAnUnknownStockItemWithItsRow()
        {
            using (var f = Sheet())
            {
                Row(f, 2, "BOLT", "Home", StockModule.Unique("T"), 1);
                Row(f, 3, "NOSUCH", "Home", StockModule.Unique("T"), 1);

                f.Excelerator<StockTransfersExcelerator>().ValidateBatch();

                // Validation gathers its findings into one alert. Only row 3, with the unknown
                // code, appears in it, so the valid BOLT row adds no entry.
                var error = f.User.Shown.OfType<ValidationResultsAlertEvent>().Single().validationResults.Single();
                Assert.Equal(("Invalid Stock Code.", (object)2), (error.Description, error.SourceId));
            }
        }
    }
}
