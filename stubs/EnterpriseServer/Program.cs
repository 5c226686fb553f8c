// Stand-in for the Enterprise central server (not in the tree): hosts the log-in service at
// <address>/Authentication and the IP service at <address>/IPServices and
// <address>/<application>/IPServices, on this machine's loopback address.
//
//   mono Prilelia.EnterpriseServer.StandIn.exe [DATAFILE] [PORT]
//
// DATAFILE defaults to EnterpriseData.json beside the program (password changes are written back
// to it); the templates are the files under EnterpriseTemplates/<application>/ beside the program.
// PORT defaults to 8095, so the client's appSetting EnterpriseServiceUrl is
// http://127.0.0.1:8095/Enterprise.
using System;
using System.IO;
using System.ServiceModel;
using System.Threading;
using Prilelia.Enterprise.Types;

namespace Prilelia.EnterpriseServer.StandIn
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            var folder = AppDomain.CurrentDomain.BaseDirectory;
            var dataFile = args.Length > 0 ? args[0] : Path.Combine(folder, "EnterpriseData.json");
            var port = args.Length > 1 ? int.Parse(args[1]) : 8095;
            Server.Data = EnterpriseData.Load(dataFile);
            Server.TemplateFolder = Path.Combine(folder, "EnterpriseTemplates");
            Server.BaseUrl = "http://127.0.0.1:" + port + "/Enterprise";

            var binding = new BasicHttpBinding { MaxReceivedMessageSize = int.MaxValue, MaxBufferSize = int.MaxValue };
            var auth = new ServiceHost(new AuthenticationServices(), new Uri(Server.BaseUrl + "/Authentication"));
            auth.AddServiceEndpoint(typeof(IAuthenticationServices), binding, "");
            var ip = new ServiceHost(new IPServices(), new Uri(Server.BaseUrl + "/"));
            ip.AddServiceEndpoint(typeof(IIPServices), binding, "IPServices");
            foreach (var app in Server.Data.Applications)
                ip.AddServiceEndpoint(typeof(IIPServices), binding, app.Name + "/IPServices");
            auth.Open();
            ip.Open();
            Console.WriteLine("Enterprise server stand-in at " + Server.BaseUrl + " (data " + dataFile + ")");
            var stop = new ManualResetEvent(false);
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
            stop.WaitOne();
            auth.Close();
            ip.Close();
            return 0;
        }
    }
}
