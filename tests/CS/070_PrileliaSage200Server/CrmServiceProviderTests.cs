using System;
using System.IO;
using System.Linq;
using System.Web.Services.Protocols;
using Prilelia.CrmService.StandIn;
using Prilelia.Sage200.CrmService;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Server.Types.Interfaces;
using Xunit;

namespace Prilelia.Tests.Sage200Server
{
    public class CrmServiceProviderTests : IDisposable
    {
        private readonly CrmServiceStandIn _crm =
            new CrmServiceStandIn(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmData.json"));

        public void Dispose() => _crm.Dispose();

        [Fact]
        public void LinkedProviderLogsOnForTheCallsAndOffWhenDone()
        {
            var provider = new CrmServiceProvider
            {
                CrmSettings = new CrmSettingsStore { Settings = new CRMSettingsDTO { URL = _crm.ServiceUrl, UserName = "admin", Password = "crm" } }
            };
            Assert.True(provider.IsCrmLinked);

            WebService service;
            using (var instance = provider.ServiceInstanceProvider())
            {
                service = instance.GetInstance();
                var users = service.query(string.Empty, "Users").records.Cast<users>();
                Assert.Equal(new[] { "Alex", "Jo" }, users.Select(u => u.firstname));
            }

            // Disposing the instance provider logged the session off.
            var ex = Assert.ThrowsAny<SoapException>(() => service.query(string.Empty, "Users"));
            Assert.Contains("Invalid session", ex.Message);
        }

        [Fact]
        public void WithoutUrlOrUserCrmIsNotLinkedAndNothingLogsOn()
        {
            var provider = new CrmServiceProvider
            {
                CrmSettings = new CrmSettingsStore { Settings = new CRMSettingsDTO { URL = _crm.ServiceUrl } }
            };
            Assert.False(provider.IsCrmLinked);
            using (var instance = provider.ServiceInstanceProvider())
            {
                Assert.Null(instance.GetInstance());
            }
        }

        [Fact]
        public void WrongPasswordFailsTheLogon()
        {
            var provider = new CrmServiceProvider
            {
                CrmSettings = new CrmSettingsStore { Settings = new CRMSettingsDTO { URL = _crm.ServiceUrl, UserName = "admin", Password = "wrong" } }
            };
            using (var instance = provider.ServiceInstanceProvider())
            {
                Assert.ThrowsAny<SoapException>(() => instance.GetInstance());
            }
        }
    }
}
