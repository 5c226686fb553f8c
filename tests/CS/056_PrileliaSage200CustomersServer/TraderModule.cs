using System;
using System.Collections.Generic;
using Autofac;
using Autofac.Events;
using Prilelia.API.Types.Core;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.Licence;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Types;

namespace Prilelia.Tests.Sage200Traders
{
    // The one double: the licence check that the program hands to every business API.
    public class TraderLicence : ILicenceCheck
    {
        public bool Licenced { get; set; } = true;
        public List<string> AskedFor { get; } = new List<string>();

        public LicenceDataDTO GetLicenceSummary(string productCode)
        {
            AskedFor.Add(productCode);
            return new LicenceDataDTO { IsLicenced = Licenced, LicenceType = LicenceType.Standard };
        }

        public LicenceType LicenceType => LicenceType.Standard;
    }

    // A module's server scope as the add-in and the module's factory in 035 join it: the shell's
    // eventing and cache, the licence check of the client bindings, then the module's server
    // bindings; the session logged in to the stand-in's demo company.
    public static class TraderModule
    {
        public static IContainer Build(Module serverBindings, TraderLicence licence = null)
        {
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(licence ?? new TraderLicence()).As<ILicenceCheck>();
            builder.RegisterModule(serverBindings);
            var container = builder.Build();
            var application = container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
            return container;
        }

        // An account reference (8 characters) unique to one run, so that what a test posts is told
        // apart from earlier runs.
        public static string NewReference(char prefix) => prefix + Guid.NewGuid().ToString("N").Substring(0, 7).ToUpperInvariant();

        // The rows of a batch numbered as the sheet numbers them.
        public static T Rows<T>(T batch) where T : MainBusinessDTO
        {
            var row = 1;
            foreach (BusinessDTO child in batch.Children) child.SourceId = row++;
            return batch;
        }
    }
}
