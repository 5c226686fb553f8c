/*
 * Attaches browse pickers to the Excel metadata fields of a ledger allocation, one field at a
 * time, each located by a property of the bank, header or detail type. The constructor must
 * receive non-null bank and currency browses, which it stores for the header and bank lambdas.
 * Date fields share the base class's DateBrowse. Reference, URN and second reference defer to the
 * subclass's detail browse factory.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.CashAllocation;
using Prilelia.Excelerator.Sage200.Browses.LedgerAllocation;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Server.Types;
using System;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Finance;

public abstract class LedgerAllocationAddBrowseObjects<TBank, THeader, TDetail> : S200AddBrowseObjectsBase
    where TBank : BankAllocationBaseDTO
    where THeader : TraderAllocationDTO
    where TDetail : AllocationDetailDTO
{
    private Banks<TBank> BanksBrowse;

    private Currencies<THeader> CurrenciesBrowse;

    public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
    {
        // The lambda reads the field when invoked, not when wired, so it returns whatever browse
        // the field then holds.
        FindItem<TBank>(x => x.BankCode, exMetaDataList).BrowseObjectFunc = () => BanksBrowse;
        FindItem<THeader>(x => x.CashDate, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
        FindItem<THeader>(x => x.ChequeCurrency, exMetaDataList).BrowseObjectFunc = () => CurrenciesBrowse;
        FindItem<THeader>(x => x.TransactionDate, exMetaDataList).BrowseObjectFunc = () => DateBrowse;
        // Passing the method group means every BrowseObjectFunc call invokes the subclass factory
        // again, shared by three detail fields.
        FindItem<TDetail>(x => x.Reference, exMetaDataList).BrowseObjectFunc = CreateDetailBrowseObject;
        FindItem<TDetail>(x => x.URN, exMetaDataList).BrowseObjectFunc = CreateDetailBrowseObject;
        FindItem<TDetail>(x => x.SecondReference, exMetaDataList).BrowseObjectFunc = CreateDetailBrowseObject;
    }

    protected abstract Prilelia.Excelerator.Types.Interfaces.IBrowse CreateDetailBrowseObject();

    public LedgerAllocationAddBrowseObjects(ILedgerAllocationBrowseParams<TBank, THeader, TDetail> browseObjectsParams)
        : base(browseObjectsParams)
    {
        // Checking here means a missing browse fails at construction, not later when a picker is
        // opened.
        BanksBrowse = browseObjectsParams.BanksBrowse ?? throw new ArgumentNullException("BanksBrowse");
        CurrenciesBrowse = browseObjectsParams.CurrenciesBrowse ?? throw new ArgumentNullException("CurrenciesBrowse");
    }
}
