/*
 * Checks the stock transfer API by moving BOLT between bins of the Home warehouse. Bin quantities
 * are read straight from the stock objects before and after each save. Every expectation is
 * relative to quantities read at the start of a test, so runs can repeat even though each
 * successful transfer changes the company's stock. Batch builds one transfer with SourceId 1 and a
 * single detail line, so failures are expected against row 1.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Prilelia.API.Types.Licence;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.StockTransfer;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.StockTransfers.Server;
using Prilelia.Tests.StockServer;
using Sage.Accounting.Reporting;
using Sage.Accounting.Stock;
using Xunit;

namespace Prilelia.Tests.StockTransfersServer
{
    // The stock transfers module's server API as its bindings join it, moving the demo company's
    // M6 bolts between the bins of the Home warehouse.
    [Collection(StockModule.Company)]
    public class StockTransferTests
    {
        /// <summary>
        /// The destination warehouse is always Home. The quantity is nullable so that a transfer
        /// with no quantity can be sent.
        /// </summary>
        private static StockTransferBaseDTO Batch(string code, string fromWarehouse, string fromBin, string toBin, decimal? quantity, string reference)
        {
            var transfer = new StockTransferDTO { StockCode = code, Reference = reference, SourceId = 1 };
            transfer.StockLocation.Warehouse = fromWarehouse;
            transfer.StockLocation.BinDTO.Bin = fromBin;
            transfer.TransferredTo.Warehouse = "Home";
            transfer.TransferredTo.BinDTO.Bin = toBin;
            transfer.StockTransferDetailList.Add(new StockTransferDetailDTO { Quantity = quantity });
            var batch = new StockTransferBaseDTO();
            batch.StockTransferList.Add(transfer);
            return batch;
        }

        /// <summary>
        /// Reads a bin's quantity without going through the API under test. Single throws if BOLT
        /// has no bin of that name.
        /// </summary>
        private static decimal InBin(string bin) =>
            new StockItems()["BOLT"].Locations.Cast<BinItem>().Single(b => b.BinName == bin).QuantityInStock;

        [Fact]
        public void TransferMovesTheQuantityBetweenBinsAndPrintsInTheTransactionHistory()
        {
            using (var container = StockModule.Build(new StockTransfersStandardObjectBindings()))
            {
                var api = StockModule.Api<IStockTransfersAPI>(container);
                var reference = StockModule.Unique("T");
                var a1 = InBin("A1");
                var a2 = InBin("A2");

                // Moving 4 from A1 to A2 means that with, say, 10 and 3 before, the bins hold 6
                // and 7 after.
                var saved = api.Save(Batch("BOLT", "Home", "A1", "A2", 4, reference));

                Assert.Empty(saved.ErrorList);
                Assert.Equal(a1 - 4, InBin("A1"));
                Assert.Equal(a2 + 4, InBin("A2"));
                Assert.True(api.PrintItems(new StockTransferPrintingCriteria { Codes = new List<string> { "BOLT" } }, @"stock\Stock Transaction History.report"));
                var report = File.ReadAllText(Report.LastFile);
                Assert.Contains("StockItemCode = BOLT", report);
                // The unique reference picks out exactly one line of the history, the one for this
                // transfer. The transaction text is checked on that line only.
                Assert.Contains("TransactionType=Transfer; ItemID=3", report.Split('\n').Single(l => l.Contains("Reference=" + reference)));
            }
        }

        [Fact]
        public void InvalidTransfersComeBackWithTheirFailureAndMoveNothing()
        {
            using (var container = StockModule.Build(new StockTransfersStandardObjectBindings()))
            {
                var api = StockModule.Api<IStockTransfersAPI>(container);
                var a1 = InBin("A1");

                string Failure(StockTransferBaseDTO batch)
                {
                    var error = api.Save(batch).ErrorList.Single();
                    Assert.Equal(1, error.SourceId);
                    return error.MessageId + ": " + error.Description;
                }

                Assert.Equal("InvalidStockCode: Invalid Stock Code.", Failure(Batch("NOSUCH", "Home", "A1", "A2", 1, "X")));
                Assert.Equal("InvalidWarehouse: Invalid Warehouse.", Failure(Batch("BOLT", "Nowhere", "A1", "A2", 1, "X")));
                Assert.Equal("NoQuantity: Transfer quantity is not valid for this Stock Item.", Failure(Batch("BOLT", "Home", "A1", "A2", null, "X")));
                // After three refused batches, A1 still holds its starting quantity, so none of
                // them moved stock.
                Assert.Equal(a1, InBin("A1"));
            }
        }

        [Fact]
        public void UnlicensedSaveIsRefused()
        {
            var licence = new StockLicence { Summary = new LicenceDataDTO { IsLicenced = false } };
            using (var container = StockModule.Build(new StockTransfersStandardObjectBindings(), licence))
            {
                var api = StockModule.Api<IStockTransfersAPI>(container);
                var a1 = InBin("A1");

                var ex = Assert.Throws<LicenceException>(() => api.Save(Batch("BOLT", "Home", "A1", "A2", 1, "X")));

                Assert.Equal("ES200STTSTPR Error: Product not licenced", ex.Message);
                // The refused save leaves A1 as it was read before the call.
                Assert.Equal(a1, InBin("A1"));
            }
        }
    }
}
