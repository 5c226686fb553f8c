using Autofac;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Excel;
using Prilelia.Tests.ExceleratorCore;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Excelerator
{
    // The range designer's delete and its update of old range names, through 010's
    // ExcelSpreadsheetAPI as the Sage 200 loader registers it, with the designer settings of
    // 002's configuration.
    [Collection(SheetFixture.Collection)]
    public class RangeDesignerTests
    {
        [Fact]
        public void ARangeOnAnotherSheetIsDeletedWithItsFormats()
        {
            using (var f = new SheetFixture())
            {
                f.AddRange("OrderDTO.Reference", "$A$2:$A$5");
                f.Sheet.Range["A2:A5"].NumberFormat = "0.00";
                ((Excel.Worksheet)f.Application.ActiveWorkbook.Worksheets.Add()).Activate();
                var designer = new ExcelSpreadsheetAPI(f.Application, f.SpreadsheetIOAPI, f.Container.Resolve<Autofac.Events.IEventPublisher>());

                designer.DeleteRange(f.Sheet.Name + "__OrderDTO.Reference", new ExConfiguration().GetDesignerSettings());

                Assert.Equal("General", f.Sheet.Range["A3"].NumberFormat);
                Assert.Empty(f.Application.ActiveWorkbook.Names);
            }
        }

        [Fact]
        public void UpdatingTheRangeVersionRenamesARangeOfThePreviousVersionAndItsStatusFindsIt()
        {
            using (var f = new SheetFixture())
            {
                var io = f.SpreadsheetIOAPI;
                var reference = io.RangeGroupStatusCache.GetData().ExcelMetaData["OrderDTO.Reference"];
                // The order reference's range as an earlier version of the module named it.
                reference.ExcelData.PreviousVersionRangeName = "reference";
                f.AddRange("reference", "$A$2:$A$5");
                var designer = new ExcelSpreadsheetAPI(f.Application, io, f.Container.Resolve<Autofac.Events.IEventPublisher>());

                designer.UpdateRangeVersion();

                Assert.Equal("=" + f.Sheet.Name + "!$A$2:$A$5", f.Application.ActiveWorkbook.Names.Item(f.Sheet.Name + "__OrderDTO.Reference").RefersTo);
                // The designer's tree shows the range under its range name, on the sheet.
                Assert.True(io.RangeGroupStatusCache.GetData().StatusList.Contains("OrderDTO.Reference"));
                Assert.Equal("OrderDTO.Reference", reference.RangeName);
            }
        }
    }
}
