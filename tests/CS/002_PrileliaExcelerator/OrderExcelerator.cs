using System.Collections.Generic;
using System.Linq;
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Excel;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Tests.ExceleratorCore;

namespace Prilelia.Tests.Excelerator
{
    // A module built on 002's base the way the Sage 200 modules are: its Excelerator, its
    // services and its browse objects, joined in one scope with the server API it saves through.
    public class OrderExcelerator : TransactionsExceleratorBase
    {
        public OrderExcelerator(IExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        protected override string ProgramName => "Orders";

        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
        }

        protected override string SavedMessage(IMainBusinessObject result) => "Saved";

        public OrderBatchDTO SaveInBatches(int splitSize)
        {
            var loaded = (MainBusinessDTO)ExceleratorServicesBase.LoadSheet();
            return AttemptSaveWithSplit<OrderBatchDTO, OrderDTO>(splitSize, loaded);
        }
    }

    public class OrderServices : ExceleratorServicesBase
    {
        public OrderServices(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }

        protected override MainBusinessDTO InternalLoadSheet() => SpreadsheetIOAPI.LoadSheet<OrderBatchDTO>();
    }

    public class OrderBrowseObjects : AddBrowseObjectsBase
    {
        public OrderBrowseObjects(IExcelMetaDataCache excelMetaDataCache) : base(excelMetaDataCache)
        {
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
        }
    }

    // The server API as far as the client sees it: it saves what it is sent. An order whose
    // reference starts with "BAD" fails with an error for its row.
    public class OrderAPI : IBusinessAPI
    {
        public readonly List<int> BatchSizes = new List<int>();

        public MainBusinessDTO Save(MainBusinessDTO batchDTO)
        {
            BatchSizes.Add(batchDTO.Children.Count);
            foreach (OrderDTO order in batchDTO.Children)
            {
                if (order.Reference.StartsWith("BAD"))
                {
                    order.UpdateStatus = UpdateStatusEnum.Invalid;
                    batchDTO.ErrorList.Add(new ErrorMessageDTO("BadOrder", "Order " + order.Reference + " refused") { SourceId = order.SourceId });
                }
                else
                {
                    order.UpdateStatus = UpdateStatusEnum.Saved;
                }
            }
            return batchDTO;
        }

        public MainBusinessDTO ValidateServer(MainBusinessDTO batchDTO) => batchDTO;

        public IList<ErrorMessageDTO> Validate(MainBusinessDTO batchDTO) => batchDTO.ErrorList;

        public Prilelia.API.Types.Licence.ILicenceService LicenceService => null;
    }

    // The add-in's answer to confirmations (its UI broker asks the user).
    public class ConfirmationAnswer : IHandleEvent<DisplayConfirmationEvent>
    {
        public bool Answer = true;

        public void Handle(DisplayConfirmationEvent @event) => @event.Result = Answer;
    }

    // The company chosen on the ribbon (034's provider reads it from the product state).
    public class CompanyName : ICompanyNameProvider
    {
        public string GetSelectedCompany() => "Demo";

        public string GetCurrentCompanyName() => "Demo";

        public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
    }

    // Saving the workbook after posting is not asked for in these tests.
    public class NoFileSave : IFileSaveProvider
    {
        public bool SaveToFile(FileSaveOptionsDTO fileSaveOptionsDTO, string reference) => false;
    }

    // The module's object configuration, as a module's ObjectBindings joins it.
    public class OrderBindings : Module
    {
        public readonly OrderAPI API = new OrderAPI();
        public readonly ConfirmationAnswer Answer = new ConfirmationAnswer();

        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterInstance(API).As<IBusinessAPI>();
            builder.RegisterInstance(Answer).As<IHandleEvent<DisplayConfirmationEvent>>();
            builder.RegisterInstance(new CompanyName()).As<ICompanyNameProvider>();
            builder.RegisterType<ExcelSpreadsheetAPI>().As<ISpreadsheetAPI>();
            builder.RegisterInstance(new NoFileSave()).As<IFileSaveProvider>();
            builder.RegisterType<OrderServices>().As<ExceleratorServicesBase>();
            builder.RegisterType<OrderBrowseObjects>().As<IAddExcelBrowseMetaData>();
            builder.RegisterAggregateService<IExceleratorServicesBaseParams>();
            builder.RegisterAggregateService<IExceleratorBaseServiceAggregate>();
            builder.RegisterType<OrderExcelerator>().AsSelf().As<ExceleratorBase>();
        }
    }

    // The factory that a module definition file names, as the modules' factories are.
    public class OrderFactory : ExceleratorFactoryBase
    {
        protected override Module ObjectConfiguration => new OrderBindings();
    }

    public static class OrderModule
    {
        public static (OrderExcelerator Excelerator, OrderAPI API, ConfirmationAnswer Answer) Create(SheetFixture f)
        {
            var bindings = new OrderBindings();
            var scope = f.Container.BeginLifetimeScope(builder => builder.RegisterModule(bindings));
            return (scope.Resolve<OrderExcelerator>(), bindings.API, bindings.Answer);
        }
    }
}
