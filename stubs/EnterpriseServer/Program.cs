// Stand-in for the Enterprise central server (not in the tree): hosts the log-in service at
// <address>/Authentication and the IP service at <address>/IPServices and
// <address>/<application>/IPServices, and each module's API and browse APIs at
// <address>/<application>/<service> (ModuleServices.cs), on this machine's loopback address.
//
//   mono Prilelia.EnterpriseServer.StandIn.exe [DATAFILE] [PORT] [DATABASEPORT]
//
// DATAFILE defaults to EnterpriseData.json beside the program (password changes are written back
// to it); the templates are the files under EnterpriseTemplates/<application>/ beside the program.
// PORT defaults to 8095, so the client's appSetting EnterpriseServiceUrl is
// http://127.0.0.1:8095/Enterprise. DATABASEPORT is the port of the companies' database server
// (scripts/ixlevo-db.sh's $IXLEVO_DB_PORT), default 3307.
using System;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Description;
using Prilelia.Excelerator.Enterprise.Common.Core;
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
            Server.DatabasePort = args.Length > 2 ? args[2] : "3307";
            Server.Data = EnterpriseData.Load(dataFile);
            Server.TemplateFolder = Path.Combine(folder, "EnterpriseTemplates");
            Server.BaseUrl = "http://127.0.0.1:" + port + "/Enterprise";

            // Every open host keeps a pool thread waiting for its next request: enough threads for
            // them all and the calls.
            ThreadPool.SetMinThreads(64, 64);
            var binding = new BasicHttpBinding { MaxReceivedMessageSize = int.MaxValue, MaxBufferSize = int.MaxValue };
            // One host per address: Mono's WCF answers only one endpoint address of a host.
            var hosts = new System.Collections.Generic.List<ServiceHost>
            {
                Open(new AuthenticationServices(), typeof(IAuthenticationServices), Server.BaseUrl + "/Authentication", binding)
            };
            hosts.Add(Open(new IPServices(), typeof(IIPServices), Server.BaseUrl + "/IPServices", binding));
            foreach (var app in Server.Data.Applications)
                hosts.Add(Open(new IPServices(), typeof(IIPServices), Server.BaseUrl + "/" + app.Name + "/IPServices", binding));
            foreach (var app in Server.Data.Applications.Where(a => a.Definitions != null))
            {
                var module = new ModuleService(app);
                Server.Modules[app.Name] = module;
                hosts.AddRange(module.Open(binding));
            }
            Console.WriteLine("Enterprise server stand-in at " + Server.BaseUrl + " (data " + dataFile + ")");
            var stop = new ManualResetEvent(false);
            Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
            stop.WaitOne();
            hosts.ForEach(h => h.Close());
            return 0;
        }

        private static ServiceHost Open(object service, Type contract, string address, System.ServiceModel.Channels.Binding binding)
        {
            var host = new ServiceHost(service, new Uri(address));
            host.Description.Behaviors.Find<ServiceDebugBehavior>().HttpHelpPageEnabled = false;
            SerializeAsTheClient(host.AddServiceEndpoint(contract, binding, ""));
            host.Open();
            return host;
        }

        /// <summary>
        /// The client's serializer (112's ChannelBase): references kept, and the contract's known
        /// types given to every operation, also those of an inherited interface.
        /// </summary>
        public static ServiceEndpoint SerializeAsTheClient(ServiceEndpoint endpoint)
        {
            foreach (var operation in endpoint.Contract.Operations)
                operation.Behaviors.Remove<DataContractSerializerOperationBehavior>();
            ChannelBase<object>.SetDataContractSerializerBehavior(endpoint.Contract);
            return endpoint;
        }
    }
}
