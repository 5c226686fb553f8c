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
using Xunit;

namespace Prilelia.Tests.Sage200Modules
{
    // The tests that post to the stand-in's company run one after another.
    [CollectionDefinition(Name)]
    public class SageCompany
    {
        public const string Name = "Sage 200 company";
    }

    // The one double: the licence check that the program hands to every business API.
    public class ModuleLicence : ILicenceCheck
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

    // A module's server scope as the add-in and the module's factory join it: the shell's
    // eventing and cache, the licence check of the client bindings, then the module's server
    // bindings; the session logged in to the demo company.
    public static class ServerModule
    {
        public static IContainer Build(Module serverBindings, ModuleLicence licence = null)
        {
            var builder = new ContainerBuilder();
            builder.RegisterEventing();
            builder.Register(_ => new CacheManager()).SingleInstance().As<IHandleEvent<CompanyChangedEvent>>().As<ICacheManager>();
            builder.RegisterInstance(licence ?? new ModuleLicence()).As<ILicenceCheck>();
            builder.RegisterModule(serverBindings);
            var container = builder.Build();
            var application = container.Resolve<ISageApplication>();
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
            return container;
        }

        // The module's API as the client's S200ExceleratorBase receives it: flagged as the
        // Excelerator product, which asks for its STPR product codes.
        public static T Api<T>(IContainer container)
        {
            var api = container.Resolve<T>();
            if (api is ILicencingAPI licencing) licencing.IsExcelerator = true;
            return api;
        }

        // A text unique to one run, so that what a test posts is told apart from earlier runs.
        public static string Unique(string prefix) => prefix + " " + Guid.NewGuid().ToString("N").Substring(0, 8);
    }
}
