/*
 * Autofac module that wires the server's services into the container, plus a helper that builds a
 * validator group from a mix of registration names and types. The Sage application and the session
 * context are shared singletons, and the version provider, created once per lifetime scope, reads
 * from that one application instance.
 */
using Prilelia.API.Common;
using Prilelia.API.Common.Validation;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Autofac;
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac.Builder;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Validation;
using Autofac.Extras.AggregateService;

namespace Prilelia.Sage200.Server
{
    public class S200ObjectBindings : Autofac.Module
    {              
        protected override void Load(ContainerBuilder builder)
        {

            builder.RegisterAggregateService<IValidatorServiceAggregate>();

            // Registered as a single instance, so the ISessionContext it resolves is captured once
            // for the container's whole life.
            builder.Register<API.Types.Interfaces.ISageApplication>((c, args) => new SageApplication(c.Resolve<ISessionContext>())).SingleInstance();
                        
            builder.RegisterType<CrmServiceProvider>().As<ICrmServiceProvider>();
            builder.Register((c, p) => new MetadataProvider());
            builder.Register<ISessionContext>((_, p) => new SessionContext()).SingleInstance();
            builder.RegisterType<CustomFieldsProvider>();
            builder.Register<IMessageMapper>((c, p) => new MessageMapper(c.Resolve<IMessageSource>()));
            builder.Register<IAuthorisationCheck>((c, p) => new AuthorisationCheck());
            // One provider per lifetime scope; it copies version, build and user name from the
            // application when first resolved in that scope.
            builder.Register<ISageVersionProvider>((c, p) => new SageVersionProvider(c.Resolve<API.Types.Interfaces.ISageApplication>())).InstancePerLifetimeScope();
        }       

        public static DTOValidatorGroup CreateValidatorGroup(IEnumerable<object> validatorRegistrationNames, IComponentContext context)
        {
            List<IDTOValidator> validators = new List<IDTOValidator>();
            // Entries are resolved in input order: a string by named registration, a Type by type;
            // entries of any other kind are skipped, so the group can hold fewer validators than
            // were passed in.
            validatorRegistrationNames.ToList().ForEach(nm =>
            {
                if (nm is string)
                {
                    validators.Add(context.ResolveNamed<IDTOValidator>(nm.ToString()));
                }
                if (nm is Type t)
                {
                    validators.Add((IDTOValidator)context.Resolve(t));
                }
            });
            return new ValidatorGroup(validators);
        }
    }

    public class SageApplicationObjectBinding : Autofac.Module
    {
        protected override void Load(ContainerBuilder builder)
        {
        }

    }
}
