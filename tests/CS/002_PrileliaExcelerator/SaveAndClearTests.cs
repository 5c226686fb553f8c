/*
 * Drives OrderExcelerator over a sheet with named ranges in rows 2 to 7 for order reference, item
 * code, update status and failure reason. SaveInBatches is expected to split the loaded orders
 * into batches of the given size and send them to OrderAPI. A batch holding a refused order is
 * expected to stop every later batch. ClearAllRanges is expected to act only when the registered
 * confirmation handler answers yes.
 */
using System.Linq;
using Prilelia.Tests.ExceleratorCore;
using Xunit;

namespace Prilelia.Tests.Excelerator
{
    // Saving in batches and clearing the ranges, through a module on 002's base.
    [Collection(SheetFixture.Collection)]
    public class SaveAndClearTests
    {
        /// <summary>
        /// Writes the references into column A and ITEM0, ITEM1 and so on into column C, from row 2
        /// down. Columns E and F are left empty for the save's status and reason. The six-row
        /// ranges take at most six orders, and the caller disposes the fixture.
        /// </summary>
        private static SheetFixture OrderSheet(params string[] references)
        {
            var f = new SheetFixture();
            f.AddRange("OrderDTO.Reference", "$A$2:$A$7");
            f.AddRange("OrderLineDTO.ItemCode", "$C$2:$C$7");
            f.AddRange("OrderDTO.UpdateStatus", "$E$2:$E$7");
            f.AddRange("OrderDTO.ValidationFailureReason", "$F$2:$F$7");
            for (var i = 0; i < references.Length; i++)
            {
                f.Set("A" + (i + 2), references[i]);
                f.Set("C" + (i + 2), "ITEM" + i);
            }
            return f;
        }

        [Fact]
        public void OrdersAreSavedInBatchesAndEachRowGetsItsStatus()
        {
            using (var f = OrderSheet("O1", "O2", "O3", "O4", "O5"))
            {
                var module = OrderModule.Create(f);
                // Each save test validates the ranges before saving, and here no range problems
                // are expected.
                Assert.Empty(module.Excelerator.ValidateRanges());

                var saved = module.Excelerator.SaveInBatches(2);

                // Five orders split by 2 give batches of 2, 2 and 1.
                Assert.Equal(new[] { 2, 2, 1 }, module.API.BatchSizes);
                Assert.Equal(5, saved.Orders.Count);
                // Rows 2 to 6 hold the five orders, and each one must show Saved in column E.
                Assert.All(Enumerable.Range(2, 5), row => Assert.Equal("Saved", f.Get("E" + row)));
            }
        }

        [Fact]
        public void AFailingBatchStopsTheSave()
        {
            using (var f = OrderSheet("O1", "O2", "BAD3", "O4", "O5"))
            {
                var module = OrderModule.Create(f);
                module.Excelerator.ValidateRanges();

                // The batches are O1 and O2, then BAD3 and O4, then O5. The second batch fails, so
                // O5's batch is never sent.
                var saved = module.Excelerator.SaveInBatches(2);

                // The third batch is never sent; the rows of the batches saved before the failing
                // one have their status, and the error comes back for the module to show.
                Assert.Equal(new[] { 2, 2 }, module.API.BatchSizes);
                // Row 3 holds O2 from the saved first batch. Row 6 holds O5 from the unsent third
                // batch, so its status cell stays empty.
                Assert.Equal("Saved", f.Get("E3"));
                Assert.Null(f.Get("E6"));
                Assert.Equal("Order BAD3 refused", Assert.Single(saved.ErrorList).Description);
            }
        }

        [Fact]
        public void ClearAllRangesClearsOnlyWhenTheUserAgrees()
        {
            using (var f = OrderSheet("O1", "O2"))
            {
                var module = OrderModule.Create(f);

                // The confirmation handler writes Answer into the event's Result, which is how the
                // test plays a user saying no.
                module.Answer.Answer = false;
                Assert.False(module.Excelerator.ClearAllRanges());
                Assert.Equal("O1", f.Get("A2"));

                module.Answer.Answer = true;
                Assert.True(module.Excelerator.ClearAllRanges());
                Assert.Null(f.Get("A2"));
                Assert.Null(f.Get("C3"));
            }
        }
    }
}
