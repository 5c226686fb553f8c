/*
 * Finds the Account field of TaxSettlementAccountDTO and the Reference field of
 * TaxSettlementDetailDTO in the metadata list. For each one that is present, it sets a delegate
 * that returns the matching browse from the aggregate parameters.
 */
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote;

namespace Prilelia.Excelerator.Sage200.TaxSettlement
{
    /// <summary>
    /// The tax settlement sheet's lookups: the customer list on the account and the customer's
    /// outstanding items on the detail reference.
    /// </summary>
    public class TaxSettlementAddBrowseObjects : S200AddBrowseObjectsBase
    {
        private readonly ITaxSettlementAddBrowseObjectsParams _objectsParams;

        public TaxSettlementAddBrowseObjects(ITaxSettlementAddBrowseObjectsParams objectsParams) : base(objectsParams)
        {
            _objectsParams = objectsParams;
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // Checked with ItemExists first, so a layout without this field is passed over.
            if (ItemExists<TaxSettlementAccountDTO>(x => x.Account, exMetaDataList))
                FindItem<TaxSettlementAccountDTO>(x => x.Account, exMetaDataList).BrowseObjectFunc = () => _objectsParams.TaxSettlementCustomersBrowse;
            if (ItemExists<TaxSettlementDetailDTO>(x => x.Reference, exMetaDataList))
                FindItem<TaxSettlementDetailDTO>(x => x.Reference, exMetaDataList).BrowseObjectFunc = () => _objectsParams.TaxSettlementAllocationDetails;
        }
    }
}
