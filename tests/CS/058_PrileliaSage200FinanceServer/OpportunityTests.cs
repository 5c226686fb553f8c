/*
 * Tests the quotation job's opportunity look-up. xUnit creates one instance per test, so every
 * test loads the CRM service from CrmData.json and connects a SageApplication to the demo company
 * in the constructor; Dispose releases the CRM service. Helper builds an OpportunityHelper over a
 * CrmServiceProvider aimed at that service's URL, with the connector setting on or off. The theory
 * runs the same look-up both ways and expects the same opportunities from each.
 */
using System;
using System.IO;
using System.Linq;
using Prilelia.CrmService.StandIn;
using Prilelia.Sage200.Finance.Server.CrmSupport;
using Prilelia.Sage200.Finance.Server.Quotation;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Tests.Sage200Server;
using Xunit;

namespace Prilelia.Tests.FinanceServer
{
    // The quotation job's opportunity look-up: the Sage customer is found in the demo company,
    // its CRM account in the CRM stand-in, and the account's opportunities come back with their
    // owner, contact and team.
    public class OpportunityTests : IDisposable
    {
        /// <summary>
        /// The path is built from the test assembly's base directory, so CrmData.json has to be in
        /// the output folder.
        /// </summary>
        private readonly CrmServiceStandIn _crm =
            new CrmServiceStandIn(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmData.json"));

        public OpportunityTests()
        {
            var application = new SageApplication(new SessionContext());
            application.Connect();
            application.SetActiveCompany("Prilelia Demo Ltd");
        }

        public void Dispose() => _crm.Dispose();

        private OpportunityHelper Helper(bool useConnector)
        {
            var provider = new CrmServiceProvider
            {
                CrmSettings = new CrmSettingsStore
                {
                    Settings = new CRMSettingsDTO { URL = _crm.ServiceUrl, UserName = "admin", Password = "crm", UseConnector = useConnector }
                }
            };
            // The same provider instance goes to both OpportunityHelper and Helper, so both use
            // one set of settings.
            return new OpportunityHelper(provider, new Helper(provider));
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void CustomersOpportunitiesComeWithOwnerContactAndTeam(bool useConnector)
        {
            // The list is sorted by id so the assertions do not depend on the order the look-up
            // returns.
            var opportunities = Helper(useConnector).GetOpportunities("ABB001").OrderBy(o => o.OpportunityId).ToList();

            // The customer has exactly two opportunities. The lines that follow compare owner,
            // channel and contact position by position, in id order.
            Assert.Equal(new[] { 1001, 1002 }, opportunities.Select(o => o.OpportunityId));
            Assert.Equal(new[] { "Shop refit", "Winter stock" }, opportunities.Select(o => o.Description));
            Assert.Equal(new[] { "Alex Seller", "Jo Buyer" }, opportunities.Select(o => o.Assigned.FullName));
            Assert.Equal(new[] { "Direct Sales", "Trade Counter" }, opportunities.Select(o => o.ChannelDescription));
            Assert.All(opportunities, o => Assert.Equal("Anne Abbey", o.Person.FullName));
        }

        [Fact]
        public void AnAccountUnknownToSageIsRefused()
        {
            // An account code the Sage company lacks fails with a plain Exception whose message
            // names the code.
            var ex = Assert.Throws<Exception>(() => Helper(false).GetOpportunities("NOSUCH"));
            Assert.Equal("NOSUCH - invalid account code", ex.Message);
        }
    }
}
