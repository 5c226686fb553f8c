/*
 * Builds the set of optional data groups that a trader download should include. Each group has a
 * string constant, and each Include method adds exactly that constant to the Groups collection
 * inherited from DownloadOptions. Callers choose groups by calling the matching methods before the
 * options are used.
 */
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    public abstract class TraderDownloadOptions : DownloadOptions
    {
        /// <summary>
        /// Group names are public constants, so other code can test for them in Groups without
        /// repeating the literals.
        /// </summary>
        public const string Contacts = "Contacts";
        public const string Memo = "Memo";
        /// <summary>
        /// The value is singular, AnalysisCode, unlike the constant's name; string comparisons must
        /// use the value.
        /// </summary>
        public const string AnalysisCodes = "AnalysisCode";
        public const string SpareData = "SpareData";
        public const string Extra = "Extra";
        public const string Address = "Address";
        public const string CreditInfo = "CreditInfo";
        public const string TradingAccount = "TradingAccount";
        public const string CountryCode = "CountryCode";
        public const string DefaultTaxCode = "DefaultTaxCode";
        public const string DefaultNominalCodeDetail = "DefaultNominalCodeDetail";
        /// <summary>
        /// The contact detail groups are separate from Contacts: IncludeContacts adds only Contacts
        /// and none of these.
        /// </summary>
        public const string ContactTelephone = "ContactTelephone";
        public const string ContactMobile = "ContactMobile";
        public const string ContactFax = "ContactFax";
        public const string ContactIsDefault = "ContactIsDefault";
        public const string ContactEmail = "ContactEmail";
        public const string ContactWebsite = "ContactWebsite";
        public const string ContactRoleInfo = "ContactRoleInfo";

        /// <summary>
        /// Protected on an abstract class, so options always come from a derived type.
        /// </summary>
        protected TraderDownloadOptions()
        { }

        /// <summary>
        /// Like every Include method here, this adds one name and returns nothing, so calls cannot
        /// be chained.
        /// </summary>
        public void IncludeContactEmail()
        {
            Groups.Add(ContactEmail);
        }

        public void IncludeContactWebsite()
        {
            Groups.Add(ContactWebsite);
        }

        public void IncludeContactTelephone()
        {
            Groups.Add(ContactTelephone);
        }

        public void IncludeContactMobile()
        {
            Groups.Add(ContactMobile);
        }

        public void IncludeContactFax()
        {
            Groups.Add(ContactFax);
        }

        public void IncludeContactIsDefault()
        {
            Groups.Add(ContactIsDefault);
        }

        public void IncludeContactRoleInfo()
        {
            Groups.Add(ContactRoleInfo);
        }

        public void IncludeDefaultNominalCodeDetail()
        {
            Groups.Add(DefaultNominalCodeDetail);
        }

        public void IncludeCountryCode()
        {
            Groups.Add(CountryCode);
        }

        public void IncludeDefaultTaxCode()
        {
            Groups.Add(DefaultTaxCode);
        }

        public void IncludeTradingAccount()
        {
            Groups.Add(TradingAccount);
        }

        public void IncludeCreditInfo()
        {
            Groups.Add(CreditInfo);
        }

        public void IncludeAddress()
        {
            Groups.Add(Address);
        }

        public void IncludeContacts()
        {
            Groups.Add(Contacts);
        }

        public void IncludeMemo()
        {
            Groups.Add(Memo);
        }

        public void IncludeAnalysisCodes()
        {
            Groups.Add(AnalysisCodes);
        }

        public void IncludeSpareData()
        {
            Groups.Add(SpareData);
        }
    }
}
