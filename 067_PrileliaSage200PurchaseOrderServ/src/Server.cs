/*
 * Wires the purchase-order and purchase-return services into Autofac. It also defines two shared
 * pieces: a metadata source that relaxes one field of the return DTO, and an access check that
 * maps add, amend, enquire and browse to Sage form permissions. The standard modules load the
 * common server module first, then the feature bindings, then their own metadata source. Autofac
 * returns the last registration for a single resolve, so that final IMetaDataSource is the default
 * consumers get.
 */
using System.Linq;
using Autofac;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Common.MetaData;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Header;
using Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail;
using Prilelia.Sage200.PurchaseOrder.Server.Validation.Order;
using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
using Prilelia.API.Types.MetaData;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    /// <summary>
    /// Builds metadata for return DTOs from POReturnBaseDTO's field list.
    /// </summary>
    public class PurchaseReturnMetadataSource : IMetaDataSource
    {
        public virtual MetaDataDefinition GetMetaData()
        {
            var metaData = DTOUtils.GetDTOInformation(typeof(POReturnBaseDTO));

            // First throws InvalidOperationException if there is no AccountDocumentNo entry; for
            // returns that field is then made optional.
            var deliveredField = metaData.First(x => x.Name == "AccountDocumentNo");
            deliveredField.IsMandatory = false;

            return metaData;
        }
    }
}

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    using Prilelia.Sage200.Finance.Server.Validation.POP.Group;
    using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
    using Prilelia.Sage200.Finance.Types;
    using Prilelia.Sage200.PurchaseOrder.Server.Returns;
    using Prilelia.Sage200.PurchaseOrder.Server.Returns.Validation;
    using Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail;
    using global::Autofac;
    using global::Autofac.Extras.DynamicProxy;

    /// <summary>
    /// Registers the purchase-order bindings first, so the return registrations that follow take
    /// precedence for the same services.
    /// </summary>
    public class PurchaseReturnsObjectBindings : Module
    {
        /// <summary>
        /// The API is built by hand for two reasons: PORDeleteLineValidator serves as its
        /// delete-line validator, and printing stays optional, since ResolveOptional yields null
        /// without an IPrintingService. One instance per lifetime scope serves all four exposed
        /// interfaces. Interceptors apply only to calls made through those interfaces.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            builder.RegisterModule(new PurchaseOrderObjectBindings());

            builder.RegisterType<PurchaseOrderReturnSDAO>().As<IPurchaseOrderReturnSDAO>();
            builder.RegisterType<MetaDataSource>().As<IMetaDataSource>();
            builder.RegisterType<PurchaseReturnValidator>().As<IPurchaseOrderValidatorBase>();
            builder.RegisterType<PORDetailLineMappingValidator>();
            // Registered as its own concrete type because the API factory resolves it by that
            // type.
            builder.RegisterType<PORDeleteLineValidator>();

            // Purchase Return
            builder.Register<IPurchaseReturnsAPI>((c, _) => new PurchaseOrderReturnsServerAPI(
                c.Resolve<Prilelia.Sage200.Server.Core.IAPIServiceAggregate>(),
                c.Resolve<Prilelia.Sage200.Finance.Server.PurchaseLedger.ISupplierDAO>(),
                c.Resolve<Prilelia.Sage200.Finance.Server.POP.IPurchaseOrderSDAO>(),
                c.Resolve<Finance.Server.Stock.IStockSDAO>(),
                c.Resolve<PurchaseOrderValidatorGroupBase>(),
                c.Resolve<IPurchaseOrderReturnSDAO>(),
                c.Resolve<PORDeleteLineValidator>(),
                c.Resolve<Finance.Server.ITaxCodesAndTypesSDAO>(),
                c.ResolveOptional<IPrintingService>()
                ))
                .As<Prilelia.Sage200.Types.Interfaces.IS200BusinessAPI>().As<IPurchaseReturnsAPI>().As<Prilelia.API.Types.Interfaces.IBusinessAPI>().As<Finance.Types.IOrderAPI>()
                .EnableInterfaceInterceptors()
                .InstancePerLifetimeScope();
        }
    }
}

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    using Prilelia.API.Types.Interfaces;
    using Prilelia.Sage200.PurchaseOrder.Server.Returns.Validation;
    using Prilelia.Sage200.Finance.Server;
    using global::Autofac;
    using Prilelia.Sage200.PurchaseOrder.Server.Returns;
    using Sage.Accounting.POP;

    /// <summary>
    /// Entry module for a returns server. Its PurchaseReturnMetadataSource comes last and so
    /// replaces the MetaDataSource registered inside PurchaseReturnsObjectBindings.
    /// </summary>
    public class PurchaseReturnsStandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);
            builder.RegisterModule(new PurchaseReturnsObjectBindings());
            builder.RegisterType<PurchaseReturnMetadataSource>().As<IMetaDataSource>();
        }
    }

    /// <summary>
    /// Counterpart for plain purchase orders, which keeps MetaDataSource as the last
    /// IMetaDataSource.
    /// </summary>
    public class PurchaseOrderStandardObjectBindings : S200ServerModule
    {
        protected override void Load(ContainerBuilder builder)
        {
            base.Load(builder);
            builder.RegisterModule(new PurchaseOrderObjectBindings());            
            builder.RegisterType<MetaDataSource>().As<IMetaDataSource>();
        }
    }
}

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    using Prilelia.Sage200.Server.Core;
    using Prilelia.Sage200.Server.Types.Interfaces;

    /// <summary>
    /// Answers each access question by asking the injected authorisation check about one Sage form.
    /// </summary>
    public class PurchaseOrderModuleAccessCheck : ModuleAccessCheckBase
    {
        public PurchaseOrderModuleAccessCheck(IAuthorisationCheck authorisationCheck)
            : base(authorisationCheck)
        {
        }

        public override bool CanAdd()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.POP.EnterNewOrderForm");
        }

        public override bool CanAmend()
        {
            return _authorisationCheck.IsAllowed("Sage.MMS.POP.AmendOrderForm");
        }

        /// <summary>
        /// Enquire and browse check the same desktop list form, so they always agree.
        /// </summary>
        public override bool CanEnquire()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.PurchaseOrderDesktopListForm");
        }

        public override bool CanBrowse()
        {
            return _authorisationCheck.IsAllowed("Sage.Desktop.Lists.PurchaseOrderDesktopListForm");
        }

        /// <summary>
        /// True if add, amend or enquire is allowed. Browse would add nothing, as it checks the
        /// same form as enquire.
        /// </summary>
        public override bool NeedAccess()
        {
            return (CanAdd() || CanAmend() || CanEnquire());
        }
    }
}
