// Stand-in for the Sage 200 SDK (not the real SDK): namespaces the project's C# files import
// that hold nothing the project uses (each needs a type to exist), and the types that using
// aliases name and nothing else uses.

namespace DataObjects.NominalLedger { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Analysis { internal static class NamespaceMarker { } }
namespace Sage.Accounting.BankStatement { internal static class NamespaceMarker { } }
namespace Sage.Accounting.BusinessObjects { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Commercials { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Commercials.Enums { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Common.Exceptions { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Common.Extensions { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Common.Factories { internal static class NamespaceMarker { } }
namespace Sage.Accounting.CommonResources { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Currency { internal static class NamespaceMarker { } }
namespace Sage.Accounting.CustomerSupplier { internal static class NamespaceMarker { } }
namespace Sage.Accounting.DataAccess { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Debtor { internal static class NamespaceMarker { } }
namespace Sage.Accounting.EOM { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Exceptions.Commercials { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Exceptions.Financials { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Exceptions.ProjectCosting { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Financials { internal static class NamespaceMarker { } }
namespace Sage.Accounting.GoodsMovement { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Helper { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Interop { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Ledgering { internal static class NamespaceMarker { } }
namespace Sage.Accounting.MSV2 { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Nominal { internal static class NamespaceMarker { } }
namespace Sage.Accounting.NominalLedger.Validation { internal static class NamespaceMarker { } }
namespace Sage.Accounting.PersistentObjects { internal static class NamespaceMarker { } }
namespace Sage.Accounting.PersistentObjects.Exceptions { internal static class NamespaceMarker { } }
namespace Sage.Accounting.PriceBook.Factories { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Products { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Remittances { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Reports { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Sales { internal static class NamespaceMarker { } }
namespace Sage.Accounting.SalesLedger.Views { internal static class NamespaceMarker { } }
namespace Sage.Accounting.SalesLedger.Visitors { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Tasks { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Tax { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Taxes { internal static class NamespaceMarker { } }
namespace Sage.Accounting.TransactionLedgers { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Visitors { internal static class NamespaceMarker { } }
namespace Sage.Accounting.Workflow { internal static class NamespaceMarker { } }
namespace Sage.Common.CommonResources { internal static class NamespaceMarker { } }
namespace Sage.Common.Data.SqlClient { internal static class NamespaceMarker { } }
namespace Sage.Common.DataMember { internal static class NamespaceMarker { } }
namespace Sage.Common.Enumerations { internal static class NamespaceMarker { } }
namespace Sage.Common.Enums { internal static class NamespaceMarker { } }
namespace Sage.Common.Instrumentation { internal static class NamespaceMarker { } }
namespace Sage.Common.Logging { internal static class NamespaceMarker { } }
namespace Sage.Common.Mapping { internal static class NamespaceMarker { } }
namespace Sage.Common.Result { internal static class NamespaceMarker { } }
namespace Sage.Common.Serialisation { internal static class NamespaceMarker { } }
namespace Sage.Common.Specifications { internal static class NamespaceMarker { } }
namespace Sage.Common.Specifications.Attributes { internal static class NamespaceMarker { } }
namespace Sage.Common.Syndication { internal static class NamespaceMarker { } }
namespace Sage.Common.Syntax.Browse.BrowseEngine { internal static class NamespaceMarker { } }
namespace Sage.Common.Syscon { internal static class NamespaceMarker { } }
namespace Sage.Common.Validation { internal static class NamespaceMarker { } }
namespace Sage.MMS.View.Data.NominalLedger { internal static class NamespaceMarker { } }
namespace Sage.MMS.View.Data.SystemManager { internal static class NamespaceMarker { } }
namespace Sage.MMS.XtraReports.BusinessViews { internal static class NamespaceMarker { } }
namespace Sage.Manufacturing.BusinessObjects { internal static class NamespaceMarker { } }
namespace Sage.Manufacturing.BusinessObjects.SystemManager { internal static class NamespaceMarker { } }
namespace Sage.Manufacturing.BusinessObjects.SystemManager.Factories { internal static class NamespaceMarker { } }
namespace Sage.ObjectStore.Criteria.Evaluators { internal static class NamespaceMarker { } }
namespace Sage.ObjectStore.Data { internal static class NamespaceMarker { } }
namespace Sage.ObjectStore.DataAccess { internal static class NamespaceMarker { } }
namespace Sage.ObjectStore.Events { internal static class NamespaceMarker { } }
namespace Sage.ObjectStore.SSI { internal static class NamespaceMarker { } }
namespace Sage.Utils { internal static class NamespaceMarker { } }
namespace Sage.Utils.ErrorHandling { internal static class NamespaceMarker { } }
namespace Sage.Utils.Helpers { internal static class NamespaceMarker { } }
namespace Sage.Utils.MachineInfo { internal static class NamespaceMarker { } }
namespace Sage.Accounting.ProjectCosting.Enums { internal static class NamespaceMarker { } }

namespace Sage.Accounting.Document { public enum DocumentTypeEnum { } }
namespace Sage.Accounting.Common { public partial class DbKeyIndex { } }
namespace Sage.Accounting.SystemManager
{
    public partial class BatchItem { }
    public partial class BatchItemLine { }
    public partial class CompanyDetails { }
    public partial class ManagersFactory { }
}
namespace Sage.Accounting.ProjectCosting { public partial class ManagersFactory { } }
namespace Sage.Accounting.SalesLedger { public partial class ManagersFactory { } }
