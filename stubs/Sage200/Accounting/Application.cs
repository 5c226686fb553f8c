// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.Application - the session:
// connect as the user the setting Sage200.User (or SAGE200_USER) names, the companies the
// stand-in's data file holds, the active company, allowable warnings, module switches and the
// reporting service.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Security.Principal;
using System.Threading;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SystemManager;
using Sage.Common.Collections.Generic;
using Sage.ObjectStore;

namespace Sage.Accounting
{
    public partial class Application
    {
        private static UserData _user;

        public Application()
        {
        }

        public static int VersionMajor => 2021;
        public static int VersionBuild => 1;
        public static int Versionbuild => VersionBuild;

        public static bool IsConnected => _user != null;

        /// <summary>Logs on as the configured user (the first user of the demo company when
        /// none is configured).</summary>
        public void Connect()
        {
            var name = DataStore.Setting("Sage200.User", "SAGE200_USER");
            var user = DataStore.Companies.SelectMany(c => c.Users)
                .FirstOrDefault(u => name == null || string.Equals(u.Name, name, StringComparison.OrdinalIgnoreCase));
            if (user == null) throw new Ex10652Exception("User " + name + " is not known to Sage 200.");
            _user = user;
            Thread.CurrentPrincipal = new GenericPrincipal(new GenericIdentity(user.Name, "Sage200"), new string[0]);
            var company = DataStore.Companies.FirstOrDefault(c => c.Users.Any(u => string.Equals(u.Name, user.Name, StringComparison.OrdinalIgnoreCase)));
            if (company != null) DataStore.Active = company;
        }

        public void Disconnect()
        {
            _user = null;
        }

        public static string ClientPath => AppDomain.CurrentDomain.BaseDirectory;
        public static string ActiveUserName => _user?.Name;
        public static int ActiveUserNumber => _user?.Number ?? 0;
        internal static UserData ActiveUser => _user;

        /// <summary>The companies of the data file.</summary>
        public Companies Companies => CompaniesFactory.Factory.CreateNew();

        public Company ActiveCompany
        {
            get => StaticActiveCompany;
            set
            {
                var data = DataStore.Companies.FirstOrDefault(c => c.Name == value?.Name) ?? throw new ArgumentException("Unknown company");
                if (_user != null && !data.Users.Any(u => string.Equals(u.Name, _user.Name, StringComparison.OrdinalIgnoreCase)))
                    throw new Ex10652Exception("User " + _user.Name + " has no access to " + data.Name + ".");
                DataStore.Active = data;
            }
        }

        public static Company StaticActiveCompany => new Company(DataStore.Active);

        public static AllowableWarnings AllowableWarnings { get; } = new AllowableWarnings();

        public static Reporting.ReportingService ReportingService { get; } = new Reporting.ReportingService();

        /// <summary>Whether the active company has the module switched on.</summary>
        public static bool IsModuleEnabled(LedgerNumberEnum module) => DataStore.Active.Modules.Contains((int)module);

        /// <summary>Takes the edit lock on an object for the session.</summary>
        public static Sage.Accounting.Common.ActiveLock Lock(object target) => new Sage.Accounting.Common.ActiveLock(target);
    }

    public partial class Company
    {
        internal Company(CompanyData data) { Name = data.Name; Number = data.Number; }
        public string Name { get; }
        public int Number { get; }
        public string Password { get; set; }
        public override string ToString() => Name;
    }

    /// <summary>The warnings (exception types) the caller has agreed to for an object: the
    /// stand-in raises such a warning only when it is not allowed.</summary>
    public partial class AllowableWarnings
    {
        private readonly ConditionalWeakTable<object, HashSet<Type>> _allowed = new ConditionalWeakTable<object, HashSet<Type>>();

        public void Add(object target, Type warning) => _allowed.GetOrCreateValue(target).Add(warning);
        public void Delete(object target, Type warning) { if (_allowed.TryGetValue(target, out var s)) s.Remove(warning); }
        public void DeleteAll(object target) => _allowed.Remove(target);
        public bool IsAllowed(object target, Type warning) => target != null && _allowed.TryGetValue(target, out var s) && s.Any(t => t.IsAssignableFrom(warning));

        /// <summary>Throws the warning unless it is allowed for the object.</summary>
        internal void Raise(object target, SageAccountingException warning)
        {
            if (!IsAllowed(target, warning.GetType())) throw warning;
        }
    }

    public enum LedgerNumberEnum
    {
        UnknownLedger = 0, SalesLedger = 1, PurchaseLedger = 2, NominalLedger = 3, CashBook = 4, Stock = 5, SOP = 6, POP = 7,
        Invoicing = 8, PriceBook = 9, ProjectCosting = 10, ProjectLedger = 10, BillOfMaterials = 11, BillsOfMaterials = 11, Manufacturing = 12,
        OpportunityLedger = 13,
    }
}

namespace Sage.Accounting.SystemManager
{
    /// <summary>The companies of the stand-in's data file.</summary>
    public partial class Companies : BindingArrayList<object>
    {
    }

    public partial class CompaniesFactory
    {
        public static CompaniesFactory Factory { get; } = new CompaniesFactory();

        public Companies CreateNew()
        {
            var list = new Companies();
            foreach (var c in DataStore.Companies) list.Add(new Company(c));
            return list;
        }
    }
}

namespace Sage.Common.Collections.Generic
{
    public partial class BindingArrayList<T> : List<T>
    {
    }

    /// <summary>A list whose items can also be reached by name.</summary>
    public partial class ArrayHashtable<T> : IEnumerable<T>
    {
        private readonly List<T> _list = new List<T>();
        private readonly Dictionary<string, T> _byName = new Dictionary<string, T>(StringComparer.OrdinalIgnoreCase);

        public void Add(string name, T item)
        {
            _list.Add(item);
            AddKey(name, item);
        }

        internal void AddKey(string name, T item)
        {
            if (name != null && !_byName.ContainsKey(name)) _byName[name] = item;
        }

        public T this[string name] => name != null && _byName.TryGetValue(name, out var f) ? f : default(T);
        public T this[int index] => _list[index];
        public int Count => _list.Count;
        public bool Contains(string name) => name != null && _byName.ContainsKey(name);
        public IEnumerator<T> GetEnumerator() => _list.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => _list.GetEnumerator();
    }
}
