/*
 * Attaches lookup pickers to purchase invoice spreadsheet columns. The ledger base attaches its
 * pickers first. Then the account reference, name, short name and post code columns all get the
 * purchase invoice supplier browse, and the authorisation flag gets a yes/no picker.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using static Prilelia.Excelerator.Types.MetaData.ExUtils;

namespace Prilelia.Excelerator.Sage200.PLInvoice
{
    /// <summary>
    /// Add browse objects.
    /// </summary>
    public class PLInvoiceAddBrowseObjects : LedgerAddBrowseObjects<PLInvoiceDTO,PLInvoiceDetailDTO>
    {
        private readonly IPLInvoiceAddBrowseObjectsParams _objectsParams;

        public PLInvoiceAddBrowseObjects(IPLInvoiceAddBrowseObjectsParams objectsParams):base(objectsParams)
        {
            // Null parameters are rejected here, after the base constructor has already received
            // them.
            _objectsParams = objectsParams?? throw new ArgumentNullException(nameof(objectsParams));
        }

        /// <summary>
        /// Add browse objects to the passed list of excel meta data objects.
        /// </summary>
        /// <param name="exMetaDataList"></param>
        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
           // The base runs first, so the assignments below win for these fields.
           base.AddBrowseObjects(exMetaDataList);
           
           
            // Each func reads PlInvoiceSupplierBrowse from the aggregate parameters when invoked,
            // not when assigned. All four supplier columns share that one lookup.
            FindItem<PLInvoiceDTO>(x => x.AccountReference, exMetaDataList).BrowseObjectFunc = () => _objectsParams.PlInvoiceSupplierBrowse;
            FindItem<PLInvoiceDTO>(x => x.Name, exMetaDataList).BrowseObjectFunc = () => _objectsParams.PlInvoiceSupplierBrowse;
            FindItem<PLInvoiceDTO>(x => x.ShortName, exMetaDataList).BrowseObjectFunc = () => _objectsParams.PlInvoiceSupplierBrowse;
            FindItem<PLInvoiceDTO>(x => x.PostCode, exMetaDataList).BrowseObjectFunc = () => _objectsParams.PlInvoiceSupplierBrowse;
            FindItem<PLInvoiceDTO>(x => x.RequireAuthorisation, exMetaDataList).BrowseObjectFunc = () => YesNoBrowse;

            // The VAT adjustment flag is only given a picker when the list contains it. The fields
            // above are looked up unconditionally.
            if (ItemExists<PLInvoiceDTO>(x => x.IsVATAdjustmentDocumentExpected, exMetaDataList))
            {
                FindItem<PLInvoiceDTO>(x => x.IsVATAdjustmentDocumentExpected, exMetaDataList).BrowseObjectFunc =
                    () => YesNoBrowse;
            }

        }
    }
}
