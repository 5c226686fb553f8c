/*
 * Binds browse lists to nominal reconciliation columns in the spreadsheet metadata. The header
 * account column and the detail Reference column get the nominal accounts browse. The detail date
 * gets the shared date browse, and the remaining detail columns get the nominal account items
 * browse. Each binding is a function, so the browse object is supplied when it is asked for rather
 * than when the binding is made.
 */
using Browses;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.NominalReconciliation;

namespace Prilelia.Excelerator.Sage200.NominalReconciliation
{
    public class NominalReconciliationAddBrowseObjects : S200AddBrowseObjectsBase
    {
        private NominalAccounts _nominalAccounts;
        private NominalAccountItems _nominalAccountItems;

        public NominalReconciliationAddBrowseObjects(IS200AddBrowseObjectsParams addBrowseObjectsParams, NominalAccounts nominalAccounts, NominalAccountItems nominalAccountItems) : base(addBrowseObjectsParams)
        {
            _nominalAccounts = nominalAccounts;
            _nominalAccountItems = nominalAccountItems;
        }

        public override void AddBrowseObjects(System.Collections.Generic.List<Prilelia.Excelerator.Types.MetaData.ExcelMetaDataField> exMetaDataList)
        {
            if (FindItem<NominalReconciliationDTO>(x => x.AccountReference, exMetaDataList).BrowseObject != null) // See if it already set from a derived class
            {
                return; // If so return
            }
            // Nothing is rebound when the header account already has a browse object, so a derived
            // class's setup is kept. In that case, every detail column keeps whatever it had.
            FindItem<NominalReconciliationDTO>(x => x.AccountReference, exMetaDataList).BrowseObjectFunc = () => _nominalAccounts;
            // The reconciliation date uses the base class's date picker rather than a nominal
            // list.
            FindItem<NominalReconciliationDetailDTO>(x => x.NominalReconciliationDate,  exMetaDataList).BrowseObjectFunc = () => DateBrowse;
            FindItem<NominalReconciliationDetailDTO>(x => x.Reference,  exMetaDataList).BrowseObjectFunc = () => _nominalAccounts;
            // The column names the item it sets, but its browse is the same nominal account items
            // browse that every remaining detail column below uses.
            FindItem<NominalReconciliationDetailDTO>(x => x.AllocatedAmount,  exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.Note,  exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.TransNarrative,  exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.Source,  exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.TransDate,  exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.Debit,  exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.Credit,  exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.TransactionID, exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
            FindItem<NominalReconciliationDetailDTO>(x => x.OutstandingAmount, exMetaDataList).BrowseObjectFunc = () => _nominalAccountItems;
        }
    }
}
