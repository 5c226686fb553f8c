/*
 * Registers the delivery address module's server pieces with Autofac: the DAO, a message source,
 * four validators, the access check, two named validator groups and the API server that takes
 * them. The groups are named because the server asks for two IDTOValidatorGroup values, and only
 * the names tell them apart.
 */
using System.Collections.Generic;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.CustomerDeliveryAddress.Server.Validation;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Sage200.CustomerDeliveryAddress.Server
{
   /// <summary>
   /// Object bindings for the DI container.
   /// </summary>
   public class ObjectBindings : S200ServerModule
   {
      protected override void Load(ContainerBuilder builder)
      {
         base.Load(builder);

         builder.RegisterType<CustomerDeliveryAddressDAO>().As<ICustomerDeliveryAddressDAO>();
         // Message text comes from the messageMapUK resource type.
         builder.RegisterType<MessageSource>().As<IMessageSource>()
            .WithProperty("Resources", new List<System.Type> { typeof(messageMapUK) });
         builder.RegisterType<CustomerDataValidator>();
         builder.RegisterType<CustomerDeliveryAddressValidator>();
         builder.RegisterType<DuplicateCheckValidator>();
         builder.RegisterType<MissingItemsValidator>();
         builder.RegisterType<CDASModuleAccessCheck>().As<IModuleAccessCheck>();
         // Account-level group of three validators, which the server runs on each account DTO.
         builder.Register((c, _) =>
                     S200ObjectBindings.CreateValidatorGroup(new[]
                     {typeof(CustomerDataValidator), 
              typeof(DuplicateCheckValidator), typeof(MissingItemsValidator),}, c))
             .Named<IDTOValidatorGroup>("CustomerValidationGroup");

         // Line-level group, which the server runs on each address line.
         builder.Register((c, _) =>
                     S200ObjectBindings.CreateValidatorGroup(new[] {typeof(CustomerDeliveryAddressValidator)}, c))
             .Named<IDTOValidatorGroup>("CustomerItemGroup");

         // The server is built by hand so each named group reaches the right constructor
         // parameter. It is exposed under three interfaces, gets interface interceptors, and lives
         // once per lifetime scope.
         builder.Register<ICustomerDeliveryAddressAPI>(c => new CustomerDeliveryAddressAPIServer(
            c.Resolve<IAPIServiceAggregate>(),
            c.Resolve<ICustomerDeliveryAddressDAO>(),
            c.ResolveNamed<IDTOValidatorGroup>("CustomerValidationGroup"),
            c.ResolveNamed<IDTOValidatorGroup>("CustomerItemGroup")))
            .As<IS200BusinessAPI>()
            .As<ICustomerDeliveryAddressAPI, IBusinessAPI>()
            .EnableInterfaceInterceptors()
            .InstancePerLifetimeScope();
      }
   }
}
