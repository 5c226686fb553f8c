// Stand-in for the CRM web service: runs CrmServiceStandIn on this machine until the process is
// stopped (Ctrl+C or kill). Put the printed address in the CRM settings (CRM Settings button).
// Usage: Prilelia.CrmService.StandIn.exe [data file] [port]
using System;
using System.IO;
using System.Threading;

namespace Prilelia.CrmService.StandIn
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            var dataFile = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmData.json");
            var port = args.Length > 1 ? int.Parse(args[1]) : 8093;
            using (var service = new CrmServiceStandIn(dataFile, port) { Log = Console.Out })
            {
                Console.WriteLine("CRMServiceUrl " + service.ServiceUrl);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
