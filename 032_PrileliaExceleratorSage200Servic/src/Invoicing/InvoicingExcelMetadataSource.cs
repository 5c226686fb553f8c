using System;
using Prilelia.Excelerator.Sage200.Services.SalesOrder;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.Services.Invoicing
{
    /// <summary>
    /// Invoicing Excel Metadata source.
    /// </summary>
    public class InvoicingExcelMetadataSource : SOPExcelMetadataSourceBase<InvoiceBaseDTO, InvoiceDTO, InvoiceItemDTO>
    {
        /// <summary>
        /// Invoicing excel metadata source's constructor.
        /// </summary>
        /// <param name="optionsConfigurationService">options configuration service</param>
        /// <param name="versionFunc"> version configuration service</param>
        public InvoicingExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc) : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>
        /// Prefix strings for header column description.
        /// </summary>
        protected override string HeaderDescriptionPreFix => "Invoice";

        /// <summary>
        /// Show Confirmation section
        /// </summary>
        protected override bool ShowConfirmation => false;

        /// <summary>
        /// Show Fulfilment section
        /// </summary>
        protected override bool ShowFulfilment => false;

        /// <summary>
        /// Gets Meta data.
        /// </summary>
        /// <returns>Excel Base Meta data.</returns>
        public override ExcelBasicMetaData GetMetaData()
        {
            // Builds on the sales order layout from the base class, then changes it for invoices.
            // Confirmation and fulfilment are left out by the overrides above.
            var metaData = base.GetMetaData();
            var typeMap = metaData.TypeNameMap;
            // Clears the type name map inherited from the base so no sales order type names carry
            // over to the invoice sheet. The field list itself is kept and changed below.
            typeMap.Clear();

            var fields = metaData.MetaDataFields;
            fields.Add<InvoiceDTO>(x => x.Status, HeadDetailInd.Header, OrderHeader);
            fields.Add<InvoiceDTO>(x => x.DocumentType, HeadDetailInd.Header, OrderHeader);
            // The same document number and date ranges are relabelled with invoice wording. Only
            // the heading and description change, so the bound properties stay the same.
            fields.Item<InvoiceDTO>(s => s.DocumentNo).RangeHeading("Inv. No.").Description = "Invoice Number";
            // The invoice number is the control range for the sheet.
            fields.Item<InvoiceDTO>(s => s.DocumentNo).IsControlRange();
            fields.Item<InvoiceDTO>(s => s.DocumentDate).RangeHeading("Inv. Date").Description = "Invoice Date";
            fields.Item<InvoiceDTO>(s => s.Status).RangeHeading("Inv. status").Description = "Invoice Status";

            return metaData;
        }

        /// <summary>
        /// Add Payments section for Header
        /// </summary>
        /// <param name="metaData"></param>
        protected override void AddPaymentsRanges(ExcelBasicMetaData metaData)
        {
            var fields = metaData.MetaDataFields;

            // The empty fourth argument leaves this range without the heading the other payment
            // lines pass, and only the description is given.
            fields.Add<InvoiceDTO>(x => x.RecordPaymentWithOrder, _header, SalesOrderPayments, "", "Record Pay. With Invoice");
            fields.Add<InvoiceDTO>(x => x.FullPayment, _header, SalesOrderPayments, "Full Payment");
            fields.Add<InvoiceDTO>(x => x.Payment, _header, SalesOrderPayments, "Payment");
            fields.Add<InvoiceDTO>(x => x.PaymentReference, _header, SalesOrderPayments, "Payment Reference");
            // Delivery dates, sales order, despatch note and picking list sections are overridden
            // below with empty bodies, so invoice sheets never get those ranges.
            fields.Add<InvoiceDTO>(x => x.PaymentMethod, _header, SalesOrderPayments, "Payment Method");            
        }

        /// <summary>
        /// Add Deliver Dates section for Header
        /// </summary>
        /// <param name="metaData"></param>
        protected override void AddDeliveryDates(ExcelBasicMetaData metaData)
        {
        }

        /// <summary>
        /// Add Sales Order section for Header
        /// </summary>
        /// <param name="excelBasicMetaDataList"></param>
        protected override void AddSalesOrderRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {
        }

        /// <summary>
        /// Add Delivery section for Detail items
        /// </summary>
        /// <param name="metadataList"></param>
        protected override void AddDetailDeliveryDates(ExcelBasicMetaDataList metadataList)
        {
        }

        /// <summary>
        /// Add DespatchNote section for Header
        /// </summary>
        /// <param name="ExcelBasicMetaDataList"></param>
        protected override void AddDespatchNoteRanges(ExcelBasicMetaDataList ExcelBasicMetaDataList)
        {
        }

        /// <summary>
        /// Add PickingList section for Header
        /// </summary>
        /// <param name="ExcelBasicMetaDataList"></param>
        protected override void AddPickingListRanges(ExcelBasicMetaDataList ExcelBasicMetaDataList)
        {
        }

    }
}
