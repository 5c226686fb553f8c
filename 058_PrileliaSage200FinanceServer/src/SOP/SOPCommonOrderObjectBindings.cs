/*
 * Registers with Autofac the validators and helpers shared by the sales documents, then wires them
 * into one SalesOrderValidatorGroupBase. The header validators, a named "DetailsGroup" of
 * line-type validators and a named "FinalGroup" around the current "FinalValidator" are built by
 * resolve lambdas, so they are created only when the container resolves them. The composite also
 * resolves a "BatchValidatorGroup" that this Load does not register, so one must be in the same
 * container before the composite is resolved.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Finance.Server.SOP.Customisation;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Finance.Server.Validation.SOP;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Details;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Groups;
using Prilelia.Sage200.Finance.Server.Validation.SOP.Order;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.Finance.Server.SOP
{
    /// <summary>
    /// Binds the instances common to sales orders, quotations, returns and invoices. A derived
    /// module registers the document's DAO (as ISOPDAOBase), its header validator, its
    /// "BatchValidatorGroup", its access check, its message maps and its API.
    /// </summary>
    /// <typeparam name="TDetail">The line DTO of the document</typeparam>
    public abstract class SOPCommonOrderObjectBindings<TDetail> : Module where TDetail : SalesOrderItemDTO, new()
    {
        /// <summary>
        /// Order matters only for named services, where Autofac resolves the last registration of a
        /// name; the lambdas below run at resolve time, not during Load.
        /// </summary>
        protected override void Load(ContainerBuilder builder)
        {
            // Header
            builder.RegisterType<LineTypeSetterValidator>();
            builder.RegisterType<OrderIgnoreValidator>();
            builder.RegisterType<AnalysisCodeValidator>();
            // Exposed only as IDefaultWarehouseProvider, so it cannot be resolved by its concrete
            // type, and a later registration of the interface replaces it for default resolution.
            builder.RegisterType<DefaultWarehouseProvider>().As<IDefaultWarehouseProvider>();
            builder.RegisterType<DefaultWarehouseValidator>();
            // Closed over TDetail so the mapping works on the derived module's line DTO; the
            // composite below resolves this same closed type.
            builder.RegisterType<OPDetailLineMappingValidator<TDetail>>();
            builder.RegisterType<SOPDeleteLineValidator>();
            builder.RegisterType<TraceableWarningValidator>();
            builder.RegisterType<CrmSupport.Helper>();
            builder.RegisterType<OpportunityHelper>().As<IOpportunityHelper>();

            // Lines
            builder.RegisterType<SOPStandardCustomisationDAO>();
            builder.RegisterType<StandardLineTypeValidator>();
            builder.RegisterType<FreeTextLineTypeValidator>();
            builder.RegisterType<AdditionalChargeLineTypeValidator>();
            builder.RegisterType<CommentLineTypeValidator>();
            builder.RegisterType<OPProjectAnalysisValidator>();
            // The type array fixes the run order of the line validators, and each listed type is
            // registered just above so the group can resolve it from the context when
            // "DetailsGroup" is resolved.
            builder.Register(c => CreateValidatorGroup(new[]
                {
                    typeof(StandardLineTypeValidator), typeof(FreeTextLineTypeValidator), typeof(AdditionalChargeLineTypeValidator),
                    typeof(CommentLineTypeValidator), typeof(OPProjectAnalysisValidator)
                }, c))
                .Named<IDTOValidatorGroup>("DetailsGroup");

            // Final: a derived module may register another "FinalValidator" after this call.
            builder.RegisterType<SalesOrderConfirmValidator>().Named<IDTOValidator>("FinalValidator");
            // The group takes whichever "FinalValidator" is registered last when it is resolved,
            // so a derived module's later registration replaces SalesOrderConfirmValidator without
            // touching this lambda.
            builder.Register(c => new SalesOrderFinalValidatorGroup(c.ResolveNamed<IDTOValidator>("FinalValidator")))
                .Named<IDTOValidatorGroup>("FinalGroup");

            // Registered without As or a name, so it is resolved by its concrete type. The casts
            // need "BatchValidatorGroup" and "DetailsGroup" to resolve to an S200DTOValidatorGroup
            // or a subclass; any other IDTOValidatorGroup fails the cast at resolve time.
            builder.Register(c => new SalesOrderValidatorGroupBase(
                (S200DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("BatchValidatorGroup"),
                (S200DTOValidatorGroup)c.ResolveNamed<IDTOValidatorGroup>("DetailsGroup"),
                c.Resolve<LineTypeSetterValidator>(),
                c.Resolve<OrderIgnoreValidator>(),
                c.Resolve<AnalysisCodeValidator>(),
                c.Resolve<OPDetailLineMappingValidator<TDetail>>(),
                c.ResolveNamed<IDTOValidatorGroup>("FinalGroup")));
        }

        /// <summary>
        /// A group of the validators registered under these types or names, in this order.
        /// </summary>
        protected static DTOValidatorGroup CreateValidatorGroup(IEnumerable<object> validators, IComponentContext context)
        {
            // Protected and static, so a derived module can call it from its own Load to build the
            // groups it registers.
            return S200ObjectBindings.CreateValidatorGroup(validators, context);
        }
    }
}
