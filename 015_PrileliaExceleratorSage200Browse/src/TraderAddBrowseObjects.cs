/*
 * Gives each trader range in the layout a deferred browse factory. AddBrowseObjects first sets
 * BrowseObjectFunc on fixed ranges through the base class's ItemExists and FindItem checks. It
 * then scans every field by name for the numbered analysis code and contact ranges. The lambdas
 * run only when a browse is requested, so the params' browses, YesNoBrowse, DateBrowse and
 * CreateBrowseAccount are read at that time. CreateBrowseAccount must therefore be set before the
 * account, name or short name browse is opened.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses
{
    /// <summary>
    /// Attaches the lookups shared by customers and suppliers to the trader ranges; the account,
    /// name and short name open the module's own account browse (CreateBrowseAccount). A range
    /// that is not in the layout is left alone.
    /// </summary>
    public abstract class TraderAddBrowseObjects<T> : S200AddBrowseObjectsBase where T : TraderDTO
    {
        /// <summary>
        /// Kept so that the attached lambdas can read the module's browses from it when a browse is
        /// opened.
        /// </summary>
        private readonly ITraderAddBrowseObjectsParams<T> _objectsParams;

        protected TraderAddBrowseObjects(ITraderAddBrowseObjectsParams<T> objectsParams) : base(objectsParams)
        {
            _objectsParams = objectsParams;
        }

        /// <summary>
        /// Creates the account browse of the module (set when the bindings activate this class).
        /// </summary>
        public Func<IBrowse> CreateBrowseAccount { get; set; }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The local is captured by every lambda below, so each lambda reads the params' browse
            // at call time rather than now.
            var p = _objectsParams;
            // The delegate is invoked each time the browse is requested, so these three ranges
            // share whatever CreateBrowseAccount returns at that moment.
            Attach(x => x.AccountReference, exMetaDataList, () => CreateBrowseAccount());
            Attach(x => x.Name, exMetaDataList, () => CreateBrowseAccount());
            Attach(x => x.ShortName, exMetaDataList, () => CreateBrowseAccount());
            Attach(x => x.OnHold, exMetaDataList, () => YesNoBrowse);
            Attach(x => x.TermsAgreed, exMetaDataList, () => YesNoBrowse);
            Attach(x => x.Currency, exMetaDataList, () => p.CurrenciesBrowse);
            Attach(x => x.CompanyCountryCode, exMetaDataList, () => p.CountryCodesBrowse);
            Attach(x => x.CountryCode, exMetaDataList, () => p.CountryCodesBrowse);
            Attach(x => x.ActiveStatus, exMetaDataList, () => p.ActiveStatusBrowse);
            Attach(x => x.DefaultTaxCode, exMetaDataList, () => p.TaxCodesBrowse);
            Attach(x => x.OrderPriority, exMetaDataList, () => p.OrderPrioritiesBrowse);
            Attach(x => x.DefaultNominalCode.AccountReference, exMetaDataList, () => p.NominalAccountsBrowse);
            Attach(x => x.DefaultNominalCode.CostCentre, exMetaDataList, () => p.CostCentresBrowse);
            Attach(x => x.DefaultNominalCode.Department, exMetaDataList, () => p.DepartmentsBrowse);
            Attach(x => x.AccountType, exMetaDataList, () => p.AccountTypesBrowse);
            Attach(x => x.PaymentTermBasis, exMetaDataList, () => p.PaymentTermsBasisBrowse);
            Attach(x => x.Bureau, exMetaDataList, () => p.CreditBureausBrowse);
            Attach(x => x.CreditPosition, exMetaDataList, () => p.CreditPositionsBrowse);
            Attach(x => x.AccountOpenedDate, exMetaDataList, () => DateBrowse);
            Attach(x => x.LastCreditReviewDate, exMetaDataList, () => DateBrowse);
            Attach(x => x.NextCreditReviewDate, exMetaDataList, () => DateBrowse);
            Attach(x => x.ApplicationDate, exMetaDataList, () => DateBrowse);
            Attach(x => x.DateReceived, exMetaDataList, () => DateBrowse);

            // Analysis codes, and the salutation and roles of each contact, are ranges of their
            // own per number.
            var analysisPrefix = ExUtils.GetFullPropertyName<T>(x => x.AnalysisCodesDTO) + ".";
            // Unlike analysisPrefix, this prefix is built from T's type name. With T named X, a
            // range "X.Contact3.Salutation" gets SalutationsBrowse and "X.Contact3.Role" gets
            // RolesBrowse.
            var contactPrefix = typeof(T).Name + ".Contact";
            foreach (var field in exMetaDataList)
            {
                // A null full name becomes "", which matches neither prefix because both are
                // non-empty, so such a field is skipped.
                var name = field.PropertyName.FullName() ?? "";
                // This loop runs after the Attach calls, so a matching field ends with these
                // browses. The analysis prefix is tested first and wins over the contact tests.
                if (name.StartsWith(analysisPrefix))
                    field.ExcelData.BrowseObjectFunc = () => p.AnalysisCodesBrowse;
                else if (name.StartsWith(contactPrefix) && name.EndsWith(".Salutation"))
                    field.ExcelData.BrowseObjectFunc = () => p.SalutationsBrowse;
                else if (name.StartsWith(contactPrefix) && name.EndsWith(".Role"))
                    field.ExcelData.BrowseObjectFunc = () => p.RolesBrowse;
            }
        }

        /// <summary>
        /// Fixes the base class's generic FindItem to T, so that derived modules can pass trader
        /// expressions directly.
        /// </summary>
        protected ExcelBasicMetaDataField FindItem(Expression<Func<T, object>> expression, List<ExcelMetaDataField> exMetaDataList)
        {
            return FindItem<T>(expression, exMetaDataList);
        }

        private void Attach(Expression<Func<T, object>> expression, List<ExcelMetaDataField> exMetaDataList, Func<IBrowse> browse)
        {
            if (ItemExists(expression, exMetaDataList))
            {
                FindItem<T>(expression, exMetaDataList).BrowseObjectFunc = browse;
            }
        }
    }
}
