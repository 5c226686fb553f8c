using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;

namespace Prilelia.Excelerator.Sage200.Browses.Ledger
{
    /// <summary>
    /// Attaches the lookups shared by sales and purchase invoices to the invoice's header and
    /// line ranges; the modules add their trader browses on top. A range that is not in the
    /// layout is left alone.
    /// </summary>
    public abstract class LedgerAddBrowseObjects<THeader, TDetail> : S200AddBrowseObjectsBase
        where THeader : LedgerDTO where TDetail : LedgerDetailDTO
    {
        private readonly ILedgerAddBrowseObjectsParams<TDetail> _objectsParams;

        protected LedgerAddBrowseObjects(ILedgerAddBrowseObjectsParams<TDetail> objectsParams) : base(objectsParams)
        {
            _objectsParams = objectsParams;
        }

        /// <summary>
        /// Returns the Sage 200 version (set when the bindings activate this class).
        /// </summary>
        public Func<int> VersionFunc { get; set; }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            var p = _objectsParams;
            Attach<THeader>(x => x.DocumentType, exMetaDataList, () => p.DocumentTypesBrowse);
            Attach<THeader>(x => x.InvoiceDate, exMetaDataList, () => DateBrowse);
            Attach<THeader>(x => x.DueDate, exMetaDataList, () => DateBrowse);
            Attach<TDetail>(x => x.NominalAccountDTO.AccountReference, exMetaDataList, () => p.NominalAccountsBrowse);
            Attach<TDetail>(x => x.NominalAccountDTO.CostCentre, exMetaDataList, () => p.CostCentresBrowse);
            Attach<TDetail>(x => x.NominalAccountDTO.Department, exMetaDataList, () => p.DepartmentsBrowse);
            Attach<TDetail>(x => x.TaxCode, exMetaDataList, () => p.TaxCodesBrowse);
            Attach<TDetail>(x => x.TransactionAnalysis, exMetaDataList, () => p.TransactionAnalysisBrowse);
            Attach<TDetail>(x => x.ProjectAccountingDTO.ProjectCode, exMetaDataList, () => p.ProjectCodesBrowse);
            Attach<TDetail>(x => x.ProjectAccountingDTO.ProjectItem, exMetaDataList, () => p.ProjectItemsBrowse);
        }

        private void Attach<T>(Expression<Func<T, object>> expression, List<ExcelMetaDataField> exMetaDataList, Func<IBrowse> browse)
        {
            if (ItemExists(expression, exMetaDataList))
            {
                FindItem(expression, exMetaDataList).BrowseObjectFunc = browse;
            }
        }
    }
}
