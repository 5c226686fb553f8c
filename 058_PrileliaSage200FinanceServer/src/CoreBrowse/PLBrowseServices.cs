/*
 * Serves purchase-ledger browse data through three injected data-access objects. This includes
 * supplier rows for field-driven browses, supplier credit and debit entries for allocation,
 * analysis codes by index, factor houses and supplier payment groups. The supplier, allocation and
 * analysis-code lookups call CheckLicence before querying. Supplier column metadata is built on
 * the first request and the same cached list is returned afterwards.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.PurchaseLedger;
using Prilelia.Sage200.Finance.Server.SalesLedger;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server.Core;
using Sage.MMS.View.Data.PurchaseLedger;

namespace Prilelia.Sage200.Finance.Server.CoreBrowse
{
    using BrowseMetadata = Prilelia.DTO.Base.MetaData.BrowseMetadata;

    public class PLBrowseServices : BrowseServicesBase, IPLBrowseServices
    {
        private readonly ISupplierDAO _supplierDAO;
        private readonly IPurchaseLedgerAllocationSDAO _purchaseLedgerAllocationSDAO;
        private readonly IAnalysisCodesSDAO _analysisCodesSDAO;

        /// <summary>
        /// Null until GetSupplierMetadata first runs; after that it is reused for the life of the
        /// instance.
        /// </summary>
        private List<BrowseMetadata> _supplierMetadata;

        public PLBrowseServices(ISupplierDAO supplierDAO, IPurchaseLedgerAllocationSDAO purchaseLedgerAllocationSDAO, IAnalysisCodesSDAO analysisCodesSDAO)
        {
            _supplierDAO = supplierDAO ?? throw new ArgumentNullException("supplierDAO");
            _purchaseLedgerAllocationSDAO = purchaseLedgerAllocationSDAO ?? throw new ArgumentNullException("purchaseLedgerAllocationSDAO");
            _analysisCodesSDAO = analysisCodesSDAO ?? throw new ArgumentNullException("analysisCodesSDAO");
        }

        public List<object> SuppliersByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _supplierDAO.SuppliersByFieldsAsObjects(dataArgs);
        }

        /// <summary>
        /// Returns one DTO holding the credit and debit entries that the allocation data-access
        /// object selects for the given browse arguments, rather than a plain row list.
        /// </summary>
        public LedgerAllocationCreditDebitDTO GetSuppliersCreditDebitEntries(BrowseGetDataArgs dataArgs)
        {
            CheckLicence();
            return _purchaseLedgerAllocationSDAO.GetTraderCreditDebitEntries(dataArgs);
        }

        /// <summary>
        /// The index is passed through unchanged and no range check is done here.
        /// </summary>
        public List<CodeAndNameDTO> GetAnalysisCodes(short index)
        {
            CheckLicence();
            return _analysisCodesSDAO.GetAnalysisCodes(index);
        }
        /// <summary>
        /// Returns the cached list itself rather than a copy, so any change a caller makes to it is
        /// seen by every later caller.
        /// </summary>
        public List<BrowseMetadata> GetSupplierMetadata()
        {
            if (_supplierMetadata == null)
                _supplierMetadata = new MetadataProvider().GetMetadata(new SupplierView(), new[] { SupplierSchema.Reference, SupplierSchema.ShortName, SupplierSchema.Name }).ToList();

            return _supplierMetadata;
        }

        /// <summary>
        /// Passes straight through to the supplier data-access object.
        /// </summary>
        public List<FactorHouseDTO> GetFactorHouses()
        {
            return _supplierDAO.GetFactorHouses();
        }

        public List<PaymentGroupDTO> GetSupplierPaymentGroups()
        {
            return _supplierDAO.GetSupplierPaymentGroups();
        }

    }
}
