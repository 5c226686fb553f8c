/*
 * Builds an Excel workbook and an Autofac container that wires the purchase invoice client service
 * to a recording invoice API, so tests can drive the service through named ranges on the sheet.
 * The two options classes take a test's defaults into their base option definitions through
 * WithDefaults. ServerMetaData supplies the DTO metadata, and InvoiceAPI records fetches, tax
 * requests and prints and numbers the invoices it saves. Sage200Sheet owns the Excel application,
 * the worksheet and the container. Tests name ranges with AddRange or AddInvoiceRanges, fill cells
 * with Set, resolve a service, read results with Get, and dispose.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services.PLInvoice;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Excel = Microsoft.Office.Interop.Excel;
using OptionDefinitionList = Prilelia.Excelerator.Types.Configuration.OptionDefinitionList;

namespace Prilelia.Tests.Sage200
{
    // The invoice and customer modules' options, as their options services define them on 019's
    // bases; kept under the tests' own application names, with the defaults a test gives.
    public class InvoiceOptions : LedgerOptionsServiceBase
    {
        /// <summary>
        /// Keyed by option key; an entry only has an effect if it is present when OptionDefinitions
        /// runs.
        /// </summary>
        public readonly Dictionary<string, string> Defaults = new Dictionary<string, string>();

        protected override string ApplicationName => "Sage200InvoiceTests";

        /// <summary>
        /// Keys missing from Defaults keep the default the ledger base gives them.
        /// </summary>
        protected override OptionDefinitionList OptionDefinitions() => Sage200Sheet.WithDefaults(base.OptionDefinitions(), Defaults);
    }

    public class CustomerOptions : TraderOptionsService
    {
        public readonly Dictionary<string, string> Defaults = new Dictionary<string, string>();

        protected override string ApplicationName => "Sage200CustomerTests";

        /// <summary>
        /// Works the same way as the invoice options, but over the trader options base.
        /// </summary>
        protected override OptionDefinitionList OptionDefinitions() => Sage200Sheet.WithDefaults(base.OptionDefinitions(), Defaults);
    }

    // The server's metadata of the invoice DTOs (the server's metadata provider builds it from
    // the DTOs' fields).
    public class ServerMetaData : IMetaDataSource
    {
        private readonly Type _dtoType;

        /// <summary>
        /// The DTO type decides which metadata GetMetaData builds; the default sheet passes
        /// PLInvoiceBaseDTO.
        /// </summary>
        public ServerMetaData(Type dtoType) => _dtoType = dtoType;

        public MetaDataDefinition GetMetaData() => Prilelia.API.Common.MetaData.DTOUtils.GetDTOInformation(_dtoType);
    }

    // The purchase invoice server API as the client sees it: it posts invoices, hands back the
    // transactions it holds, for tax calculation what the test sets in CalculateTaxResult, and
    // records what it is asked to print.
    public class InvoiceAPI : Prilelia.Sage200.Finance.Types.ILedgerInvoiceAPI<PLInvoiceDTO>
    {
        /// <summary>
        /// Holds both the invoices a test seeds and those Save posts. GetSelectedTransactions
        /// returns this same list whatever the args, so a fetch sees every invoice.
        /// </summary>
        public readonly List<PLInvoiceDTO> Transactions = new List<PLInvoiceDTO>();
        public readonly List<Prilelia.Sage200.Finance.Types.Browse.ItemsGetDataArgs> Fetches = new List<Prilelia.Sage200.Finance.Types.Browse.ItemsGetDataArgs>();
        public readonly List<MainBusinessDTO> TaxRequests = new List<MainBusinessDTO>();
        public readonly List<(List<string> Items, string Layout)> Printed = new List<(List<string> Items, string Layout)>();
        /// <summary>
        /// By default it returns the batch unchanged; a test can replace it to shape the answer.
        /// CalculateTax records each call in TaxRequests before invoking it.
        /// </summary>
        public Func<MainBusinessDTO, MainBusinessDTO> CalculateTaxResult = batch => batch;

        public List<PLInvoiceDTO> GetSelectedTransactions(Prilelia.Sage200.Finance.Types.Browse.ItemsGetDataArgs args)
        {
            Fetches.Add(args);
            return Transactions;
        }

        public MainBusinessDTO CalculateTax(MainBusinessDTO batchDTO)
        {
            TaxRequests.Add(batchDTO);
            return CalculateTaxResult(batchDTO);
        }

        // Posting gives each invoice the next unique reference number.
        public MainBusinessDTO Save(MainBusinessDTO batchDTO)
        {
            // The foreach casts each child, so a child that is not a PLInvoiceDTO throws
            // InvalidCastException.
            foreach (PLInvoiceDTO invoice in batchDTO.Children)
            {
                // The URN is 1000 plus the list size before the add. With two seeded invoices, a
                // batch of two gets 1002 and 1003. Numbers stay unique only while Transactions is
                // only appended to.
                invoice.URN = 1000 + Transactions.Count;
                invoice.UpdateStatus = UpdateStatusEnum.Saved;
                Transactions.Add(invoice);
            }
            return batchDTO;
        }
        public MainBusinessDTO ValidateServer(MainBusinessDTO batchDTO) => batchDTO;
        /// <summary>
        /// Reports back whatever errors are already attached to the batch.
        /// </summary>
        public IList<ErrorMessageDTO> Validate(MainBusinessDTO batchDTO) => batchDTO.ErrorList;
        public Prilelia.API.Types.Licence.ILicenceService LicenceService => null;
        public bool CanEnquire() => true;
        /// <summary>
        /// These lookups throw NotSupportedException, so any code path that reaches one fails the
        /// test.
        /// </summary>
        public List<CodeAndNameDTO> GetNominalTransactionAnalysis() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetDocumentTypes() => throw new NotSupportedException();
        public NominalAccountBrowseDTO GetDefaultNominalCodeDetails(string accountNumber, string department, string costCentre) => throw new NotSupportedException();
        public bool PrintItems(List<string> items, string useLayout)
        {
            // The tuple keeps the caller's list reference, not a copy of the items.
            Printed.Add((items, useLayout));
            return true;
        }
        public List<CodeAndNameDTO> GetCostCentres() => throw new NotSupportedException();
        public List<LedgerDTO> GetAllTransactionsForAccount(Prilelia.DTO.Base.Models.TaskServiceArgs dataArgs) => throw new NotSupportedException();
        public List<ProjectItemForBrowse> GetProjectItems(string projectCode) => throw new NotSupportedException();
        public List<TraderForBrowseDTO> GetTraders() => throw new NotSupportedException();
    }

    // Excel with one workbook, and a module sheet's client objects as the program's bindings
    // join them: 002's and 010's bindings, the module's layout (032) and options; by default the
    // purchase invoice sheet.
    public sealed class Sage200Sheet : IDisposable
    {
        /// <summary>
        /// Name for an xUnit test collection; tests that share it do not run in parallel with each
        /// other.
        /// </summary>
        public const string Collection = "Excel sheet";

        /// <summary>
        /// Created at field initialisation, before the constructor body adds the workbook.
        /// </summary>
        public readonly Excel.Application Application = new Excel.Application();
        public readonly Excel.Worksheet Sheet;
        public readonly IContainer Container;
        public readonly InvoiceAPI API = new InvoiceAPI();

        /// <summary>
        /// Uses PLInvoiceBaseDTO metadata, a fresh InvoiceOptions when none is passed, and the
        /// purchase invoice layout built over those options.
        /// </summary>
        public Sage200Sheet(InvoiceOptions options = null)
            : this(typeof(PLInvoiceBaseDTO), options ?? new InvoiceOptions(), o => new PLInvoiceExcelMetaDataSource(o, () => 20))
        {
        }

        /// <summary>
        /// Autofac lets the last registration of a service win. Registering the instances after the
        /// two bindings modules makes them override any registrations those modules make for the
        /// same services.
        /// </summary>
        public Sage200Sheet(Type serverDto, IOptionsConfigurationService options, Func<IOptionsConfigurationService, IExcelMetaDataSource> layout)
        {
            // A new workbook becomes active, so ActiveSheet is its first sheet.
            var workbook = Application.Workbooks.Add();
            Sheet = (Excel.Worksheet)workbook.ActiveSheet;
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.RegisterInstance(Application).As<Excel.Application>();
            builder.RegisterModule(new ExceleratorObjectBindings());
            builder.RegisterModule(new Prilelia.Excelerator.Excel.ObjectBindings());
            builder.RegisterInstance(new ServerMetaData(serverDto)).As<IMetaDataSource>();
            // The layout factory is called once, with the same options instance that is registered
            // on the next line.
            builder.RegisterInstance(layout(options)).As<IExcelMetaDataSource>();
            builder.RegisterInstance(options).As<IOptionsConfigurationService>();
            // Any component asking for IBusinessAPI gets this recording API.
            builder.RegisterInstance(API).As<IBusinessAPI>();
            // The aggregate service builds an IExceleratorServicesBaseParams whose members resolve
            // from this container.
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            // Registered both as itself and as ExceleratorServicesBase, so it resolves either way;
            // the customer service resolves only as itself.
            builder.RegisterType<PLInvoiceExceleratorService>().AsSelf().As<ExceleratorServicesBase>();
            builder.RegisterType<Prilelia.Excelerator.Sage200.Services.Customers.CustomerExceleratorService>().AsSelf();
            Container = builder.Build();
        }

        /// <summary>
        /// Changes the option objects in place and returns the same list. Options whose key is
        /// absent are left alone. For example, defaults {"K": "1"} sets DefaultValue to "1" on each
        /// option keyed "K".
        /// </summary>
        public static OptionDefinitionList WithDefaults(OptionDefinitionList options, Dictionary<string, string> defaults)
        {
            foreach (var option in options)
            {
                if (defaults.TryGetValue(option.Key, out var value)) option.DefaultValue = value;
            }
            return options;
        }

        /// <summary>
        /// Names a range of the sheet as the range designer does: "Sheet1__Type.Property".
        /// </summary>
        public void AddRange(string rangeName, string address)
        {
            // For sheet "Sheet1", rangeName "PLInvoiceDTO.Reference" and address "$B$2:$B$5", this
            // adds the name "Sheet1__PLInvoiceDTO.Reference" referring to "=Sheet1!$B$2:$B$5".
            Application.ActiveWorkbook.Names.Add(Sheet.Name + "__" + rangeName, "=" + Sheet.Name + "!" + address);
        }

        /// <summary>
        /// The layout of a sheet with two invoices of two lines each (rows 2 to 5).
        /// </summary>
        public void AddInvoiceRanges()
        {
            // Header fields use PLInvoiceDTO names and line fields use PLInvoiceDetailDTO names.
            // All eleven ranges span rows 2 to 5, so each row lines up across columns A to K.
            AddRange("PLInvoiceDTO.AccountReference", "$A$2:$A$5");
            AddRange("PLInvoiceDTO.Reference", "$B$2:$B$5");
            AddRange("PLInvoiceDTO.InvoiceDate", "$C$2:$C$5");
            AddRange("PLInvoiceDTO.GoodsValue", "$D$2:$D$5");
            AddRange("PLInvoiceDTO.TaxValue", "$E$2:$E$5");
            AddRange("PLInvoiceDTO.GrossValue", "$F$2:$F$5");
            AddRange("PLInvoiceDetailDTO.NominalAccountDTO.AccountReference", "$G$2:$G$5");
            AddRange("PLInvoiceDetailDTO.Amount", "$H$2:$H$5");
            AddRange("PLInvoiceDetailDTO.TaxCode", "$I$2:$I$5");
            AddRange("PLInvoiceDetailDTO.TaxValue", "$J$2:$J$5");
            AddRange("PLInvoiceDTO.URN", "$K$2:$K$5");
        }

        /// <summary>
        /// For a multi-cell address Excel puts the value in every cell; Get on such an address
        /// returns a two-dimensional array.
        /// </summary>
        public void Set(string address, object value) => Sheet.Range[address].Value = value;

        public object Get(string address) => Sheet.Range[address].Value;

        /// <summary>
        /// Disposing the container also disposes the disposable instances it owns.
        /// </summary>
        public void Dispose() => Container.Dispose();
    }
}
