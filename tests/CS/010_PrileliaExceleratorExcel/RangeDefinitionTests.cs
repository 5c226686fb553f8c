/*
 * Saves the named ranges of one sheet to a .def file through ExcelSpreadsheetAPI and loads them
 * onto a sheet, then checks what each workbook name refers to; a file of other text must be
 * reported rather than loaded. Every test writes to a random temporary path and deletes it in
 * finally, so a failing assertion leaves no file behind.
 */
using System.IO;
using System.Linq;
using Autofac;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Tests.ExceleratorCore;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.ExceleratorExcel
{
    // The range designer's range definitions: saved from one sheet to a .def file and loaded onto
    // another, through 010's ExcelSpreadsheetAPI as the Sage 200 loader registers it.
    [Collection(SheetFixture.Collection)]
    public class RangeDefinitionTests
    {
        /// <summary>
        /// Built by hand from the fixture's Excel application, IO API and event publisher; each
        /// call makes a new one, so nothing carries from the save to the load but the file.
        /// </summary>
        private static ExcelSpreadsheetAPI Designer(SheetFixture f) =>
            new ExcelSpreadsheetAPI(f.Application, f.SpreadsheetIOAPI, f.Container.Resolve<Autofac.Events.IEventPublisher>());

        [Fact]
        public void DefinitionSavedFromOneSheetRecreatesTheRangesOnAnother()
        {
            var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".def");
            try
            {
                using (var f = new SheetFixture())
                {
                    f.AddRange("OrderDTO.Reference", "$A$2:$A$5");
                    f.AddRange("OrderLineDTO.ItemCode", "$C$2:$C$5");

                    Assert.True(Designer(f).SaveToRangeDefinition(file));

                    // The new sheet is named Orders and activated before the load, and the ranges
                    // come back with Orders__ prefixes, pointing at Orders with the saved
                    // addresses, so the load targets the active sheet.
                    var second = (Excel.Worksheet)f.Application.ActiveWorkbook.Worksheets.Add();
                    second.Name = "Orders";
                    second.Activate();
                    var result = Designer(f).LoadRangeDefinition(file, new ExtendedRangeAttributesDTO(), () => (true, false));

                    Assert.True(result.success, result.msg);
                    var names = f.Application.ActiveWorkbook.Names;
                    Assert.Equal("=Orders!$A$2:$A$5", names.Item("Orders__OrderDTO.Reference").RefersTo);
                    Assert.Equal("=Orders!$C$2:$C$5", names.Item("Orders__OrderLineDTO.ItemCode").RefersTo);
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void ReplacingAllRangesClearsTheSheetsRangesAndLoadsTheFile()
        {
            var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".def");
            try
            {
                using (var f = new SheetFixture())
                {
                    f.AddRange("OrderDTO.Reference", "$A$2:$A$5");
                    Assert.True(Designer(f).SaveToRangeDefinition(file));
                    // The reference name is deleted so that only the file can bring it back, and a
                    // customer name is added that the file does not hold.
                    f.Application.ActiveWorkbook.Names.Item(f.Sheet.Name + "__OrderDTO.Reference").Delete();
                    f.AddRange("OrderDTO.Customer", "$B$2:$B$5");

                    // With the callback's second flag true the customer name is gone after the
                    // load, so the sheet's existing ranges are cleared before the file's are
                    // added.
                    var result = Designer(f).LoadRangeDefinition(file, new ExtendedRangeAttributesDTO(), () => (true, true));

                    Assert.True(result.success, result.msg);
                    var names = f.Application.ActiveWorkbook.Names;
                    Assert.Equal("=" + f.Sheet.Name + "!$A$2:$A$5", names.Item(f.Sheet.Name + "__OrderDTO.Reference").RefersTo);
                    Assert.DoesNotContain(names.Cast<Excel.Name>(), x => x.Name == f.Sheet.Name + "__OrderDTO.Customer");
                }
            }
            finally
            {
                File.Delete(file);
            }
        }

        [Fact]
        public void LoadingAFileThatIsNoDefinitionReportsIt()
        {
            var file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".def");
            // Plain text fails the load, which returns false with a message instead of throwing.
            File.WriteAllText(file, "not a definition");
            try
            {
                using (var f = new SheetFixture())
                {
                    var result = Designer(f).LoadRangeDefinition(file, new ExtendedRangeAttributesDTO(), () => (true, false));

                    Assert.False(result.success);
                    Assert.Contains("is not a valid file", result.msg);
                }
            }
            finally
            {
                File.Delete(file);
            }
        }
    }
}
