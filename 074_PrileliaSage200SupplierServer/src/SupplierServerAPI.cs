/*
 * Puts the supplier purchase ledger behind the shared trader API: the base class drives
 * validation, saving, licensing and printing, and this class supplies the supplier pieces it asks
 * for. The one supplier DAO serves as the base's trader DAO and, through its own field, for
 * supplier lookups, browse lists and downloads. Sage's purchase ledger settings decide whether
 * references are generated, and printing selects accounts by primary key through the criterion
 * named in PrintCriteriaName.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.API.Common.Licence;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Trader;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Supplier.Server.Validation;
using Sage.Accounting;
using Sage.Accounting.TradeLedger;
using Sage.ObjectStore;

namespace Prilelia.Sage200.Supplier.Server
{
    /// <summary>
    /// Supplier flavour of the trader API: saves, downloads, deletes and prints purchase ledger
    /// accounts.
    /// </summary>
    public class SupplierServerAPI
    : TraderServerAPI<SupplierBaseDTO, SupplierDTO, SupplierValidatorGroup>, ISupplierAPI
    {
        /// <summary>
        /// The same object the base holds as its trader DAO, kept here with its supplier type for
        /// supplier-only calls such as FindSupplier and GetSuppliers.
        /// </summary>
        private readonly ISupplierDAO _supplierDAO;

        public SupplierServerAPI(IAPIServiceAggregate apiServiceAggregate, ICurrencySDAO currencySDAO,
        INextValueProvider traderNextValueProvider, ISupplierDAO supplierDAO,
        IAnalysisCodesSDAO purchaseAnalysisCodesSDAO, SupplierValidatorGroup supplierValidatorGroup, IPrintingService printingService)
        : base(apiServiceAggregate, currencySDAO, traderNextValueProvider, supplierDAO, supplierValidatorGroup, purchaseAnalysisCodesSDAO, printingService)
        {
            _supplierDAO = supplierDAO ?? throw new ArgumentNullException(nameof(supplierDAO));
        }

        protected override ModuleTypeEnum CurrentModule => ModuleTypeEnum.Suppliers;

        protected override LicenceService LicenceServiceFactory()
        {
            // Both type arguments are supplier licence classes with the same product codes, so
            // either choice checks the same products.
            return InternalLicenceServiceFactory<SupplierExLicence, SupplierLicence>();
        }

        protected override string GetLicenceName()
        {
            return "Suppliers";
        }

        public override IEnumerable<TraderDTO> Downloads(MasterDataServiceArgs masterDataServiceArgs)
        {
            return _supplierDAO.GetDTOs(masterDataServiceArgs);
        }

        public List<SupplierDTO> GetSupplierDetail(MasterDataServiceArgs masterDataServiceArgs)
        {
            // Runs the same query as Downloads, but materialises the supplier DTOs into a list
            // before returning.
            return _supplierDAO.GetDTOs(masterDataServiceArgs).ToList();
        }

        /// <summary>
        /// Whether the purchase ledger settings let Sage generate the references of new suppliers.
        /// </summary>
        public override bool GenerateAccountReference(Trader trader)
        {
            return GetGenerateAccountsSetting();
        }

        public override bool GetGenerateAccountsSetting()
        {
            // The ledger record is fetched on each call, so the answer follows the current
            // setting.
            return Sage.Accounting.PurchaseLedger.PurchaseLedgerFactory.Factory.Fetch().GenerateAccountReference;
        }

        public override List<CodeAndNameDTO> GetAnalysisCodes(short index)
        {
            return AnalysisCodesSDAO.GetAnalysisCodes(index);
        }

        public override List<CodeAndNameDTO> GetRoles()
        {
            return TraderDAO.GetRoles(false);
        }

        protected override Trader GetTrader(string trader)
        {
            return _supplierDAO.FindSupplier(trader);
        }

        /// <summary>
        ///   Gets the suppliers filtered on the active status
        /// </summary>
        public override List<TraderForBrowseDTO> GetTraders(bool activeStatus)
        {
            // The check comes before any data is read; browsing is allowed with either the amend
            // form or the enquiry form.
            if (!ModuleAccessCheck.CanBrowse())
            {
                throw new Sage200AccessException("You cannot browse accounts. ");
            }

            // Cast throws if the DAO returns an element that is not a TraderForBrowseDTO.
            return _supplierDAO.GetSuppliers(activeStatus).Cast<TraderForBrowseDTO>().ToList();
        }

        protected override PersistentObject GetData(string code)
        {
            return _supplierDAO.FindPersistentSupplier(code);
        }

        protected override string PrintCriteriaName => "Key_PLSupplierAccounts_PLSupplierAccountID";

        /// <summary>
        /// Restricts the report to the selected accounts by primary key.
        /// </summary>
        protected override void AddCriteria(Sage.Accounting.Reporting.Criteria criteria, List<PersistentObject> items)
        {
            var criterion = criteria.Add();
            criterion.Name = PrintCriteriaName;
            // Every selected item must be a PersistentSupplier, as GetData returns, or the cast
            // throws; three selected accounts give one criterion holding their three primary key
            // values.
            criterion.Values = items.Select(item => (object)((PersistentSupplier)item).PrimaryKey.Value).ToArray();
        }
    }
}
