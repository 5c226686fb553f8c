using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.Services.SalesOrder
{
    /// <summary>
    /// The layout shared by sales orders, quotations, returns and SOP invoices: the order layout
    /// plus delivery dates and address, payments, the sales order's own ranges, despatch note and
    /// picking list flags, confirmation and fulfilment. Each part is a hook the documents drop or
    /// change; the order status ranges are added by the sources that want them.
    /// </summary>
    public abstract class SOPExcelMetadataSourceBase<TBase, TOrder, TItem> : OrderExcelMetaDataSource<TOrder, TItem>
        where TBase : SalesOrderBaseDTOBase where TOrder : SalesOrderDTOBase where TItem : SalesOrderItemDTO
    {
        protected const string SalesOrderPayments = "SalesOrderPayments";
        protected const string OrderStatus = "OrderStatus";

        protected SOPExcelMetadataSourceBase(IOptionsConfigurationService optionsConfigurationService, Func<int> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        /// <summary>Whether the lines carry the confirmation range.</summary>
        protected virtual bool ShowConfirmation => true;

        /// <summary>Whether the lines carry the fulfilment range.</summary>
        protected virtual bool ShowFulfilment => true;

        public override ExcelBasicMetaData GetMetaData()
        {
            var metaData = OrderGetMetaData();
            var groups = metaData.GroupHeadingsList;
            groups.Insert(1, new ExcelDisplayGroup(OrderDeliveryAddress, "Delivery Address", OrderHeader));
            groups.Add(new ExcelDisplayGroup(SalesOrderPayments, "Payments", OrderHeader));

            var fields = metaData.MetaDataFields;
            fields.Add<TOrder>(x => x.Name, _header, OrderHeader, "Taken by", HeaderDescriptionPreFix + " taken by");
            fields.Add<TOrder>(x => x.AccountType, _header, OrderHeader).IsDownloadOnly();
            fields.Add<TOrder>(x => x.OrderDiscountSurchargeType, _header, OrderHeader);

            AddDeliveryDates(metaData);
            AddDetailDeliveryDates(fields);
            AddDeliveryAddressRanges(fields);
            AddPaymentsRanges(metaData);
            AddSalesOrderRanges(fields);
            AddDespatchNoteRanges(fields);
            AddPickingListRanges(fields);

            if (ShowConfirmation)
                fields.Add<TItem>(x => x.ConfirmationRequired, _headerDetail, OrderHeaderDetail);
            if (ShowFulfilment)
                fields.Add<TItem>(x => x.Fulfilment, _headerDetail, OrderHeaderDetail);

            fields.Add<TItem>(x => x.SupplierProjectAccountingDTO.ProjectCode, _headerDetail, ProjectAnalysisDetails);
            fields.Add<TItem>(x => x.SupplierProjectAccountingDTO.RevenueItem, _headerDetail, ProjectAnalysisDetails);
            fields.Add<TItem>(x => x.SupplierProjectAccountingDTO.CostItem, _headerDetail, ProjectAnalysisDetails);

            var company = fields.Add<TBase>(x => x.Company, HeadDetailInd.None, null, "Sage Company");
            company.BrowseColumn = "sage_company";
            company.AddMirrorDownload = false;
            return metaData;
        }

        /// <summary>The order's requested and promised delivery dates.</summary>
        protected virtual void AddDeliveryDates(ExcelBasicMetaData metaData)
        {
            metaData.MetaDataFields.Add<TOrder>(x => x.RequestDeliveryDate, _header, OrderHeader);
            metaData.MetaDataFields.Add<TOrder>(x => x.PromiseDeliveryDate, _header, OrderHeader);
        }

        /// <summary>A payment recorded with the order.</summary>
        protected virtual void AddPaymentsRanges(ExcelBasicMetaData metaData)
        {
            var fields = metaData.MetaDataFields;
            fields.Add<TOrder>(x => x.RecordPaymentWithOrder, _header, SalesOrderPayments, "", "Record Pay. With Order");
            fields.Add<TOrder>(x => x.FullPayment, _header, SalesOrderPayments, "Full Payment");
            fields.Add<TOrder>(x => x.Payment, _header, SalesOrderPayments, "Payment");
            fields.Add<TOrder>(x => x.PaymentReference, _header, SalesOrderPayments, "Payment Reference");
            fields.Add<TOrder>(x => x.PaymentMethod, _header, SalesOrderPayments, "Payment Method");
        }

        /// <summary>The ranges only a sales order has: its priority and the purchase orders it generates.</summary>
        protected virtual void AddSalesOrderRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {
            excelBasicMetaDataList.Add<TOrder>(x => x.OrderPriority, _header, OrderHeader);
            excelBasicMetaDataList.Add<TOrder>(x => x.GeneratePO, _header, OrderHeader, "Generate POs");
        }

        /// <summary>Whether each line prints on the despatch note.</summary>
        protected virtual void AddDespatchNoteRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {
            excelBasicMetaDataList.Add<TItem>(x => x.DespatchNote, _headerDetail, OrderHeaderDetail, "Show on despatch note?(Y/N)");
        }

        /// <summary>Whether each line prints on the picking list.</summary>
        protected virtual void AddPickingListRanges(ExcelBasicMetaDataList excelBasicMetaDataList)
        {
            excelBasicMetaDataList.Add<TItem>(x => x.PickingList, _headerDetail, OrderHeaderDetail, "Show on picking list?(Y/N)");
        }

        /// <summary>Where the order has got to: allocation, despatch, invoicing, cancellation.</summary>
        protected virtual void AddOrderStatusRanges(ExcelBasicMetaData metaData)
        {
            metaData.GroupHeadingsList.Add(new ExcelDisplayGroup(OrderStatus, HeaderDescriptionPreFix + " Status", OrderHeader));
            var fields = metaData.MetaDataFields;
            fields.Add<TOrder>(x => x.ReadyForAlloc, _header, OrderStatus);
            fields.Add<TOrder>(x => x.Allocated, _header, OrderStatus).IsDownloadOnly();
            fields.Add<TOrder>(x => x.ReadyForDespatch, _header, OrderStatus);
            fields.Add<TOrder>(x => x.Despatched, _header, OrderStatus).IsDownloadOnly();
            fields.Add<TOrder>(x => x.ReadyForInvoice, _header, OrderStatus);
            fields.Add<TOrder>(x => x.Invoiced, _header, OrderStatus).IsDownloadOnly();
            fields.Add<TOrder>(x => x.Cancelled, _header, OrderStatus).IsDownloadOnly();
        }
    }
}
