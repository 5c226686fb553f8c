using Autofac;
using Prilelia.Excelerator.Configuration;
using Prilelia.Excelerator.Excel;
using Prilelia.Tests.ExceleratorCore;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Excelerator
{
    // The range designer's delete, through 010's ExcelSpreadsheetAPI as the Sage 200 loader
    // registers it, with the designer settings of 002's configuration.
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
    }
}
