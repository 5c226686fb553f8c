/*
 * Extends the trader browse wiring with supplier-only pick lists. After the base class attaches
 * its browses, the payment group and factor house browses taken from the constructor parameters
 * are attached to the matching metadata fields, so those sheet columns open them.
 */
using System;
using System.Collections.Generic;
using Prilelia.API.Types;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Suppliers.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PurchaseLedger;

namespace Prilelia.Excelerator.Sage200.Suppliers
{
    public class SuppliersAddBrowseObjects : TraderAddBrowseObjects<SupplierDTO>
    {
        private readonly PaymentGroups _paymentGroupsBrowse;
        private readonly FactorHouses _factorHousesBrowse;

        public SuppliersAddBrowseObjects(ISupplierAddBrowseObjectParams supplierAddBrowseObjectParams)
            : base(supplierAddBrowseObjectParams)
        {
            // Both browses are required. A null from the parameters aggregate throws
            // ArgumentNullException at construction.
            _paymentGroupsBrowse = supplierAddBrowseObjectParams.PaymentGroupsBrowse ?? throw new ArgumentNullException(nameof(supplierAddBrowseObjectParams.PaymentGroupsBrowse));
            _factorHousesBrowse = supplierAddBrowseObjectParams.FactorHousesBrowse ?? throw new ArgumentNullException(nameof(supplierAddBrowseObjectParams.FactorHousesBrowse));
        }

        public IOptionsConfigurationService OptionsConfigurationService { get; set; }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            base.AddBrowseObjects(exMetaDataList);
            // The options service arrives by property injection rather than through the
            // constructor, so it is checked here, after the base call.
            Ensure.IsNotNull(nameof(OptionsConfigurationService), OptionsConfigurationService);

            // Both payment group columns share one browse instance. The factor house browse is
            // attached only to the name column, yet its CopyResult also fills post code and
            // telephone.
            FindItem(x => x.PaymentGroup, exMetaDataList).BrowseObjectFunc = () => _paymentGroupsBrowse;
            FindItem(x => x.PaymentGroupDescription, exMetaDataList).BrowseObjectFunc = () => _paymentGroupsBrowse;
            FindItem(x => x.FactorHouseName, exMetaDataList).BrowseObjectFunc = () => _factorHousesBrowse;
        }
    }
}
