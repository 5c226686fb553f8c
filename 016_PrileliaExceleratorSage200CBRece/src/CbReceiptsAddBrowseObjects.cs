/*
 * Gives each cash book entry header and line range its lookup. AddBrowseObjects walks a fixed list
 * of ranges, eight on THeader and eight on TDetail. For each range found in the metadata list,
 * Attach stores a factory on that field. The factory returns a browse from the params object, or
 * the base's DateBrowse, so the browse is read only when the factory is called. Ranges missing
 * from the layout keep whatever BrowseObjectFunc they had.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.CBReceipts.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;

namespace Prilelia.Excelerator.Sage200.CBReceipts
{
    /// <summary>
    /// The lookups of a cash book entry's header and line ranges.
    /// </summary>
    public interface ICashbookAddBrowseObjectsParams<THeader, TDetail> : IS200AddBrowseObjectsParams
        where THeader : CBCommonDTO where TDetail : CBReceiptDetailDTO
    {
        Banks<THeader> BanksBrowse { get; }
        ReceiptPaymentTypes ReceiptPaymentTypesBrowse { get; }
        VatableBrowse VatableBrowse { get; }
        Currencies CurrenciesBrowse { get; }
        /// <summary>
        /// Header and line tax code lookups are separate instances, each typed to the DTO whose
        /// range it fills.
        /// </summary>
        TaxCodesBrowseBaseGeneric<THeader> TaxCodesBrowse { get; }
        TaxCodesBrowseBaseGeneric<TDetail> TaxCodesDetailsBrowse { get; }
        NominalAccountsForNominalAnalysis<TDetail> NominalAccountsBrowse { get; }
        Sage200.Browses.NL.CostCentres CostCentresBrowse { get; }
        Departments DepartmentsBrowse { get; }
        TransactionAnalysises TransactionAnalysisesBrowse { get; }
        ProjectCodes<TDetail> ProjectCodesBrowse { get; }
        /// <summary>
        /// Typed on both line and header, so a project item lookup can work with both the line and
        /// the header it sits under.
        /// </summary>
        Sage200.Browses.CashBook.ProjectItems<TDetail, THeader> ProjectItemsBrowse { get; }
    }

    /// <summary>
    /// Attaches the cash book lookups to the entry's header and line ranges; a range that is not
    /// in the layout is left alone.
    /// </summary>
    public class CbReceiptsAddBrowseObjects<THeader, TDetail> : S200AddBrowseObjectsBase
        where THeader : CBCommonDTO where TDetail : CBReceiptDetailDTO
    {
        private readonly ICashbookAddBrowseObjectsParams<THeader, TDetail> _objectsParams;

        public CbReceiptsAddBrowseObjects(ICashbookAddBrowseObjectsParams<THeader, TDetail> objectsParams) : base(objectsParams)
        {
            _objectsParams = objectsParams;
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The lambdas below capture this local. Each browse property is read when the field's
            // factory runs, not during AddBrowseObjects.
            var p = _objectsParams;
            Attach<THeader>(x => x.BankReference, exMetaDataList, () => p.BanksBrowse);
            // The header and line TransactionDate ranges are told apart by the type argument, so
            // each gets its own attachment.
            Attach<THeader>(x => x.TransactionDate, exMetaDataList, () => DateBrowse);
            Attach<THeader>(x => x.AsCostElseRevenue, exMetaDataList, () => p.ReceiptPaymentTypesBrowse);
            Attach<THeader>(x => x.IsNonVatable, exMetaDataList, () => p.VatableBrowse);
            Attach<THeader>(x => x.ChequeCurrency, exMetaDataList, () => p.CurrenciesBrowse);
            // TaxCodeShort and TaxCode are two ranges that share one lookup, so either column on
            // the sheet offers the same tax codes.
            Attach<THeader>(x => x.TaxCodeShort, exMetaDataList, () => p.TaxCodesBrowse);
            Attach<THeader>(x => x.TaxCode, exMetaDataList, () => p.TaxCodesBrowse);
            // Nested paths name the range by the full property chain, here the account reference
            // inside the line's nominal account.
            Attach<TDetail>(x => x.NominalAccountDTO.AccountReference, exMetaDataList, () => p.NominalAccountsBrowse);
            Attach<TDetail>(x => x.NominalAccountDTO.CostCentre, exMetaDataList, () => p.CostCentresBrowse);
            Attach<TDetail>(x => x.NominalAccountDTO.Department, exMetaDataList, () => p.DepartmentsBrowse);
            Attach<TDetail>(x => x.TransactionDate, exMetaDataList, () => DateBrowse);
            Attach<TDetail>(x => x.TaxCodeShort, exMetaDataList, () => p.TaxCodesDetailsBrowse);
            Attach<TDetail>(x => x.TaxCode, exMetaDataList, () => p.TaxCodesDetailsBrowse);
            Attach<TDetail>(x => x.TransactionAnalysisCode, exMetaDataList, () => p.TransactionAnalysisesBrowse);
            Attach<TDetail>(x => x.ProjectAccountingDTO.ProjectCode, exMetaDataList, () => p.ProjectCodesBrowse);
            Attach<TDetail>(x => x.ProjectAccountingDTO.ProjectItem, exMetaDataList, () => p.ProjectItemsBrowse);
        }

        /// <summary>
        /// FindItem runs only after ItemExists has matched the expression, so a layout without the
        /// range is left unchanged. Attaching the same expression twice would leave the later
        /// factory in place.
        /// </summary>
        private void Attach<T>(Expression<Func<T, object>> expression, List<ExcelMetaDataField> exMetaDataList, Func<IBrowse> browse)
        {
            if (ItemExists(expression, exMetaDataList))
            {
                FindItem(expression, exMetaDataList).BrowseObjectFunc = browse;
            }
        }
    }
}
