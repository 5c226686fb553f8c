/*
 * Autofac module that wires up the NL journals server: the data-access object, a module access
 * check, the validators, the journal API and the message source. The API factory pulls the
 * data-access object, the top validator group and the nominal lookups from the container. Each of
 * those must therefore be registered here or in another loaded module before the API can be
 * resolved.
 */
using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Extras.DynamicProxy;
using Prilelia.API.Common;
using Prilelia.API.Types.Interfaces;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Types.NominalLedger;
using Prilelia.Sage200.NLJournals.Server.Validation;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Sage200.NLJournals.Server
{
    public class ObjectBindings : Autofac.Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // Each resolve creates a new NLJournalSDAO, and that object needs an
            // INominalAccountSDAO from the container.
            builder.RegisterType<NLJournalSDAO>().As<INLJournalSDAO>();

            builder.Register<IModuleAccessCheck>((c, _) =>
                new NLJournalModuleAccessCheck(c.Resolve<IAuthorisationCheck>()));

            //validation handling
            builder.RegisterType<NLJournalBalanceValidator>();
            builder.RegisterType<NLJournalBalanceValidatorGroup>();
            builder.RegisterType<NLJournalDetailValidatorGroup>();
            builder.RegisterType<NLJournalDuplicateTitleValidator>();
            builder.RegisterType<NLJournalExistValidator>();
            builder.RegisterType<NLJournalItemValidatorGroup>();
            builder.RegisterType<NLJournalPostingOptionsValidator>();
            builder.RegisterType<NLJournalTypeValidator>();
            builder.RegisterType<NLJournalValidator>();
            builder.RegisterType<NLJournalValidatorGroup>();
            builder.RegisterType<NominalAccountValidator>();
            builder.RegisterType<NominalTransactionAnalysisValidator>();
            builder.RegisterType<TaxCodeAndTaxTypeValidator>();

            // One API instance is created per lifetime scope and served under three interfaces.
            // ResolveOptional passes null when no printing service is registered, and interface
            // interceptors wrap the calls made through those interfaces.
            builder.Register<INLJournalAPI>((c, _) => new NLJournalServerAPI(c.Resolve<IAPIServiceAggregate>(),
                    c.Resolve<INLJournalSDAO>(),
                    c.Resolve<NLJournalValidatorGroup>(),
                    c.Resolve<INominalAccountSDAO>(),
                    c.Resolve<INominalTransactionAnalysisSDAO>(),
                    c.ResolveOptional<IPrintingService>()))
                .As<IS200BusinessAPI>().As<INLJournalAPI>().As<IBusinessAPI>()
                .InstancePerLifetimeScope()
                .EnableInterfaceInterceptors();

            // After construction, the message source gets its Resources property set to these
            // three message map types.
            builder.RegisterType<MessageSource>().As<IMessageSource>().WithProperty("Resources",
                new List<Type>
                {typeof(messageMapUKCopy), typeof(traderMessageMapUK), typeof(messageMapUK)});
        }
    }
}
