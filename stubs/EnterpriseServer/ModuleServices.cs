// Stand-in for the Enterprise central server: the module services. Each application of the data
// file that names its server definitions is served at <address>/<application>/<ServiceName>
// behind its WCF contract by the project's own IxleVo API object, made from the server part's
// Spring definitions, into which the program's licence check is registered as "LicenceCheck" (so
// every validate and save checks the licence as the in-process add-in does); each further service
// the application names (its browse APIs) is served the same way. Before each call the
// caller's session, application and company are checked and the database provider is pointed at
// the company's database. The module's metadata (GetCombinedMetadata) comes from the metadata
// source the data file names.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.ServiceModel;
using System.ServiceModel.Channels;
using System.ServiceModel.Description;
using System.ServiceModel.Dispatcher;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.IxleVo.Common.SageConfiguration;
using Spring.Context.Support;

namespace Prilelia.EnterpriseServer.StandIn
{
    public class ModuleService : IEndpointBehavior
    {
        private static bool _parserRegistered;

        public ApplicationRow Application { get; }
        public XmlApplicationContext Context { get; }

        public ModuleService(ApplicationRow application)
        {
            Application = application;
            if (!_parserRegistered)
            {
                Spring.Objects.Factory.Xml.NamespaceParserRegistry.RegisterParser(typeof(Prilelia.API.Framework.Validation.PrileliaValidationParser));
                _parserRegistered = true;
            }
            Context = new XmlApplicationContext(false, null, application.Definitions);
            Context.ObjectFactory.RegisterSingleton("LicenceCheck", new Prilelia.Licence.Online.StandardLicenceCheck());
            Context.Refresh();
            var provider = (SageDBProvider)Context.GetObject("SageDBProvider");
            provider.TargetDbProvider = Spring.Data.Common.DbProviderFactory.GetDbProvider("System.Data.SqlClient");
        }

        /// <summary>The module's API and its further services, a host each.</summary>
        public List<ServiceHost> Open(Binding binding) =>
            new[] { (ServiceRow)Application }.Concat(Application.Services).Select(service => Open(service, binding)).ToList();

        private ServiceHost Open(ServiceRow service, Binding binding)
        {
            var api = Context.GetObject(service.ApiObject);
            var host = new ServiceHost(api, new Uri(Server.BaseUrl + "/" + Application.Name + "/" + service.ServiceName));
            var behavior = host.Description.Behaviors.Find<ServiceBehaviorAttribute>();
            behavior.InstanceContextMode = InstanceContextMode.Single;
            behavior.ConcurrencyMode = ConcurrencyMode.Multiple;
            host.Description.Behaviors.Find<ServiceDebugBehavior>().HttpHelpPageEnabled = false;
            var contract = Spring.Core.TypeResolution.TypeResolutionUtils.ResolveType(service.Contract);
            Program.SerializeAsTheClient(host.AddServiceEndpoint(contract, binding, "")).Behaviors.Add(this);
            host.Open();
            return host;
        }

        /// <summary>The module's metadata for the caller's company.</summary>
        public MetaDataDefinition GetMetaData()
        {
            lock (Server.Lock)
            {
                Enter(false);
                var name = Application.MetaDataSource;
                var source = (IMetaDataSource)(name.Contains(",")
                    ? Activator.CreateInstance(Spring.Core.TypeResolution.TypeResolutionUtils.ResolveType(name))
                    : Context.GetObject(name));
                return source.GetMetaData();
            }
        }

        /// <summary>Every operation of the module's endpoint runs through Call.</summary>
        public void ApplyDispatchBehavior(ServiceEndpoint endpoint, EndpointDispatcher endpointDispatcher)
        {
            foreach (var operation in endpointDispatcher.DispatchRuntime.Operations)
                operation.Invoker = new CheckedInvoker(this, operation.Name, operation.Invoker);
        }

        public void AddBindingParameters(ServiceEndpoint endpoint, BindingParameterCollection bindingParameters) { }
        public void ApplyClientBehavior(ServiceEndpoint endpoint, ClientRuntime clientRuntime) { }
        public void Validate(ServiceEndpoint endpoint) { }

        private object Call(string operation, Func<object> invoke)
        {
            lock (Server.Lock)
            {
                Enter();
                Console.WriteLine(Application.Name + "." + operation + " for " + Server.IncomingHeader().CurrentCompany);
                try
                {
                    return invoke();
                }
                catch (Exception ex) when (!(ex is FaultException))
                {
                    var inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                    Console.WriteLine(Application.Name + "." + operation + " failed: " + inner.Message);
                    throw Server.Fault(inner.Message);
                }
            }
        }

        private class CheckedInvoker : IOperationInvoker
        {
            private readonly ModuleService _module;
            private readonly string _name;
            private readonly IOperationInvoker _inner;

            public CheckedInvoker(ModuleService module, string name, IOperationInvoker inner)
            {
                _module = module;
                _name = name;
                _inner = inner;
            }

            public bool IsSynchronous => true;
            public object[] AllocateInputs() => _inner.AllocateInputs();

            public object Invoke(object instance, object[] inputs, out object[] outputs)
            {
                object[] results = null;
                var value = _module.Call(_name, () => _inner.Invoke(instance, inputs, out results));
                outputs = results;
                return value;
            }

            public IAsyncResult InvokeBegin(object instance, object[] inputs, AsyncCallback callback, object state) => throw new NotSupportedException();
            public object InvokeEnd(object instance, out object[] outputs, IAsyncResult result) => throw new NotSupportedException();
        }

        /// <summary>
        /// The caller must be logged in, may use this application and the company it names; the
        /// database provider is then pointed at that company's database. The metadata is asked for
        /// through the IP service, which names no company (the client sets the company only on the
        /// module's API calls): without one, the database is left as it is.
        /// </summary>
        private void Enter(bool companyRequired = true)
        {
            var user = Server.CurrentUser();
            if (!Server.ApplicationsOf(user).Any(a => a.Name == Application.Name))
                throw Server.Fault("The application " + Application.Name + " is not authorised for " + user.UserId + ".");
            var company = Server.IncomingHeader().CurrentCompany;
            if (!companyRequired && string.IsNullOrEmpty(company)) return;
            var row = Server.Data.Companies.FirstOrDefault(c => c.Company == company);
            if (row == null || !Server.Data.Role(user.RoleId).Companies.Contains(company))
                throw Server.Fault("The company " + company + " is not authorised for " + user.UserId + ".");
            var provider = (SageDBProvider)Context.GetObject("SageDBProvider");
            provider.ConnectionString = "Server=" + row.Server + ";Port=" + Server.DatabasePort + ";Database=" + row.DbName + ";" + Server.Data.DatabaseLogin;
        }
    }
}
