/*
 * Supplier data access combines the generic trader and master DTO contracts with supplier
 * browsing. It adds Sage supplier lookups by reference or account number, plus factor houses and
 * payment groups.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Master;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Sage.Accounting;
using Sage.Accounting.PurchaseLedger;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.PurchaseLedger
{
    public interface ISupplierDAO : ITraderDAO<SupplierDTO>, IMasterDAO<SupplierDTO>
    {
        List<SupplierBrowseDTO> GetSuppliers(bool activeStatus);
        Supplier GetSupplier(string reference);
        List<object> SuppliersByFieldsAsObjects(BrowseGetDataArgs dataArgs);
        Supplier FindSupplier(string accountReference);
        /// <summary>
        /// Returns the persistent Sage supplier, keyed by account number, rather than the Supplier
        /// type returned by FindSupplier.
        /// </summary>
        PersistentSupplier FindPersistentSupplier(string accountNo);
        List<FactorHouseDTO> GetFactorHouses();
        List<PaymentGroupDTO> GetSupplierPaymentGroups();
    }
}
