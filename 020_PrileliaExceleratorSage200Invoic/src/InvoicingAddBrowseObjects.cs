/*
 * Attaches browse lookups to the invoice header fields of the Excel metadata list. The SOP base
 * first adds its standard browses. This class then binds the injected payment method, invoice and
 * document type browses to three InvoiceDTO fields. Each field's BrowseObjectFunc hands back the
 * same injected instance on every call.
 */
using System.Collections.Generic;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Browses.SOP;
using Prilelia.Excelerator.Sage200.Invoicing.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;
using Prilelia.Sage200.Finance.Types;

namespace Prilelia.Excelerator.Sage200.Invoicing
{
    public class InvoicingAddBrowseObjects : SOPAddBrowseObject<InvoiceDTO, InvoiceItemDTO>
    {


        private readonly IInvoicingAPI _invoicingAPI;
        private readonly DocumentTypesBrowse _documentTypesBrowse;
        private readonly PaymentMethodsBrowse _paymentMethodsBrowse;
        private readonly InvoiceBrowse _invoiceBrowse;

        public InvoicingAddBrowseObjects(
            ISOAddBrowseObjectsParams<InvoiceDTO, InvoiceItemDTO> objectsParams,
            IInvoicingAPI invoicingAPI,
            DocumentTypesBrowse documentTypesBrowse,
            PaymentMethodsBrowse paymentMethodsBrowse,
            InvoiceBrowse invoiceBrowse) : base(objectsParams)
        {

            _invoicingAPI = invoicingAPI;
            _documentTypesBrowse = documentTypesBrowse;
            _paymentMethodsBrowse = paymentMethodsBrowse;
            _invoiceBrowse = invoiceBrowse;

        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // Runs first so that the assignments below win over anything the base sets for the
            // same three fields.
            base.AddBrowseObjects(exMetaDataList);


            // Each lambda captures the injected browse, so opening the lookup repeatedly reuses
            // one browse object rather than creating a new one.
            base.FindItem<InvoiceDTO>(x => x.PaymentMethod, exMetaDataList).BrowseObjectFunc = () => _paymentMethodsBrowse;
            base.FindItem<InvoiceDTO>(s => s.DocumentNo, exMetaDataList).BrowseObjectFunc = () => _invoiceBrowse;

            base.FindItem<InvoiceDTO>(s => s.DocumentType, exMetaDataList).BrowseObjectFunc = () => _documentTypesBrowse;
        }
    }
}
