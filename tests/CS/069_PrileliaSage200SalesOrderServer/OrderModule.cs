using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Events;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;

namespace Prilelia.Tests.OrderServers
{
    // The one double: the licence check that the program hands to every business API.
    public class OrderLicence : ILicenceCheck
    {
        public LicenceDataDTO Summary { get; set; } = new LicenceDataDTO { IsLicenced = true, LicenceType = LicenceType.Standard };
        public List<string> AskedFor { get; } = new List<string>();

        public LicenceDataDTO GetLicenceSummary(string productCode)
        {
            AskedFor.Add(productCode);
            return Summary;
        }

        public LicenceType LicenceType => LicenceType.Standard;
    }

    // An order module's server scope as the add-in and the module's factory in 035 join it: the
    // shell's eventing and cache, the licence check of the client bindings, then the module's
    // server bindings; the session logged in to the demo company. The tests that post run in the
    // collection of the other server modules' tests, one after another, and each reads back only
    // the documents it posted itself.
    public static class OrderModule
    {
        public const string Company = "Sage 200 company";

        public static IContainer Build(Module serverBindings, OrderLicence licence = null, Action<ContainerBuilder> more = null)
        {
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(licence ?? new OrderLicence()).As<ILicenceCheck>();
            builder.RegisterModule(serverBindings);
            more?.Invoke(builder);
            var container = builder.Build();
            var application = container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
            return container;
        }

        // The work done in a container built while the given Sage 200 user is the one logged on
        // (the stand-in's setting SAGE200_USER); the default user is back afterwards.
        public static void AsUser(string user, Module serverBindings, Action<IContainer> work)
        {
            Environment.SetEnvironmentVariable("SAGE200_USER", user);
            try
            {
                using (var container = Build(serverBindings)) work(container);
            }
            finally { Environment.SetEnvironmentVariable("SAGE200_USER", null); }
        }

        // The module's API as the client's S200ExceleratorBase receives it: flagged as the
        // Excelerator product, which asks for its STPR product codes.
        public static T Api<T>(IContainer container)
        {
            var api = container.Resolve<T>();
            if (api is ILicencingAPI licencing) licencing.IsExcelerator = true;
            return api;
        }

        // The messages a save or validation gave back, one a line, for an assertion to show.
        public static string Errors(Prilelia.DTO.Base.MainBusinessDTO dto) =>
            string.Join("\n", System.Linq.Enumerable.Select(dto.ErrorList, e => e.MessageId + ": " + e.Description));

        public static string Unique(string prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 8).ToUpperInvariant();

        // A document as the sheet is read: its row, then a row for each line.
        public static T Document<T>(T order, string account, params OrderDetailBaseDTO[] lines) where T : SalesOrderDTOBase
        {
            order.Account = account;
            order.DocumentDate = DateTime.Today;
            foreach (var line in lines) order.Children.AddChild(line);
            return order;
        }

        public static TLine Item<TLine>(string code, double quantity, decimal? price = null) where TLine : SalesOrderItemDTO, new() =>
            new TLine { Code = code, LineQuantity = quantity, UnitPrice = price, Warehouse = "Home" };

        public static TBatch Batch<TBatch>(TBatch batch, params SalesOrderDTOBase[] orders) where TBatch : Prilelia.Sage200.Finance.Server.Types.SalesOrder.SalesOrderBaseDTOBase
        {
            var row = 1;
            foreach (var order in orders)
            {
                order.SourceId = row++;
                foreach (Prilelia.DTO.Base.BusinessDTO line in order.Children) line.SourceId = row++;
                batch.Children.AddChild(order);
            }
            return batch;
        }
    }
}
