using System;
using System.Linq;
using Prilelia.Sage200.Server.Core;
using Xunit;

namespace Prilelia.Tests.Sage200Server
{
    // Logging in to Sage 200 and picking the company, as the ribbon's login does, against the
    // stand-in's demo company.
    public class SageSessionTests
    {
        [Fact]
        public void ConnectListsTheCompaniesAndSetsTheChosenOne()
        {
            var application = new SageApplication(new SessionContext());

            Assert.True(application.Connect());
            Assert.Contains("Prilelia Demo Ltd", application.GetAvailableCompanies().Select(c => c.Name));

            Assert.True(application.SetActiveCompany("Prilelia Demo Ltd"));
            Assert.Equal("Prilelia Demo Ltd", application.GetActiveCompanyName());

            var unknown = Assert.Throws<Exception>(() => application.SetActiveCompany("No Such Ltd"));
            Assert.Equal("Invalid company name'No Such Ltd'", unknown.Message);
            Assert.Equal("Prilelia Demo Ltd", application.GetActiveCompanyName());
        }

        [Fact]
        public void SettingACompanyBeforeConnectingIsRefused()
        {
            var application = new SageApplication(new SessionContext());

            var ex = Assert.Throws<Exception>(() => application.SetActiveCompany("Prilelia Demo Ltd"));
            Assert.Equal("Not connected", ex.Message);
        }
    }
}
