/*
 * Drives the customer module through save, validate, delete and print on a sheet from
 * CustomerModuleBindings. Each test checks the cells, and also what the bindings' API and user
 * handler recorded. Each test builds its own sheet in a using block and its own bindings through
 * Create, so recorded calls never carry over between tests.
 */
using System.Linq;
using Prilelia.Excelerator.Types.Events;
using Xunit;

namespace Prilelia.Tests.Sage200
{
    // The trader module base (019) on a customer sheet: posting writes the server's account codes
    // and statuses back to the rows, deleting sends the sheet's codes, and printing is gated by the
    // sheet's ranges.
    [Collection(Sage200Sheet.Collection)]
    public class CustomerModuleTests
    {
        [Fact]
        public void SaveBatch_WritesEachNewCustomersCodeAndStatusToItsRow()
        {
            using (var f = CustomerModuleBindings.Sheet())
            {
                // Row 2 has no account reference, so the API gives it NEW1, while row 3 keeps C02.
                f.Set("B2", "New Ltd");
                f.Set("A3", "C02"); f.Set("B3", "Two Ltd");
                var (module, bindings) = CustomerModuleBindings.Create(f);

                module.SaveBatch();

                Assert.Equal(new object[] { "NEW1", "C02" }, new[] { f.Get("A2"), f.Get("A3") });
                Assert.Equal(new object[] { "Saved", "Saved" }, new[] { f.Get("C2"), f.Get("C3") });
                // One confirmation covers the whole batch, not one per row.
                Assert.Equal(1, bindings.User.Asked);
            }
        }

        [Fact]
        public void ValidateBatch_PutsEachRowsFirstFaultInItsStatus()
        {
            using (var f = CustomerModuleBindings.Sheet())
            {
                f.Set("A2", "C01"); f.Set("B2", "One Ltd");
                f.Set("A3", "C02"); f.Set("B3", "Two Ltd");
                var (module, bindings) = CustomerModuleBindings.Create(f);
                // Two faults on the same name: the API reports both, but only the first reaches
                // the row.
                bindings.API.Faults.Add(("Two Ltd", "Credit limit exceeded"));
                bindings.API.Faults.Add(("Two Ltd", "Postcode missing"));

                module.ValidateBatch();

                // "Postcode missing" does not appear in C3.
                Assert.Equal("Credit limit exceeded", f.Get("C3"));
            }
        }

        [Fact]
        public void DeleteCustomers_SendsTheSheetsCodes_AndPutsTheOutcomeOnTheirRows()
        {
            using (var f = CustomerModuleBindings.Sheet())
            {
                f.Set("A2", "C01"); f.Set("B2", "One Ltd");
                f.Set("A3", "C02"); f.Set("B3", "Two Ltd");
                var (module, bindings) = CustomerModuleBindings.Create(f);

                module.DeleteCustomers();

                // Single shows both codes went in one call, in row order.
                Assert.Equal(new[] { "C01", "C02" }, bindings.API.Deleted.Single());
                Assert.Equal(new object[] { "C01 deleted", "C02 deleted" }, new[] { f.Get("C2"), f.Get("C3") });
                // The header counts the two deleted accounts.
                Assert.StartsWith("2 account(s) deleted.", bindings.User.Results.Single().Header);
            }
        }

        [Fact]
        public void DeleteCustomers_WhenTheUserDeclines_DeletesNothing()
        {
            using (var f = CustomerModuleBindings.Sheet())
            {
                f.Set("A2", "C01"); f.Set("B2", "One Ltd");
                var (module, bindings) = CustomerModuleBindings.Create(f);
                // Answer also answers the deletion prompt, so this declines the delete.
                bindings.User.Answer = false;

                module.DeleteCustomers();

                Assert.Empty(bindings.API.Deleted);
            }
        }

        [Fact]
        public void Print_OnASheetWhoseRangesDoNotMatch_DoesNotStart()
        {
            // Built by hand rather than through Sheet, so that the name range can stop one row
            // short of the reference range and the sheet can have no status range.
            using (var f = new Sage200Sheet(typeof(Prilelia.Sage200.Finance.Server.Types.SalesLedger.CustomerBaseDTO), new CustomerOptions(),
                       o => new Prilelia.Excelerator.Sage200.Services.Customers.CustomersExcelMetadataSource(o, () => 20)))
            {
                f.AddRange("CustomerDTO.AccountReference", "$A$2:$A$4");
                f.AddRange("CustomerDTO.Name", "$B$2:$B$3");
                f.Set("A2", "C01"); f.Set("B2", "One Ltd");
                var (module, bindings) = CustomerModuleBindings.Create(f);
                // A code is on the sheet, so an empty sheet is not what stops the print.
                bindings.Print.OnSheet.Add("C01");

                module.Print();

                Assert.Empty(bindings.Print.Printed);
            }
        }
    }
}
