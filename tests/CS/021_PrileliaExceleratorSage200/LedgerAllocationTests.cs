/*
 * Checks the allocation right-click options of the sales ledger allocation module on the sheet
 * from SalesAllocationClient. Each test writes row 2 of A to D, and lines with a reference in F
 * and an amount in G. It then selects cells in H and reads H after calling Allocate or Unallocate.
 */
using System.Linq;
using Prilelia.Tests.Sage200Modules;
using Xunit;

namespace Prilelia.Tests.Sage200Cash
{
    // The ledger allocation base (021) on the SL module's sheet: the right-click options of the
    // allocation lines.
    [Collection(SageCompany.Name)]
    public class LedgerAllocationTests
    {
        [Fact]
        public void RightClickOnAllocationLines_AllocatesTheirOutstandingAmounts_ThenUnallocatesThem()
        {
            using (var f = SalesAllocationClient.Sheet())
            {
                f.Set("A2", "1200"); f.Set("B2", "BRO001"); f.Set("C2", "R1"); f.Set("D2", 90d);
                f.Set("F2", "INV1"); f.Set("G2", 60d);
                f.Set("F3", "INV2"); f.Set("G3", 30d);
                var module = f.Resolve<Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Excelerator>();
                f.Sheet.Range["H2:H3"].Select();

                // The menu is read before each action; its Allocate item reads "Allocate" here and
                // "Unallocate" once the lines are allocated.
                Assert.Equal("Allocate", module.RightClickMenuItems().Single(i => i.Tag == "Allocate").Caption);
                module.Allocate("");

                // Each selected line gets its own G amount: 60 and 30, which total the 90 in D2.
                Assert.Equal(new object[] { 60d, 30d }, new[] { f.Get("H2"), f.Get("H3") });
                Assert.Equal("Unallocate", module.RightClickMenuItems().Single(i => i.Tag == "Allocate").Caption);
                module.Unallocate("");

                // Unallocate empties both cells.
                Assert.Equal(new object[] { null, null }, new[] { f.Get("H2"), f.Get("H3") });
            }
        }

        // Each selected block is allocated at its own rows.
        [Fact]
        public void AllocateOnTwoSeparateBlocks_AllocatesTheRowsOfEach()
        {
            using (var f = SalesAllocationClient.Sheet())
            {
                f.Set("A2", "1200"); f.Set("B2", "BRO001"); f.Set("C2", "R1"); f.Set("D2", 90d);
                f.Set("F2", "INV1"); f.Set("G2", 60d);
                f.Set("F3", "INV2"); f.Set("G3", 20d);
                f.Set("F4", "INV3"); f.Set("G4", 10d);
                var module = f.Resolve<Prilelia.Excelerator.Sage200.SalesLedgerAllocation.Excelerator>();
                // Two separate areas, H2 and H4, with H3 left out.
                f.Sheet.Range["H2,H4"].Select();

                // The menu is built first, as a right-click would, before the option runs.
                module.RightClickMenuItems();
                module.Allocate("");

                // H3 stays empty while H2 and H4 get 60 and 10.
                Assert.Equal(new object[] { 60d, null, 10d }, new[] { f.Get("H2"), f.Get("H3"), f.Get("H4") });
            }
        }
    }
}
