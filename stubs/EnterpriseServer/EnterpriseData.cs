// Stand-in for the Enterprise central server: its data file (users, roles, companies, the
// applications a role may use, range permissions and option settings), read from and written back
// to a JSON file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace Prilelia.EnterpriseServer.StandIn
{
    public class EnterpriseData
    {
        public List<UserRow> Users { get; set; } = new List<UserRow>();
        public List<RoleRow> Roles { get; set; } = new List<RoleRow>();
        public List<CompanyRow> Companies { get; set; } = new List<CompanyRow>();
        public List<ApplicationRow> Applications { get; set; } = new List<ApplicationRow>();
        /// <summary>What a company's connection adds to its server, port and database: user, password.</summary>
        public string DatabaseLogin { get; set; }

        [JsonIgnore] public string FileName { get; private set; }

        public static EnterpriseData Load(string fileName)
        {
            var data = JsonConvert.DeserializeObject<EnterpriseData>(File.ReadAllText(fileName));
            data.FileName = fileName;
            return data;
        }

        public void Save()
        {
            File.WriteAllText(FileName, JsonConvert.SerializeObject(this, Formatting.Indented,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore }));
        }

        public UserRow User(string userId) =>
            Users.FirstOrDefault(u => string.Equals(u.UserId, userId, StringComparison.OrdinalIgnoreCase));

        public RoleRow Role(string roleId) => Roles.FirstOrDefault(r => r.RoleId == roleId) ?? new RoleRow();
    }

    public class UserRow
    {
        public string UserId { get; set; }
        public string FullName { get; set; }
        public string Password { get; set; }
        public string RoleId { get; set; }
    }

    public class RoleRow
    {
        public string RoleId { get; set; }
        public List<string> Companies { get; set; } = new List<string>();
        public List<string> Applications { get; set; } = new List<string>();
        public List<RangeRow> Ranges { get; set; } = new List<RangeRow>();
    }

    public class RangeRow
    {
        public string RangeName { get; set; }
        public string Description { get; set; }
        public string Heading { get; set; }
        public short DataLength { get; set; }
        public bool IsMandatory { get; set; }
        public bool IsReadonly { get; set; }
    }

    public class CompanyRow
    {
        public string Company { get; set; }
        public string Description { get; set; }
        public string Server { get; set; }
        public string DbName { get; set; }
    }

    public class ApplicationRow : ServiceRow
    {
        public string Name { get; set; }
        public bool UseServerTemplate { get; set; }
        // The module's server: its Spring definitions (assembly:// address), its API (the row's
        // own service), the further services of the definitions (its browse APIs), and its
        // metadata source (an object of the definitions, or a type name).
        public string Definitions { get; set; }
        public List<ServiceRow> Services { get; set; } = new List<ServiceRow>();
        public string MetaDataSource { get; set; }
        public List<OptionRow> Options { get; set; } = new List<OptionRow>();
    }

    /// <summary>An API object of the definitions and the WCF contract it is served behind at <application>/<ServiceName>.</summary>
    public class ServiceRow
    {
        public string ApiObject { get; set; }
        public string Contract { get; set; }
        public string ServiceName { get; set; }
    }

    public class OptionRow
    {
        public string Key { get; set; }
        public string Description { get; set; }
        public string Value { get; set; }
    }
}
