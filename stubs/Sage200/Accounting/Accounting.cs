// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting - enumerations shared by the
// ledgers, and the stand-in's access to a company's one-row settings tables.
using System;
using System.Linq;
using Sage.ObjectStore;

namespace Sage.Accounting
{
    public enum BankEntryTypeEnum { Receipt = 0, Payment = 1 }
    public enum EnumHeadOfficeStatus { IndependentHead = 0, IndependentBranch = 1, HeadOfficeWithSameACsAsBranches = 2, Branch = 3, Satellite = 4 }
    public enum EnumTradingAccountType { Normal = 0, Cash = 1 }
    public enum TaxTypeEnum { NoTax = 0, Tax = 1, Goods = 2 }
    public enum TraderPaymentDueFromEnum { InvoiceDate = 0, EndOfMonth = 1 }
    public enum EnumAccountMemoType { amt_None = 0, Comment = 1 }
    public enum AuthorisationTypeEnum { AutoAuthorised = 0, UserAuthorised = 1, NeedsAuthorising = 2 }
    /// <summary>Whether the company's base country is Ireland (for Intrastat).</summary>
    public static partial class IntrastatHelper
    {
        public static bool IsBaseIrishCountryCode => string.Equals(Convert.ToString(typeof(SystemManager.SystemSetting).GetProperty("BaseCountryCode")?.GetValue(SystemManager.SystemSettingFactory.Factory.Fetch())), "IE", StringComparison.OrdinalIgnoreCase);
    }

    public enum ControlNominalCodeTypeEnum { SalesLedger = 0, PurchaseLedger = 1 }
    public enum ProgressStatusEnum { Running = 0, Finished = 1, Cancelled = 2, Error = 3 }
    public enum AllocationStatusEnum { NotAllocated = 0, PartAllocated = 1, FullyAllocated = 2 }

    public enum TradingAccountEntryTypeEnum
    {
        // One name a value, as the code lists the members by value.
        None = 0, Invoice = 1, CreditNote = 2, Payment = 3,
        JournalDebit = 4, Notification = 5, FinanceCharge = 6, Adjustment = 7, AccountEntryTran = 8, JournalCredit = 9, PostedSettlement = 10,
        EntryTypeCashReceived = 11,
    }
}

namespace Sage.ObjectStore
{
    /// <summary>A company's settings objects: each is the one row of its table.</summary>
    internal static class Settings
    {
        public static T Single<T>() where T : PersistentObject, new()
        {
            var c = new PersistentObjectCollection<T>();
            var s = c.FirstOrDefault();
            if (s != null) return s;
            s = new T();
            s.Update();
            return s;
        }
    }
}
