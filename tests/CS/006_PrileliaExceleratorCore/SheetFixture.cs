using System;
using Autofac;
using Autofac.Events;
using Prilelia.API.Common.MetaData;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.ExceleratorCore
{
    // A module's DTOs: a batch of orders, each with lines.
    public class OrderLineDTO : BusinessDTO
    {
        [DTOField("Item code", 6, SpecialProperties.Mandatory)]
        public string ItemCode { get; set; }

        [DTOField("Quantity", 0)]
        public double Quantity { get; set; }
    }

    public class OrderLines : BusinessListBase<OrderLineDTO>
    {
    }

    public class OrderDTO : BusinessDTO
    {
        [DTOField("Order reference", 10, SpecialProperties.Mandatory)]
        public string Reference { get; set; }

        [DTOField("Customer", 8)]
        public string Customer { get; set; }

        [DTOField("Lines", 0, SpecialProperties.ChildList)]
        public OrderLines Lines { get; } = new OrderLines();

        public override IChildrenList Children { get => Lines; set { } }
    }

    public class OrderList : BusinessListBase<OrderDTO>
    {
    }

    public class OrderBatchDTO : MainBusinessDTO
    {
        public OrderBatchDTO()
        {
            Orders.SetParent(this);
        }

        [DTOField("Orders", 0, SpecialProperties.ChildList)]
        public OrderList Orders { get; } = new OrderList();

        public override IChildrenList Children { get => Orders; set { } }
    }

    // The server side's metadata of the module's DTOs, as the server metadata sources build it.
    public class OrderMetaDataSource : IMetaDataSource
    {
        public MetaDataDefinition GetMetaData() => DTOUtils.GetDTOInformation(typeof(OrderBatchDTO));
    }

    // The module's sheet layout: the order's fields as header ranges, the lines' as detail ranges.
    public class OrderExcelMetaDataSource : IExcelMetaDataSource
    {
        public ExcelBasicMetaData GetMetaData()
        {
            var metaData = new ExcelBasicMetaData();
            var fields = metaData.MetaDataFields;
            fields.Add((OrderDTO x) => x.Reference, HeadDetailInd.HeaderDetail, "");
            fields.Add((OrderDTO x) => x.Customer, HeadDetailInd.HeaderDetail, "");
            fields.Add((OrderLineDTO x) => x.ItemCode, HeadDetailInd.Detail, "");
            fields.Add((OrderLineDTO x) => x.Quantity, HeadDetailInd.Detail, "");
            fields.Add((OrderDTO x) => x.UpdateStatus, HeadDetailInd.HeaderDetail, "");
            fields.Add((OrderDTO x) => x.ValidationFailureReason, HeadDetailInd.HeaderDetail, "");
            metaData.KeyRange = "OrderLineDTO.ItemCode";
            return metaData;
        }
    }

    public class OrderOptionsService : TransactionsExOptionsServiceBase
    {
        protected override string ApplicationName => "OrderTests";
    }

    // Excel with one workbook, and the client objects of a module's scope as the program's
    // bindings join them (002's ExceleratorObjectBindings with 006's core, 010's Excel adapter).
    public sealed class SheetFixture : IDisposable
    {
        // The program runs these objects on Excel's one thread; the tests that use them run one
        // at a time too (the metadata and configuration caches are not shared between threads).
        public const string Collection = "Excel sheet";

        public readonly Excel.Application Application = new Excel.Application();
        public readonly Excel.Worksheet Sheet;
        public readonly IContainer Container;

        public SheetFixture()
        {
            var workbook = Application.Workbooks.Add();
            Sheet = (Excel.Worksheet)workbook.ActiveSheet;
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.RegisterInstance(Application).As<Excel.Application>();
            builder.RegisterModule(new ExceleratorObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterType<OrderMetaDataSource>().As<IMetaDataSource>();
            builder.RegisterType<OrderExcelMetaDataSource>().As<IExcelMetaDataSource>();
            builder.RegisterType<OrderOptionsService>().As<IOptionsConfigurationService>().SingleInstance();
            Container = builder.Build();
        }

        public SpreadsheetIOAPI SpreadsheetIOAPI => Container.Resolve<SpreadsheetIOAPI>();

        public RangeStatusValidator RangeStatusValidator => Container.Resolve<RangeStatusValidator>();

        /// <summary>
        /// Names a range of the sheet as the range designer does: "Sheet1__Type.Property".
        /// </summary>
        public void AddRange(string rangeName, string address)
        {
            Application.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);
        }

        public void Set(string address, object value) => Sheet.Range[address].Value = value;

        public object Get(string address) => Sheet.Range[address].Value;

        public void Dispose() => Container.Dispose();
    }
}
