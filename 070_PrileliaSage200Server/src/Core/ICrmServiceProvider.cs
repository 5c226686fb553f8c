/*
 * Lets callers obtain a disposable wrapper around the CRM WebService and report whether CRM is
 * linked or a connector is in use.
 */
using Prilelia.Sage200.CrmService;

namespace Prilelia.Sage200.Server.Core
{
    public interface ICrmServiceProvider
    {
        IServiceInstanceProvider ServiceInstanceProvider();

        bool IsCrmLinked { get; }
        bool IsConnector { get; }
    }
   

    public interface IServiceInstanceProvider : System.IDisposable
    {
        WebService GetInstance();
        bool IsCrmLinked { get; }
    }
}
