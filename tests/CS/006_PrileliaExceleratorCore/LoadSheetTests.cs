/*
 * Checks how order rows on named column ranges load into an OrderBatchDTO with nested lines, how a
 * batch is written back, and which layout errors are found before rows are read. Each test names
 * ranges on the fixture's Excel sheet, fills cells and runs ValidateRanges; the tests that load,
 * write, measure or clear do so through SpreadsheetIOAPI only after that. As the tests expect it,
 * a row with an order reference opens an order, and a keyed row without one adds a line to the
 * order above.
 */
using System.Linq;
using Prilelia.Excelerator.Types.Exceptions;
using Xunit;

namespace Prilelia.Tests.ExceleratorCore
{
    // Reading the sheet into the module's DTOs and writing them back, through 006's
    // SpreadsheetIOAPI on 010's Excel adapter, as a module's services do.
    [Collection(SheetFixture.Collection)]
    public class LoadSheetTests
    {
        /// <summary>
        /// Names the order reference and customer in A and B and the lines' item code and quantity
        /// in C and D, all on rows 2 to 5, so the detail ranges agree in size; the item code is the
        /// key range the layout names.
        /// </summary>
        private static SheetFixture OrderSheet()
        {
            var f = new SheetFixture();
            f.AddRange("OrderDTO.Reference", "$A$2:$A$5");
            f.AddRange("OrderDTO.Customer", "$B$2:$B$5");
            f.AddRange("OrderLineDTO.ItemCode", "$C$2:$C$5");
            f.AddRange("OrderLineDTO.Quantity", "$D$2:$D$5");
            return f;
        }

        [Fact]
        public void LoadSheetReadsOrdersAndTheirLines()
        {
            using (var f = OrderSheet())
            {
                // Row 2 opens ORD1 with line ITEM1, row 3 has no reference so ITEM2 joins ORD1,
                // and row 4 opens ORD2 with ITEM3; row 5 stays empty.
                f.Set("A2", "ORD1"); f.Set("B2", "CUST1"); f.Set("C2", "ITEM1"); f.Set("D2", 2);
                f.Set("C3", "ITEM2"); f.Set("D3", 3.5);
                f.Set("A4", "ORD2"); f.Set("B4", "CUST2"); f.Set("C4", "ITEM3"); f.Set("D4", 1);

                Assert.Empty(f.RangeStatusValidator.ValidateRanges());
                var batch = f.SpreadsheetIOAPI.LoadSheet<OrderBatchDTO>();

                // ORD1 and ORD2 come from the first and third rows of the ranges, sheet rows 2 and
                // 4, which is where the SourceId values 1 and 3 below come from.
                Assert.Equal(new[] { "ORD1", "ORD2" }, batch.Orders.Select(o => o.Reference));
                Assert.Equal(new[] { "ITEM1", "ITEM2" }, batch.Orders[0].Lines.Select(l => l.ItemCode));
                Assert.Equal(3.5, batch.Orders[0].Lines[1].Quantity);
                // Each order knows the sheet row it came from, for the results written back.
                Assert.Equal(new object[] { 1, 3 }, batch.Orders.Select(o => o.SourceId));
            }
        }

        [Fact]
        public void RowsWithoutAKeyValueAreSkipped()
        {
            using (var f = OrderSheet())
            {
                // Row 2 holds ORD1 and ITEM1; row 3 has a quantity but no item code, the key
                // value, so it is skipped; row 4 has ITEM2 and no reference, so it becomes ORD1's
                // second line.
                f.Set("A2", "ORD1"); f.Set("C2", "ITEM1");
                f.Set("D3", 7);
                f.Set("C4", "ITEM2");

                f.RangeStatusValidator.ValidateRanges();
                var batch = f.SpreadsheetIOAPI.LoadSheet<OrderBatchDTO>();

                Assert.Equal(new[] { "ITEM1", "ITEM2" }, batch.Orders.Single().Lines.Select(l => l.ItemCode));
                // Rows 2 and 4 are the two keyed records. The count is read through a second
                // Resolve, so it shows here only if the container returns the instance that did
                // the load.
                Assert.Equal(2, f.SpreadsheetIOAPI.RecordsFound);
            }
        }

        [Fact]
        public void PutDTOToSheetWritesOrdersAndLines()
        {
            using (var f = OrderSheet())
            {
                var batch = new OrderBatchDTO();
                var order = new OrderDTO { Reference = "ORD9", Customer = "CUST9" };
                order.Lines.Add(new OrderLineDTO { ItemCode = "A1", Quantity = 4 });
                order.Lines.Add(new OrderLineDTO { ItemCode = "B2", Quantity = 5 });
                batch.Orders.Add(order);

                f.RangeStatusValidator.ValidateRanges();
                f.SpreadsheetIOAPI.PutDTOToSheet(batch);

                Assert.Equal("ORD9", f.Get("A2"));
                Assert.Equal("CUST9", f.Get("B2"));
                Assert.Equal(new object[] { "A1", "B2" }, new[] { f.Get("C2"), f.Get("C3") });
                Assert.Equal(5d, System.Convert.ToDouble(f.Get("D3")));
            }
        }

        [Fact]
        public void TheKeyRangesExtentCountsItsLastRow()
        {
            using (var f = OrderSheet())
            {
                // A download appended to the sheet starts one row past this extent.
                f.Set("C2", "ITEM1"); f.Set("C5", "ITEM4");
                f.RangeStatusValidator.ValidateRanges();

                // The key range covers C2:C5 and its last filled cell is C5, the fourth row of the
                // range, so the extent is 4 even though C3 and C4 are empty.
                Assert.Equal(4, f.SpreadsheetIOAPI.GetRangeExtent(f.SpreadsheetIOAPI.GetKeyRange().RangeName));
            }
        }

        [Fact]
        public void ClearAllRangesKeepsHeadersWhenAsked()
        {
            using (var f = OrderSheet())
            {
                // The customer name is added again on the single cell B1 above the data rows;
                // clearing with true keeps that header value while emptying C2, and clearing with
                // false empties B1 too.
                f.AddRange("OrderDTO.Customer", "$B$1");
                f.Set("B1", "CUST1"); f.Set("A2", "ORD1"); f.Set("C2", "ITEM1");
                f.RangeStatusValidator.ValidateRanges();

                f.SpreadsheetIOAPI.ClearAllRanges(true);
                Assert.Equal("CUST1", f.Get("B1"));
                Assert.Null(f.Get("C2"));

                f.SpreadsheetIOAPI.ClearAllRanges(false);
                Assert.Null(f.Get("B1"));
            }
        }
    }

    // The sheet layout checks that stop a validate or save before any row is read.
    [Collection(SheetFixture.Collection)]
    public class RangeCheckTests
    {
        [Fact]
        public void MissingMandatoryRangeIsReported()
        {
            using (var f = new SheetFixture())
            {
                f.AddRange("OrderLineDTO.ItemCode", "$C$2:$C$5");

                var errors = f.RangeStatusValidator.ValidateRanges();

                var missing = Assert.Single(errors, e => e.MessageId == "MandatoryRangeMissing");
                Assert.Equal("OrderDTO.Reference", missing.SourceId);
            }
        }

        [Fact]
        public void DetailRangesOfDifferentSizesAreReported()
        {
            using (var f = new SheetFixture())
            {
                f.AddRange("OrderDTO.Reference", "$A$2:$A$5");
                f.AddRange("OrderLineDTO.ItemCode", "$C$2:$C$5");
                f.AddRange("OrderLineDTO.Quantity", "$D$2:$D$9");

                Assert.NotEmpty(f.RangeStatusValidator.ValidateRanges());
            }
        }

        [Fact]
        public void LoadingWithoutTheKeyRangeFails()
        {
            using (var f = new SheetFixture())
            {
                // The layout's key range is the item code, which is not named here, so the load
                // throws an ExceleratorException or a subtype even after validation has run.
                f.AddRange("OrderDTO.Reference", "$A$2:$A$5");
                f.Set("A2", "ORD1");
                f.RangeStatusValidator.ValidateRanges();

                Assert.ThrowsAny<ExceleratorException>(() => f.SpreadsheetIOAPI.LoadSheet<OrderBatchDTO>());
            }
        }

        [Fact]
        public void TextLongerThanTheFieldFailsTheLoad()
        {
            using (var f = new SheetFixture())
            {
                f.AddRange("OrderDTO.Reference", "$A$2:$A$5");
                f.AddRange("OrderLineDTO.ItemCode", "$C$2:$C$5");
                // The item code field allows 6 characters and ITEM1234567 has 11, so the load
                // fails with an overrun that names the field.
                f.Set("A2", "ORD1"); f.Set("C2", "ITEM1234567");
                f.RangeStatusValidator.ValidateRanges();

                var ex = Assert.Throws<ExceleratorStringOverrunException>(() => f.SpreadsheetIOAPI.LoadSheet<OrderBatchDTO>());
                Assert.Contains("ItemCode", ex.Message);
            }
        }
    }
}
