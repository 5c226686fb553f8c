// Stand-in for the online licence service: runs the refusing HTTPS listener of
// LicenceServiceStandIn on this machine until the process is stopped (Ctrl+C or kill).
// Usage: Prilelia.LicenceService.StandIn.exe [port]
using System;
using System.Threading;

namespace Prilelia.LicenceService.StandIn
{
    internal static class Program
    {
        private static void Main(string[] args)
        {
            var port = args.Length > 0 ? int.Parse(args[0]) : 0;
            using (var service = new LicenceServiceStandIn(port) { Log = Console.Out })
            {
                Console.WriteLine("LicenceServiceUrl " + service.ServiceUrl);
                Console.WriteLine("AuthUrl " + service.SignInUrl);
                Thread.Sleep(Timeout.Infinite);
            }
        }
    }
}
