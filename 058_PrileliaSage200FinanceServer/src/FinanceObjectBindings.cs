/*
 * Composes the finance server's container setup by pulling in the data access registrations and
 * adding a browse metadata provider, a date-time provider and an event publisher, each shared
 * within one lifetime scope.
 */
using Autofac;
using Autofac.Events;
using Autofac.Extras.AggregateService;

using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.BrowseMetadata;
using Prilelia.Sage200.Finance.Server.Core;
using Prilelia.Sage200.Finance.Server.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Server.LedgerInvoice;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.NominalLedger;
using Prilelia.Sage200.Finance.Server.POP;
using Prilelia.Sage200.Finance.Server.ProjectAccounting;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Validation.Order;
using Prilelia.Sage200.Finance.Types.BrowseMetadata;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Server.Utility;
using Prilelia.Sage200.Types.DAO;

using Sage.Accounting.POP;
using Sage.Accounting.SOP;
using Sage.Common;
using Sage.Common.Syntax.Browse.BrowseEngine;

namespace Prilelia.Sage200.Finance.Server
{
    public class FinanceObjectBindings : Module
    {
        protected override void Load(ContainerBuilder builder)
        {
            // DAOObjectBindings guards itself with a builder property, so registering it here does
            // not duplicate its services if the same builder loads it again.
            builder.RegisterModule(new DAOObjectBindings());
            builder.Register((_, __) => new BrowseMetadataProvider())
                   .As<IBrowseMetadataProvider>()
                   .InstancePerLifetimeScope();
            builder.Register((_, __) => new DateTimeProvider())
                .As<IDateTimeProvider>()
                .InstancePerLifetimeScope();
            // Resolving ILifetimeScope inside the lambda yields the scope doing the resolve, so
            // the publisher is tied to that scope, and all DAOServiceAggregate instances built in
            // the same scope share this one publisher.
            builder.Register((c, _) =>
                    new EventPublisher(c.Resolve<ILifetimeScope>())
                )
                .As<IEventPublisher>()
                .InstancePerLifetimeScope();
        }
    }
}
