/*
 * Autofac module that registers the validators shared by purchase orders and credits and combines
 * them into one PurchaseOrderValidatorGroupBase. Two named groups are built from concrete
 * validator types. The final factory then resolves those groups alongside single validators. That
 * factory also resolves IPurchaseOrderValidatorBase, which this module never registers, so a
 * module deriving from it must supply one before the group can be resolved.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Prilelia.API.Common.Validation;
using Prilelia.API.Common;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Finance.Server.Validation.POP.Detail;
using Prilelia.Sage200.Finance.Server.Validation.POP.Order;
using Prilelia.Sage200.Finance.Server.Validation.POP.Group;
using Prilelia.Sage200.Finance.Server.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.PurchaseOrder.Server.Validation.Detail;

namespace Prilelia.Sage200.PurchaseOrder.Server
{
    /// <summary>
    /// Binds instances common to purchase orders and credits together
    /// </summary>
    public class POPCommonOrderObjectBindings : Autofac.Module
    {
        /// <summary>
        /// Load bindings
        /// </summary>
        /// <param name="builder">Builder</param>
        protected override void Load(Autofac.ContainerBuilder builder)
        {            

            //Detail
            builder.RegisterType<PODetailLineMappingValidator>().As<DetailLineMappingValidator>();
            // Registered under its concrete type, the form in which the DetailsGroup below names
            // it.
            builder.RegisterType<MultipleDeliveryDatesValidator>();

            //Order
            builder.RegisterType<PurchaseOrderConfirmValidator>();
            builder.RegisterType<AnalysisCodeValidator>();
            builder.RegisterType<LineTypeSetterValidator>();
            builder.RegisterType<OrderIgnoreValidator>();

            // DetailRequiredValidator is resolved directly by the group factory, while
            // DetailValidator is only reached through DetailsGroup.
            builder.RegisterType<DetailValidator>();
            builder.RegisterType<DetailRequiredValidator>();
            
            // Resources is set by property injection each time IMessageSource is resolved, here to
            // a list holding only messageMapUK.
            builder.RegisterType<MessageSource>()
                .As<IMessageSource>()
                .WithProperty("Resources", new List<Type>() { typeof(messageMapUK) });

            // Named registrations let the group factory pick each set by name; the array order is
            // the order the types are handed to CreateValidatorGroup.
            builder.Register<DTOValidatorGroup>((c, p) =>
                S200ObjectBindings.CreateValidatorGroup(new Type[] { typeof(MultipleDeliveryDatesValidator), typeof(DetailValidator) }, c))
                .Named<IDTOValidatorGroup>("DetailsGroup");

            builder.Register<DTOValidatorGroup>((c, p) =>
                S200ObjectBindings.CreateValidatorGroup(new Type[] { typeof(PurchaseOrderConfirmValidator) }, c))
                .Named<IDTOValidatorGroup>("FinalGroup");

            builder.Register((c, p) =>
                new PurchaseOrderValidatorGroupBase(c.Resolve<DetailRequiredValidator>(), c.ResolveNamed<IDTOValidatorGroup>("DetailsGroup"),
                    c.Resolve<IPurchaseOrderValidatorBase>(), c.Resolve<DetailLineMappingValidator>(),
                    c.ResolveNamed<IDTOValidatorGroup>("FinalGroup"),
                    c.Resolve<AnalysisCodeValidator>(),
                    c.Resolve<LineTypeSetterValidator>(),
                    c.Resolve<OrderIgnoreValidator>()
                ));
        }
    }
}
