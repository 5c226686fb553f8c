/*
 * Runs the BOM module's Validate on the Excel sheet of the shared BOMSheet fixture: with no
 * assembly it fails for lack of data, and with one filled in it fails for want of a licence.
 */
using System;
using Xunit;

namespace Prilelia.Tests.IxleVoBOMClient
{
    public class BOMClientTests : IClassFixture<BOMSheet>
    {
        private readonly BOMSheet _sheet;

        public BOMClientTests(BOMSheet sheet)
        {
            _sheet = sheet;
            // xUnit builds this class anew for each test but shares the fixture, so the cells that
            // tests fill are blanked first.
            foreach (var cell in new[] { "B1", "B2", "A5", "B5", "C5", "A6", "B6" }) _sheet.Set(cell, null);
        }

        [Fact]
        public void ASheetWithoutAnAssemblyIsNotValidated()
        {
            var error = Assert.ThrowsAny<Exception>(() => _sheet.BOM.Validate());

            Assert.StartsWith("No BOM data found", error.Message);
        }

        [Fact]
        public void AnAssemblyIsValidatedOnlyBehindTheLicence()
        {
            _sheet.Set("B1", "01");
            _sheet.Set("B2", "ASSY1");
            _sheet.Set("A5", "01");
            _sheet.Set("B5", "WIDGET");
            _sheet.Set("C5", 2);

            var refused = Assert.ThrowsAny<Exception>(() => _sheet.BOM.Validate());

            Assert.StartsWith("Product not licenced", refused.Message);
        }
    }
}
