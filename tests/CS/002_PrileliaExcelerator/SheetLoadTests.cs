/*
 * Loads a ChannelBatchDTO from a new Excel workbook through a container built from the program's
 * Excelerator bindings, with the layout and server metadata supplied by the classes here. Load
 * writes the given rows from row 2 down under three named ranges. It then checks that range
 * validation reports nothing and reads the sheet into orders and their lines. One test checks that
 * rows are grouped into orders by an extra key range when no key range is set. The other checks
 * that a blank custom field takes the value of the row above when CarryForwardBlanks is on.
 */
using System;
using System.Linq;
using Autofac;
using Autofac.Events;
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Tests.ExceleratorCore;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Excelerator
{
    // Reading a sheet whose layout finds its rows by extra key ranges, or carries a custom field
    // (one the server knows and no DTO property holds, as the quotation's CRM fields), through the
    // program's SpreadsheetIOAPI as 002's bindings join it: references in A, channels in B, item
    // codes in C.
    [Collection(SheetFixture.Collection)]
    public class SheetLoadTests
    {
        /// <summary>
        /// Adds nothing to OrderBatchDTO; it is the type handed to GetDTOInformation and to
        /// LoadSheet.
        /// </summary>
        public class ChannelBatchDTO : OrderBatchDTO
        {
        }

        // The server's metadata of the batch, with the order's custom field "Channel".
        private class MetaDataSource : IMetaDataSource
        {
            /// <summary>
            /// Starts from the metadata DTOUtils builds for the batch type, then adds a String
            /// field named Channel. The new field takes the Reference field's transaction level, so
            /// it sits on the order alongside Reference.
            /// </summary>
            public MetaDataDefinition GetMetaData() => DTOUtils.GetDTOInformation(typeof(ChannelBatchDTO), definition =>
                definition.Add(new MetaDataField(definition["OrderDTO.Reference"].TransactionLevel, 10, "Channel", false, false, "OrderDTO", "Channel", PropertyType.String, false, false, 0)));
        }

        private class Layout : IExcelMetaDataSource
        {
            /// <summary>
            /// Names the range whose filled cells mark the rows to read; the first test leaves it
            /// null.
            /// </summary>
            public string KeyRange;
            public string ExtraKeyRange;
            public bool CarryForwardBlanks;

            public ExcelBasicMetaData GetMetaData()
            {
                var metaData = new ExcelBasicMetaData();
                metaData.MetaDataFields.Add((OrderDTO x) => x.Reference, HeadDetailInd.HeaderDetail, "");
                metaData.MetaDataFields.Add(new ExcelBasicMetaDataField("OrderDTO.Channel", HeadDetailInd.HeaderDetail, "Channel", "") { CarryForwardBlanks = CarryForwardBlanks });
                metaData.MetaDataFields.Add((OrderLineDTO x) => x.ItemCode, HeadDetailInd.Detail, "");
                metaData.KeyRange = KeyRange;
                // Only a non-null name is added, so a layout without an extra key range leaves
                // ExtraKeyRanges empty.
                if (ExtraKeyRange != null) metaData.ExtraKeyRanges.Add(ExtraKeyRange);
                return metaData;
            }
        }

        private static ChannelBatchDTO Load(Layout layout, params string[][] rows)
        {
            var application = new Excel.Application();
            var sheet = (Excel.Worksheet)application.Workbooks.Add().ActiveSheet;
            // Each name takes the form SheetName__Field and covers rows 2 to 6 of column A, B or
            // C, so at most five data rows are read.
            foreach (var (range, column) in new[] { ("OrderDTO.Reference", "A"), ("OrderDTO.Channel", "B"), ("OrderLineDTO.ItemCode", "C") })
                application.ActiveWorkbook.Names.Add(sheet.Name + "__" + range, "=" + sheet.Name + "!$" + column + "$2:$" + column + "$6");
            // rows[r][c] goes to row r + 2 and to column A, B or C according to c. Null entries
            // leave the cell with no value.
            for (var row = 0; row < rows.Length; row++)
                for (var column = 0; column < 3; column++)
                    sheet.Range["ABC".Substring(column, 1) + (row + 2)].Value = rows[row][column];

            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.RegisterInstance(application).As<Excel.Application>();
            builder.RegisterModule(new ExceleratorObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterType<MetaDataSource>().As<IMetaDataSource>();
            builder.RegisterInstance(layout).As<IExcelMetaDataSource>();
            // SingleInstance makes every resolution in this container share one options service.
            builder.RegisterType<OrderOptionsService>().As<IOptionsConfigurationService>().SingleInstance();
            using (var container = builder.Build())
            {
                // The test expects range validation to report no problems before the sheet is
                // loaded.
                Assert.Empty(container.Resolve<RangeStatusValidator>().ValidateRanges());
                return container.Resolve<SpreadsheetIOAPI>().LoadSheet<ChannelBatchDTO>();
            }
        }

        [Fact]
        public void RowsAreFoundByTheExtraKeyRangeWhenThereIsNoMainKeyRange()
        {
            // The rows are ORD1/WEB/ITEM1, a row holding only ITEM2, an empty row, then
            // ORD2/SHOP/ITEM3. Rows are found by ItemCode, so ITEM2 becomes ORD1's second line.
            // The empty row does not end the read, because ORD2 is still found.
            var batch = Load(new Layout { ExtraKeyRange = "OrderLineDTO.ItemCode" },
                new[] { "ORD1", "WEB", "ITEM1" }, new[] { null, null, "ITEM2" }, new string[3], new[] { "ORD2", "SHOP", "ITEM3" });

            Assert.Equal(new[] { "ORD1", "ORD2" }, batch.Orders.Select(o => o.Reference));
            Assert.Equal(new[] { "ITEM1", "ITEM2" }, batch.Orders[0].Lines.Select(l => l.ItemCode));
        }

        [Fact]
        public void ACustomFieldLeftBlankCarriesTheEarlierRowsValueForward()
        {
            // ItemCode is the key range here. The second row's blank channel is expected to take
            // WEB from the first row, so both orders carry WEB in CustomValues.
            var batch = Load(new Layout { KeyRange = "OrderLineDTO.ItemCode", CarryForwardBlanks = true },
                new[] { "ORD1", "WEB", "ITEM1" }, new[] { "ORD2", null, "ITEM2" });

            Assert.Equal(new object[] { "WEB", "WEB" }, batch.Orders.Select(o => o.CustomValues["Channel"]));
        }
    }
}
