/*
 * Checks that the customer save API refuses a save before any row reaches SaveSingleItem. An
 * unlicensed summary throws LicenceException naming the product code, and a demo licence refuses a
 * batch of six rows.
 */
using System;
using Autofac;
using Prilelia.API.Types.Licence;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using Xunit;

namespace Prilelia.Tests.FinanceServer
{
    public class LicenceGateTests
    {
        [Fact]
        public void UnlicencedSaveIsRefusedBeforeAnythingIsSaved()
        {
            var licence = new LicenceCheckDouble();
            using (var container = CustomerModule.Build(licence))
            {
                var api = container.Resolve<CustomerSaveAPI>();

                var ex = Assert.Throws<LicenceException>(() => api.Save(CustomerModule.Batch(new CustomerDTO { AccountReference = "ABB001" })));

                Assert.Equal("ES200CUSSTPR Error: Product not licenced", ex.Message);
                // The gate asked for a single code, once.
                Assert.Equal(new[] { "ES200CUSSTPR" }, licence.AskedFor);
                Assert.Empty(api.Saved);
            }
        }

        [Fact]
        public void DemoLicenceRefusesASaveOfMoreThanFiveRows()
        {
            var demo = new LicenceCheckDouble { Summary = new LicenceDataDTO { IsLicenced = true, LicenceType = LicenceType.Demo } };
            using (var container = CustomerModule.Build(demo))
            {
                var api = container.Resolve<CustomerSaveAPI>();
                var rows = new CustomerDTO[6];
                // Six rows is one more than the limit of five named in the expected message.
                for (var i = 0; i < rows.Length; i++) rows[i] = new CustomerDTO { AccountReference = "NEW00" + i };

                // Assert.Throws matches the exact type, so this passes only if the thrown object
                // is Exception itself, not a subclass of it.
                var ex = Assert.Throws<Exception>(() => api.Save(CustomerModule.Batch(rows)));

                Assert.Equal("ES200CUSSTPR Error: Demo licences are limited to a maximum of 5 lines", ex.Message);
                Assert.Empty(api.Saved);
            }
        }
    }
}
