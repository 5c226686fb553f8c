/*
 * Attaches lookup browses to the Excel metadata fields of a sales order layout, covering both
 * header and line fields. The constructor pulls each browse from one parameters object and throws
 * at once if any is missing, except the order analysis codes browse. AddBrowseObjects runs the
 * base wiring first. It then finds each field by a property expression and sets its
 * BrowseObjectFunc to a private method that returns the stored browse. Payment method and
 * fulfilment fields are wired only when present, and derived classes may call AddOrderOnlyDate
 * separately to give delivery date fields the date browse.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Browses.Order;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Detail;
using Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header;

namespace Prilelia.Excelerator.Sage200.Browses.SOP
{
    /// <summary>
    /// THeader and TDetail are bound to the sales order header and item types, so the property
    /// expressions below can reach fields such as Account or Fulfilment.
    /// </summary>
    public abstract class SOPAddBrowseObject<THeader, TDetail>:OrderAddBrowseObject<THeader,TDetail> where THeader:SalesOrderDTOBase where TDetail: SalesOrderItemDTO 
    {
        private readonly ProjectCodesBrowse<TDetail, THeader> _projectCodesBrowse;
        private readonly RevenueItems<TDetail> _revenuItems;
        private readonly CostItems<TDetail> _costItems;
        private readonly FullFilmentsBrowse _fullFilmentsBrowse;
        /// <summary>
        /// Not readonly and never null-checked, so it can hold null.
        /// </summary>
        private OrderAnalysisCodesBrowse _orderAnalysisCodesBrowse;
        private readonly SOPCustomersBrowse<THeader> _sopCustomerBrowse;
        private readonly PaymentMethodsBrowse _paymentMethodsBrowse;
        /// <summary>
        /// Protected so derived classes can use the order browse that also serves the DocumentNo
        /// field.
        /// </summary>
        protected readonly IOrder MainOrderBrowse;
        private readonly DeliveryAddressesBrowse<THeader> _deliveryAddressesBrowse;

        protected SOPAddBrowseObject(ISOAddBrowseObjectsParams<THeader, TDetail> objectsParams) : base(objectsParams)
        {
            // Each guard names the missing parameters-object property in the exception, so a bad
            // setup fails at construction rather than when a browse is opened.
            _projectCodesBrowse = objectsParams.ProjectCodesBrowse ?? throw new ArgumentNullException("ProjectCodesBrowse");
            _revenuItems = objectsParams.RevenueItems ?? throw new ArgumentNullException("RevenueItems");
            _costItems = objectsParams.CostItems ?? throw new ArgumentNullException("CostItems");
            _fullFilmentsBrowse = objectsParams.FullFilmentsBrowse ?? throw new ArgumentNullException("FullFilmentsBrowse");
            _orderAnalysisCodesBrowse = objectsParams.OrderAnalysisCodesBrowse;
            _sopCustomerBrowse = objectsParams.SOPCustomerBrowse ?? throw new ArgumentNullException("SOPCustomerBrowse"); ;
            _paymentMethodsBrowse = objectsParams.PaymentMethodBrowse ?? throw new ArgumentNullException("PaymentMethodBrowse");
            MainOrderBrowse = objectsParams.MainEntityBrowse ?? throw new ArgumentNullException("MainEntityBrowse");
            _deliveryAddressesBrowse = objectsParams.DeliveryAddressesBrowse ?? throw new ArgumentNullException("DeliveryAddressesBrowse");
        }

        /// <summary>
        /// Virtual, so derived classes can change payment wiring. SingleOrDefault throws if two
        /// fields share the "PaymentMethod" range name, and returns null when none does, which
        /// skips the assignment.
        /// </summary>
        public virtual void AddPaymentBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            if (exMetaDataList.SingleOrDefault(rng => rng.RangeName == "PaymentMethod") != null)
            {
                FindItem<THeader>(s => s.PaymentMethod, exMetaDataList).BrowseObjectFunc = PaymentMethod;
            }
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The base call comes first, so any browse it set on the same fields is overwritten by
            // the assignments below.
            base.AddBrowseObjects(exMetaDataList);
            FindItem<THeader>(s => s.DocumentNo, exMetaDataList).BrowseObjectFunc = OrderNo;

            // Account, AccountName and ShortName all open the same customer browse.
            FindItem<THeader>(s => s.Account, exMetaDataList).BrowseObjectFunc = SalesCustomer;
            FindItem<THeader>(s => s.AccountName, exMetaDataList).BrowseObjectFunc = SalesCustomer;
            FindItem<THeader>(s => s.ShortName, exMetaDataList).BrowseObjectFunc = SalesCustomer;
            // Project code, revenue item and cost item are found through the item's nested
            // SupplierProjectAccountingDTO path.
            FindItem<TDetail>(s => s.SupplierProjectAccountingDTO.ProjectCode, exMetaDataList).BrowseObjectFunc = ProjectCodesBrowse;
            AddPaymentBrowseObjects(exMetaDataList);
            FindItem<TDetail>(s => s.SupplierProjectAccountingDTO.RevenueItem, exMetaDataList).BrowseObjectFunc = RevenueItems;
            FindItem<TDetail>(s => s.SupplierProjectAccountingDTO.CostItem, exMetaDataList).BrowseObjectFunc = CostItemsBrowse;
            // Fulfilment is checked with ItemExists before lookup, unlike most fields here.
            if (ItemExists<TDetail>(s=>s.Fulfilment,exMetaDataList))
            FindItem<TDetail>(s=>s.Fulfilment,exMetaDataList).BrowseObjectFunc = FulfillmentBrowse;

            // Every delivery address and contact field on the header, City through Email, shares
            // the one delivery addresses browse.
            FindItem<THeader>(s=>s.City,exMetaDataList).BrowseObjectFunc = DeliveryAddress;
            FindItem<THeader>(s => s.County, exMetaDataList).BrowseObjectFunc = DeliveryAddress;
            FindItem<THeader>(s => s.Country, exMetaDataList).BrowseObjectFunc = DeliveryAddress;
            FindItem<THeader>(s => s.PostalName, exMetaDataList).BrowseObjectFunc = DeliveryAddress;
            FindItem<THeader>(s => s.AddressLine1, exMetaDataList).BrowseObjectFunc = DeliveryAddress;
            FindItem<THeader>(s => s.AddressLine2, exMetaDataList).BrowseObjectFunc = DeliveryAddress;
            FindItem<THeader>(s => s.AddressLine3, exMetaDataList).BrowseObjectFunc = DeliveryAddress;
            FindItem<THeader>(s => s.AddressLine4, exMetaDataList).BrowseObjectFunc = DeliveryAddress;
              FindItem<THeader>(s=>s.DeliveryPostcode,exMetaDataList).BrowseObjectFunc = DeliveryAddress;
                 FindItem<THeader>(s=>s.Telephone,exMetaDataList).BrowseObjectFunc = DeliveryAddress;
                 FindItem<THeader>(s=>s.Fax,exMetaDataList).BrowseObjectFunc = DeliveryAddress;
                FindItem<THeader>(s=>s.Email,exMetaDataList).BrowseObjectFunc = DeliveryAddress;


        }

        /// <summary>
        /// AddBrowseObjects does not call this, so only a derived class that calls it gets date
        /// browses on the requested and promised delivery dates of both header and lines.
        /// </summary>
        protected void AddOrderOnlyDate(List<ExcelMetaDataField> exMetaDataList)
        {
            FindItem<THeader>(s => s.RequestDeliveryDate, exMetaDataList).BrowseObjectFunc = OrderDate;
            FindItem<THeader>(s => s.PromiseDeliveryDate, exMetaDataList).BrowseObjectFunc = OrderDate;
            FindItem<TDetail>(s => s.RequestDeliveryDate, exMetaDataList).BrowseObjectFunc = OrderDate;
            FindItem<TDetail>(s => s.PromiseDeliveryDate, exMetaDataList).BrowseObjectFunc = OrderDate;
        }

        /// <summary>
        /// Each of these delegate targets returns the instance stored by the constructor rather
        /// than building a new browse per call.
        /// </summary>
        private IBrowse PaymentMethod()
        {
            return _paymentMethodsBrowse;
        }

        private IBrowse OrderNo()
        {
            return MainOrderBrowse;
        }

        private IBrowse SalesCustomer()
        {
            return _sopCustomerBrowse;
        }

        private IBrowse ProjectCodesBrowse()
        {
            return _projectCodesBrowse;
        }

        private IBrowse RevenueItems()
        {
            return _revenuItems;
        }

        private IBrowse CostItemsBrowse()
        {
            return _costItems;
        }

        private IBrowse FulfillmentBrowse()
        {
            return _fullFilmentsBrowse;
        }

        private IBrowse DeliveryAddress()
        {
            return _deliveryAddressesBrowse;
        }


        /// <summary>
        /// DateBrowse is not declared in this class, so it comes from the base hierarchy.
        /// </summary>
        private IBrowse OrderDate()
        {
            return DateBrowse;
        }
    }
}
