/*
 * Drives the standard client services against the customers module's server bindings. The tests
 * check that a save is refused without a licence, that a browse list is cached per company, that
 * logout clears the menu company, and how CRM settings round-trip. Each test instance points the
 * XDG data and config variables at its own temp folder. Settings therefore land where Dispose
 * deletes them and where the CRM test scans them. CustomersScope opens a child scope over the
 * add-in container with the standard client bindings, the customer server bindings and a fixed
 * company provider.
 */
using System;
using System.IO;
using Autofac;
using Autofac.Events;
using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Authentication.Core;
using Prilelia.Excelerator.Sage200.Shared;
using Prilelia.Excelerator.Sage200.Standard;
using Prilelia.Excelerator.Sage200.Standard.CRM;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Xunit;
using Excel = Microsoft.Office.Interop.Excel;

namespace Prilelia.Tests.Sage200Shared
{
    // What the add-in's Sage 200 windows (login, CRM settings, a module's licence) stand in
    // front of, through the classes the add-in and the customers module's factory join.
    [Collection(AddIn.Collection)]
    public class StandardServicesTests : IDisposable
    {
        /// <summary>
        /// The GUID in "N" format is 32 hex digits without hyphens, giving each test instance its
        /// own folder.
        /// </summary>
        private readonly string _profile = Path.Combine(Path.GetTempPath(), "Sage200Services" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// xUnit makes a new instance for each test, so the variables are set afresh. They are
        /// process-wide, and the shared collection keeps other tests in it from running alongside.
        /// </summary>
        public StandardServicesTests()
        {
            Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(_profile, "local"));
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(_profile, "roaming"));
        }

        // The company the sheet names, which the customers module's client part reads.
        private class SheetCompany : ICompanyNameProvider
        {
            /// <summary>
            /// Both methods return the same name, so the selected and current company always agree.
            /// </summary>
            public string GetSelectedCompany() => "Prilelia Demo Ltd";
            public string GetCurrentCompanyName() => "Prilelia Demo Ltd";
            public Prilelia.API.Types.Models.CompanyDetailDTO MenuSelectedCompany => null;
        }

        // The add-in's container (ModuleProvider) and the customers module's scope as 035's
        // factory opens it: the Standard client bindings, then the module's server bindings.
        private static ILifetimeScope CustomersScope()
        {
            var builder = new ContainerBuilder();
            builder.RegisterModule(new ModuleProvider());
            builder.RegisterEventing();
            builder.RegisterInstance(new Excel.Application()).As<Excel.Application>();
            // Registrations made in the lambda apply only inside this scope and take precedence
            // over the root container's.
            return builder.Build().BeginLifetimeScope(b =>
            {
                b.RegisterModule(new StandardClientObjectBindings());
                b.RegisterModule(new Prilelia.Sage200.Customers.Server.StandardObjectBindings());
                b.RegisterInstance(new SheetCompany()).As<ICompanyNameProvider>();
            });
        }

        [Fact]
        public void ASaveIsRefusedAsNotLicensedForTheStandardProduct()
        {
            using (var scope = CustomersScope())
            {
                var api = scope.Resolve<IBusinessAPI>();
                // What the module's licence screen shows.
                Assert.False(api.LicenceService.GetLicenceDTO().IsLicenced);

                var batch = new CustomerBaseDTO();
                batch.CustomerList.Add(new CustomerDTO { AccountReference = "LIC0001", Name = "Licence test" });
                // ThrowsAny accepts any exception type and returns it, so its message can be
                // checked.
                var refused = Assert.ThrowsAny<Exception>(() => api.Save(batch));

                Assert.Equal("ES200CUSSTPR Error: Product not licenced", refused.Message);
                // The connection was opened on the sheet's company before the API ran.
                Assert.Equal("Prilelia Demo Ltd", scope.Resolve<Prilelia.API.Types.Interfaces.ISageApplication>().GetActiveCompanyName());
            }
        }

        [Fact]
        public void ABrowseListIsFetchedOnceForTheCompanyAndThenComesFromItsCache()
        {
            using (var scope = CustomersScope())
            {
                var browseServices = scope.Resolve<Prilelia.Sage200.Finance.Types.Browse.IBrowseServicesServer>();

                var currencies = browseServices.GetCurrencies();

                Assert.NotEmpty(currencies);
                // Assert.Same compares references, so the second call must return the cached list
                // object, not an equal one.
                Assert.Same(currencies, browseServices.GetCurrencies());
            }
        }

        [Fact]
        public void LoggingOutDisconnectsFromSageAndForgetsTheMenuCompany()
        {
            // Built directly, without a container, so the logout runs on exactly these objects.
            var state = new S200ProductState();
            var sage = new SageApplication(new SessionContext());
            sage.Connect();
            sage.SetActiveCompany("Prilelia Demo Ltd");
            // The first available company is stored so that Logout has a value to clear.
            state.Settings["MenuSelectedCompany"] = sage.GetAvailableCompanies()[0];

            Assert.True(new AuthenticationProvider(sage, state).Logout());

            Assert.Null(state.Settings["MenuSelectedCompany"]);
            Assert.False(Sage.Accounting.Application.IsConnected);
        }

        [Fact]
        public void CrmSettingsEnteredAreTheOnesTheModulesReadWithThePasswordKeptProtected()
        {
            // Saved before any scope exists, so the read below succeeds only if both sides use the
            // same profile location.
            new CrmSettings().SaveSettings(new CRMSettingsDTO { URL = "http://127.0.0.1:8093/crm", UserName = "admin", Password = "crm", UseConnector = true });

            using (var scope = CustomersScope())
            {
                var read = scope.Resolve<ICRMSettings>().ReadSettings();
                Assert.Equal(("http://127.0.0.1:8093/crm", "admin", "crm", true), (read.URL, read.UserName, read.Password, read.UseConnector));
            }
            // Scans every file under the profile for the password as a quoted string or as XML
            // element text. GetFiles throws if the settings never created the folder.
            Assert.DoesNotContain(Directory.GetFiles(_profile, "*", SearchOption.AllDirectories), f => File.ReadAllText(f).Contains("\"crm\"") || File.ReadAllText(f).Contains(">crm<"));
        }

        public void Dispose()
        {
            // Checked first because a test may not have created the folder.
            if (Directory.Exists(_profile)) Directory.Delete(_profile, true);
        }
    }
}
