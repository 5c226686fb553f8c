// Stand-in for the Enterprise central server: the log-in service and the IP service the client
// calls. Every call but Login needs the token that Login handed out in the PrileliaToken header.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Channels;
using Prilelia.API.Types.MetaData;
using Prilelia.Enterprise.Types;
using Prilelia.Enterprise.Types.Core;
using Prilelia.Excelerator.Authentication;
using Prilelia.IP.Types;

namespace Prilelia.EnterpriseServer.StandIn
{
    /// <summary>The server's state: its data, its address, the open sessions (token to user).</summary>
    public static class Server
    {
        public const string HeaderName = "PrileliaToken";
        public const string HeaderNamespace = "http://www.vendor.example";
        // The key the client's log-in encrypts the credentials with (133 EnterpriseLogin).
        public const string AesKey = "YOUR_AES_KEY";

        public static EnterpriseData Data;
        public static string BaseUrl;
        /// <summary>The port of the companies' database server, as the start hands it on.</summary>
        public static string DatabasePort;
        public static string TemplateFolder;
        public static readonly ConcurrentDictionary<string, string> Sessions = new ConcurrentDictionary<string, string>();
        public static readonly object Lock = new object();
        public static readonly ConcurrentDictionary<string, ModuleService> Modules = new ConcurrentDictionary<string, ModuleService>();

        public static FaultException<ServiceFault> Fault(string message) =>
            new FaultException<ServiceFault>(new ServiceFault { Message = message }, message);

        public static WCFSoapHeader IncomingHeader()
        {
            var headers = OperationContext.Current.IncomingMessageHeaders;
            var index = headers.FindHeader(HeaderName, HeaderNamespace);
            return index < 0 ? null : headers.GetHeader<WCFSoapHeader>(index);
        }

        /// <summary>The user of the session the request's token names; a fault without one.</summary>
        public static UserRow CurrentUser()
        {
            var header = IncomingHeader();
            if (header?.Token == null || !Sessions.TryGetValue(header.Token, out var userId))
                throw Fault("Not logged in: the session is unknown or has ended.");
            return Data.User(userId) ?? throw Fault("The user no longer exists.");
        }

        public static string Decrypt(string text)
        {
            try { return new clsAES { Key = AesKey }.StringDecrypt(text); }
            catch (Exception) { return null; }
        }

        public static IEnumerable<ApplicationRow> ApplicationsOf(UserRow user)
        {
            var allowed = Data.Role(user.RoleId).Applications;
            return Data.Applications.Where(a => allowed.Contains(a.Name));
        }

        public static ApplicationDetail Detail(ApplicationRow app)
        {
            var folder = Path.Combine(TemplateFolder, app.Name);
            var templates = Directory.Exists(folder)
                ? Directory.GetFiles(folder).Select(f => new TemplateDTO { FileName = Path.GetFileName(f) }).OrderBy(t => t.FileName).ToList()
                : new List<TemplateDTO>();
            return new ApplicationDetail
            {
                Name = app.Name,
                ServiceDetails = new ServiceDetails { Endpoint = BaseUrl + "/" + app.Name },
                ApplicationTemplate = new ApplicationTemplate { UseServerTemplate = app.UseServerTemplate, Templates = templates }
            };
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class AuthenticationServices : IAuthenticationServices
    {
        public List<ApplicationDetail> Login()
        {
            var header = Server.IncomingHeader();
            var userId = header == null ? null : Server.Decrypt(header.UserName);
            var password = header == null ? null : Server.Decrypt(header.Password);
            var user = userId == null ? null : Server.Data.User(userId);
            if (user == null || password == null || user.Password != password)
            {
                Console.WriteLine("login refused: " + (userId ?? "(no user)"));
                throw Server.Fault("The user name or password is not correct.");
            }
            var token = Guid.NewGuid().ToString("N");
            Server.Sessions[token] = user.UserId;
            var reply = new WCFSoapHeader { UserName = header.UserName, Password = header.Password, Token = token, CurrentCompany = string.Empty };
            OperationContext.Current.OutgoingMessageHeaders.Add(MessageHeader.CreateHeader(Server.HeaderName, Server.HeaderNamespace, reply));
            Console.WriteLine("login: " + user.UserId);
            return Server.ApplicationsOf(user).Select(Server.Detail).ToList();
        }

        public void Logout()
        {
            var user = Server.CurrentUser();
            Server.Sessions.TryRemove(Server.IncomingHeader().Token, out _);
            Console.WriteLine("logout: " + user.UserId);
        }

        public bool ChangePassword(string oldPassword, string newPassword)
        {
            var user = Server.CurrentUser();
            var oldText = Server.Decrypt(oldPassword);
            var newText = Server.Decrypt(newPassword);
            if (oldText == null || oldText != user.Password)
                throw Server.Fault("The old password is not correct.");
            if (string.IsNullOrEmpty(newText))
                throw Server.Fault("The new password is empty.");
            lock (Server.Lock)
            {
                user.Password = newText;
                Server.Data.Save();
            }
            Console.WriteLine("password changed: " + user.UserId);
            return true;
        }

        public List<ApplicationDetail> GetOptionSettings(List<ApplicationDetail> applicationDetails)
        {
            var user = Server.CurrentUser();
            var apps = Server.ApplicationsOf(user).ToList();
            return (applicationDetails ?? new List<ApplicationDetail>()).Select(detail =>
            {
                var app = apps.FirstOrDefault(a => a.Name == detail.Name);
                var result = new ApplicationDetail { Name = detail.Name };
                if (app != null && app.Options.Count > 0)
                {
                    result.ApplicationOptions = new ApplicationOptions();
                    foreach (var option in app.Options)
                    {
                        var local = detail.ApplicationOptions?.FirstOrDefault(o => o.Key == option.Key);
                        result.ApplicationOptions.Add(new ApplicationOption
                        {
                            Key = option.Key,
                            Description = option.Description ?? local?.Description,
                            Value = option.Value
                        });
                    }
                }
                return result;
            }).ToList();
        }

        public byte[] GetTemplate(string applicationName, string fileName)
        {
            var user = Server.CurrentUser();
            if (!Server.ApplicationsOf(user).Any(a => a.Name == applicationName))
                throw Server.Fault("The application " + applicationName + " is not authorised for " + user.UserId + ".");
            var path = Path.Combine(Server.TemplateFolder, applicationName, Path.GetFileName(fileName ?? string.Empty));
            if (!File.Exists(path))
                throw Server.Fault("There is no template " + fileName + " for " + applicationName + ".");
            Console.WriteLine("template: " + applicationName + "/" + fileName);
            return File.ReadAllBytes(path);
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class IPServices : IIPServices
    {
        public List<PrileliaCompanyInterface> GetAllowedCompanyList()
        {
            var user = Server.CurrentUser();
            var allowed = Server.Data.Role(user.RoleId).Companies;
            return Server.Data.Companies.Where(c => allowed.Contains(c.Company)).Select(c => new PrileliaCompanyInterface
            {
                Company = c.Company,
                Description = c.Description,
                Server = c.Server,
                DBName = c.DbName
            }).ToList();
        }

        /// <summary>
        /// The metadata of the caller's application (its module's metadata source) with the range
        /// permissions of the user's role.
        /// </summary>
        public CombinedIPAndAPIMetadata GetCombinedMetadata()
        {
            var user = Server.CurrentUser();
            var application = Server.IncomingHeader().ApplicationName ?? string.Empty;
            if (!Server.Modules.TryGetValue(application, out var module))
                throw Server.Fault("The application " + application + " is not served.");
            var metaData = module.GetMetaData();
            var ranges = new RangePermissionsList();
            foreach (var r in Server.Data.Role(user.RoleId).Ranges)
                ranges.Add(new BusinessRanges(r.RangeName)
                {
                    Description = r.Description,
                    Heading = r.Heading,
                    DataLength = r.DataLength,
                    IsMandatory = r.IsMandatory,
                    IsReadonly = r.IsReadonly
                });
            return new CombinedIPAndAPIMetadata { MetaDataDefinition = metaData, RangePermissionsList = ranges };
        }
    }
}
