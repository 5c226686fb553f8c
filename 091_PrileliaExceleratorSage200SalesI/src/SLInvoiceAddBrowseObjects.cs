/*
 * Attaches browse pickers to the invoice metadata fields. The ledger base wires its own pickers
 * first, then the four customer-identifying header fields get the customer browse.
 */
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;

namespace Prilelia.Excelerator.Sage200.SalesInvoice
{
    public class SLInvoiceAddBrowseObjects : LedgerAddBrowseObjects<SalesInvoiceDTO, SalesInvoiceDetailDTO>
    {
        private readonly CustomersBrowse _customersBrowse;

        public SLInvoiceAddBrowseObjects(ILedgerAddBrowseObjectsParams<SalesInvoiceDetailDTO> objectsParams, CustomersBrowse customersBrowse) : base(objectsParams)
        {
            // A null customer browse is rejected at construction, so the lambdas below never hand
            // out null.
            _customersBrowse = customersBrowse ?? throw new ArgumentNullException(nameof(customersBrowse));
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The base runs first so the customer assignments below replace any browse it set on
            // these fields.
            base.AddBrowseObjects(exMetaDataList);

            // Each lambda returns the same shared browse instance rather than a new one per field.
            FindItem<SalesInvoiceDTO>(x => x.AccountReference, exMetaDataList).BrowseObjectFunc = () => _customersBrowse;
            FindItem<SalesInvoiceDTO>(x => x.Name, exMetaDataList).BrowseObjectFunc = () => _customersBrowse;
            FindItem<SalesInvoiceDTO>(x => x.ShortName, exMetaDataList).BrowseObjectFunc = () => _customersBrowse;
            FindItem<SalesInvoiceDTO>(x => x.PostCode, exMetaDataList).BrowseObjectFunc = () => _customersBrowse;
        }
    }
}
