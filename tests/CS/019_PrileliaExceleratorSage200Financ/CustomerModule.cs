/*
 * Wires a customer module into an Autofac child scope for tests. The module sits on the trader
 * base. CustomerModuleBindings registers an API that records calls in memory, a handler that
 * answers the user's prompts, a print recorder, and browse objects that open no windows. Create
 * resolves the module and returns it with the bindings, so a test can set faults or answers
 * through bindings.API and bindings.User and later read what was saved, deleted, asked or
 * reported. Sheet builds the customer sheet with account reference, name and update status ranges
 * on rows 2 to 4 of columns A, B and C.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.Customers;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Tests.Sage200
{
    // A customer module as 018 builds its own on 019's trader base, joined over the customer
    // sheet of 032's layout.
    public class Customers : TraderExcelerator<CustomerDTO, CustomerBaseDTO, CustomerBrowseDTO>
    {
        public Customers(IS200MasterExceleratorServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.Customers;

        protected override string ProgramName => "Customers";

        /// <summary>
        /// Gives the fixed text "Customers" whichever business object is passed.
        /// </summary>
        protected override string GetReference(IMainBusinessObject dto) => "Customers";

        public void DeleteCustomers()
        {
            // ValidateRanges returns the problems it finds in the sheet's ranges; any one of them
            // ends the delete before the sheet is loaded, so nothing reaches the API.
            if (ValidateRanges().Any()) return;
            // The loaded sheet is cast to CustomerBaseDTO, the type that Sheet passes when it
            // builds the sheet. The delete tests show the user is asked first, and the codes then
            // go to CustomerAPI.Delete in a single call.
            Delete((CustomerBaseDTO)ExceleratorServicesBase.LoadSheet());
        }

        /// <summary>
        /// Runs the base's item print, which here is the SheetPrint built by the bindings; the
        /// print test shows it prints nothing when the sheet's ranges disagree.
        /// </summary>
        public void Print() => InternalPrintItems();
    }

    // The customer server API as the client sees it: saving gives a new account a code,
    // validation reports the faults a test sets against each customer's name, and deletion
    // reports each code.
    public class CustomerAPI : ITraderAPI<CustomerDTO>
    {
        /// <summary>
        /// Pairs of customer name and fault text. ValidateServer adds one error for each matching
        /// pair in list order, so two faults on one name give two errors.
        /// </summary>
        public readonly List<(string Name, string Fault)> Faults = new List<(string Name, string Fault)>();
        /// <summary>
        /// Each Delete call appends its whole code list as one entry, so a test can check both the
        /// codes and the number of calls.
        /// </summary>
        public readonly List<List<string>> Deleted = new List<List<string>>();
        /// <summary>
        /// Counter for generated codes: the first blank reference becomes "NEW1" and the next
        /// "NEW2", across all saves on one API instance.
        /// </summary>
        public int NextAccount = 1;

        public MainBusinessDTO Save(MainBusinessDTO batchDTO)
        {
            foreach (CustomerDTO customer in batchDTO.Children)
            {
                // Only a null or empty reference gets a code; a row already holding "C02" keeps
                // it.
                if (string.IsNullOrEmpty(customer.AccountReference)) customer.AccountReference = "NEW" + NextAccount++;
                // Every child is marked saved, whether or not it got a new code; the save test
                // reads this status back into column C.
                customer.UpdateStatus = UpdateStatusEnum.Saved;
                customer.IsSaved = true;
            }
            return batchDTO;
        }

        public MainBusinessDTO ValidateServer(MainBusinessDTO batchDTO)
        {
            foreach (CustomerDTO customer in batchDTO.Children)
            {
                // Faults are matched by Name, not by account reference. SourceId is copied so the
                // error can be tied back to the customer's row.
                foreach (var fault in Faults.Where(x => x.Name == customer.Name))
                    batchDTO.ErrorList.Add(new ErrorMessageDTO("Invalid", fault.Fault) { SourceId = customer.SourceId });
            }
            return batchDTO;
        }

        public ResultList Delete(List<string> codes)
        {
            Deleted.Add(codes);
            var result = new ResultList();
            // Each result names its code with " deleted" appended, so "C01" gives "C01 deleted",
            // which the delete test expects in the status column.
            result.AddRange(codes.Select(x => new ResultDTO { Reference = x, Name = x + " deleted", IsDelete = true }));
            return result;
        }

        /// <summary>
        /// Adds no checks of its own and returns the batch's existing error list.
        /// </summary>
        public IList<ErrorMessageDTO> Validate(MainBusinessDTO batchDTO) => batchDTO.ErrorList;
        public Prilelia.API.Types.Licence.ILicenceService LicenceService => null;
        public bool CanEnquire() => true;
        public bool GetGenerateAccountsSetting() => true;
        /// <summary>
        /// Each of these members throws NotSupportedException, so any call to them fails the test
        /// that makes it.
        /// </summary>
        public IEnumerable<CustomerDTO> Downloads(Prilelia.Sage200.Types.Browse.MasterDataServiceArgs masterDataServiceArgs) => throw new NotSupportedException();
        public bool PrintItems(List<string> items, string useLayout) => throw new NotSupportedException();
        public List<TraderForBrowseDTO> GetTraders(bool activeStatus) => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetSalutations() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetRoles() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetCurrencies() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetOrderPriorities() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetPaymentTerms() => throw new NotSupportedException();
        public List<BureauDTO> GetCreditBureau() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetCreditPosition() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetAnalysisCodes(short index) => throw new NotSupportedException();
        public List<AnalysisCodeMappingDTO> GetAnalysisCodeLabels() => throw new NotSupportedException();
        public List<CodeAndNameDTO> GetActiveStatus() => throw new NotSupportedException();
    }

    // The add-in's answers to its questions (its UI broker asks the user) and what it reports.
    public class UserAnswers : IHandleEvent<DisplayConfirmationEvent>, IHandleEvent<MasterDeletionEvent>, IHandleEvent<AlertEvent>, IHandleEvent<ResultsEvent>
    {
        public bool Answer = true;
        public int Asked;
        public readonly List<string> Alerts = new List<string>();
        public readonly List<ResultsEvent> Results = new List<ResultsEvent>();

        /// <summary>
        /// Counts confirmation prompts; the save test expects one prompt for a batch of two rows.
        /// </summary>
        public void Handle(DisplayConfirmationEvent @event)
        {
            Asked++;
            // The same Answer is given to deletion prompts, so setting it false declines both
            // kinds.
            @event.Result = Answer;
        }

        public void Handle(MasterDeletionEvent @event) => @event.Result = Answer;

        /// <summary>
        /// Only the alert's message text is kept.
        /// </summary>
        public void Handle(AlertEvent @event) => Alerts.Add(@event.Message);

        /// <summary>
        /// The whole event is kept so that a test can read its Header.
        /// </summary>
        public void Handle(ResultsEvent @event) => Results.Add(@event);
    }

    public class Company : ICompanyNameProvider
    {
        /// <summary>
        /// Both lookups give the same company name, and MenuSelectedCompany is null.
        /// </summary>
        public string GetSelectedCompany() => "Demo";
        public string GetCurrentCompanyName() => "Demo";
        public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
    }

    public class NoFileSave : IFileSaveProvider
    {
        /// <summary>
        /// Reports false and writes no file.
        /// </summary>
        public bool SaveToFile(FileSaveOptionsDTO fileSaveOptionsDTO, string reference) => false;
    }

    // The lookups and the download picker are windows: none are added, and the picker is not
    // opened in these tests.
    public class NoBrowseObjects : AddBrowseObjectsBase
    {
        public NoBrowseObjects(IExcelMetaDataCache excelMetaDataCache) : base(excelMetaDataCache)
        {
        }

        /// <summary>
        /// Left empty, so no lookup fields are added to the metadata list.
        /// </summary>
        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
        }
    }

    public class NoDownloadWindow : IMasterDownloadBrowse
    {
        public string Caption { get; set; }
        public bool IsDownload { get; set; }
        /// <summary>
        /// Says data was found; BrowseData and DisplayBrowse throw if called.
        /// </summary>
        public bool NoDataFound => false;
        public BrowseDataResult BrowseData() => throw new NotSupportedException();
        public bool UseMultiSelection { get; set; }
        public bool DisplayBrowse() => throw new NotSupportedException();
        public bool IsFastEntry { get; set; }
        public string EnteredValue { get; set; }
        public bool DontFilterIfOneFound { get; set; }
    }

    public class CustomerModuleBindings : Module
    {
        /// <summary>
        /// Created with the bindings and registered as instances, so the module and the test share
        /// the same objects.
        /// </summary>
        public readonly CustomerAPI API = new CustomerAPI();
        public readonly UserAnswers User = new UserAnswers();
        /// <summary>
        /// Set by the print factory when the container builds it; the print test reads it right
        /// after Create, so resolving the module builds it.
        /// </summary>
        public SheetPrint Print;

        protected override void Load(ContainerBuilder builder)
        {
            // Registered only under the general business API interface.
            builder.RegisterInstance(API).As<Prilelia.API.Types.Interfaces.IBusinessAPI>();
            // A single instance handles all four events, so Asked, Alerts and Results collect
            // everything in the scope.
            builder.RegisterInstance(User).As<IHandleEvent<DisplayConfirmationEvent>>().As<IHandleEvent<MasterDeletionEvent>>()
                .As<IHandleEvent<AlertEvent>>().As<IHandleEvent<ResultsEvent>>();
            builder.RegisterInstance(new Company()).As<ICompanyNameProvider>();
            builder.RegisterType<ExcelSpreadsheetAPI>().As<ISpreadsheetAPI>();
            builder.RegisterInstance(new NoFileSave()).As<IFileSaveProvider>();
            builder.RegisterType<NoBrowseObjects>().As<IAddExcelBrowseMetaData>();
            builder.RegisterInstance(new NoDownloadWindow()).As<IMasterDownloadBrowse>();
            // A factory registration makes a new SheetPrint on each resolve by Autofac's default,
            // and each one overwrites Print.
            builder.Register(c => Print = new SheetPrint(c.Resolve<IEventPublisher>())).As<IItemPrint>();
            builder.RegisterType<CustomerExceleratorService>().As<ExceleratorServicesBase>();
            // Autofac builds the aggregate that the Customers constructor takes from the
            // registrations above.
            builder.RegisterAggregateService<IS200MasterExceleratorServiceAggregate>();
            builder.RegisterType<Customers>();
        }

        public static (Customers Module, CustomerModuleBindings Bindings) Create(Sage200Sheet sheet)
        {
            var bindings = new CustomerModuleBindings();
            // The bindings go into a child scope of the sheet's container, so each Create gets its
            // own API and user while the sheet's own registrations stay visible.
            var scope = sheet.Container.BeginLifetimeScope(b => b.RegisterModule(bindings));
            return (scope.Resolve<Customers>(), bindings);
        }

        public static Sage200Sheet Sheet()
        {
            // The sheet is typed to CustomerBaseDTO, which is the type DeleteCustomers casts the
            // loaded sheet to.
            var sheet = new Sage200Sheet(typeof(CustomerBaseDTO), new CustomerOptions(), o => new CustomersExcelMetadataSource(o, () => 20));
            // Each range spans rows 2 to 4, so at most three customers fit on the sheet.
            sheet.AddRange("CustomerDTO.AccountReference", "$A$2:$A$4");
            sheet.AddRange("CustomerDTO.Name", "$B$2:$B$4");
            sheet.AddRange("CustomerDTO.UpdateStatus", "$C$2:$C$4");
            return sheet;
        }
    }
}
