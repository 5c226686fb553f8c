/*
 * Connects customer metadata fields to the lookup browses that supply their allowed values. The
 * constructor takes each browse from one aggregate parameter object and throws on any null, so the
 * closures set later never capture a missing browse. AddBrowseObjects lets the base class process
 * the metadata list first. It then requires OptionsConfigurationService to be set. Finally, for
 * each of nine CustomerDTO properties, it finds the matching entry and gives it a factory that
 * returns the stored browse.
 */
using Prilelia.API.Types;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Customers.Browses;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.Helpers;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Customers
{
    public class CustomersAddBrowseObjects : TraderAddBrowseObjects<CustomerDTO>
    {
        /// <summary>
        /// Each browse field is assigned once in the constructor. Every factory set in
        /// AddBrowseObjects returns that same object rather than building a new one, so all lookups
        /// for a field share one browse instance.
        /// </summary>
        private readonly FinanceCharges _financeChargesBrowse;
       
        private readonly HeadOfficeStatuses _headOfficeStatusesBrowse;
        private readonly Browses.PriceBands _priceBandsBrowse;
        private readonly HeadOfficeAccounts _headOfficeAccountsBrowse;
        private readonly OrderValueDiscounts _orderValueDiscountsBrowse;
        private readonly StatementLayouts _statementLayoutsBrowse;
        private readonly SalesInvoiceLayouts _saleInvoiceLayoutsBrowse;
        private readonly CreditNoteLayouts _creditNoteLayoutsBrowse;
        private readonly DiscountGroups _discountGroupsBrowse;

        /// <summary>
        /// Supplied by property injection after construction, not by the constructor.
        /// AddBrowseObjects checks it before wiring any customer field.
        /// </summary>
        public IOptionsConfigurationService OptionsConfigurationService { get; set; }

        public CustomersAddBrowseObjects(ICustomerAddBrowseObjectsParams customerAddBrowseObjectsParams) : base(customerAddBrowseObjectsParams)
        {
            // Each literal name matches the aggregate's property name, so the exception identifies
            // which browse the container failed to supply.
            _financeChargesBrowse = customerAddBrowseObjectsParams.FinanceChargesBrowse ?? throw new ArgumentNullException("FinanceChargesBrowse");
            _headOfficeStatusesBrowse = customerAddBrowseObjectsParams.HeadOfficeStatusesBrowse ?? throw new ArgumentNullException("HeadOfficeStatusesBrowse");
            _priceBandsBrowse = customerAddBrowseObjectsParams.PriceBandsBrowse ?? throw new ArgumentNullException("PriceBandsBrowse");
            _headOfficeAccountsBrowse = customerAddBrowseObjectsParams.HeadOfficeAccountsBrowse ?? throw new ArgumentNullException("HeadOfficeAccountsBrowse");
            _orderValueDiscountsBrowse = customerAddBrowseObjectsParams.OrderValueDiscountsBrowse ?? throw new ArgumentNullException("OrderValueDiscountsBrowse");
            _statementLayoutsBrowse = customerAddBrowseObjectsParams.StatementLayoutsBrowse ?? throw new ArgumentNullException("StatementLayoutsBrowse");
            _saleInvoiceLayoutsBrowse = customerAddBrowseObjectsParams.SaleInvoiceLayoutsBrowse ?? throw new ArgumentNullException("SaleInvoiceLayoutsBrowse");
            _creditNoteLayoutsBrowse = customerAddBrowseObjectsParams.CreditNoteLayoutsBrowse ?? throw new ArgumentNullException("CreditNoteLayoutsBrowse");
            _discountGroupsBrowse = customerAddBrowseObjectsParams.DiscountGroupsBrowse ?? throw new ArgumentNullException("DiscountGroupsBrowse");
        }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // The base class processes the list first. The customer assignments below run
            // afterwards, so on any entry the base also configured, their factory is the one that
            // remains.
            base.AddBrowseObjects(exMetaDataList);
            Ensure.IsNotNull(nameof(OptionsConfigurationService), OptionsConfigurationService);
            // FindItem locates the entry by the property expression. The assigned factory is a
            // closure over the field, so each call returns the single browse injected into this
            // object.
            FindItem<CustomerDTO>(x => x.FinanceCharges, exMetaDataList).BrowseObjectFunc = () => _financeChargesBrowse;
            FindItem<CustomerDTO>(x => x.StatementProduction, exMetaDataList).BrowseObjectFunc = () => _statementLayoutsBrowse;
            FindItem<CustomerDTO>(x => x.SalesInvoiceLayout, exMetaDataList).BrowseObjectFunc = () => _saleInvoiceLayoutsBrowse;
            FindItem<CustomerDTO>(x => x.SalesCreditNoteLayout, exMetaDataList).BrowseObjectFunc = () => _creditNoteLayoutsBrowse;
            FindItem<CustomerDTO>(x => x.PriceBand, exMetaDataList).BrowseObjectFunc = () => _priceBandsBrowse;
            FindItem<CustomerDTO>(x => x.DiscountGroup, exMetaDataList).BrowseObjectFunc = () => _discountGroupsBrowse;
            FindItem<CustomerDTO>(x => x.OrderValueDiscount, exMetaDataList).BrowseObjectFunc = () => _orderValueDiscountsBrowse;
            FindItem<CustomerDTO>(x => x.HeadOfficeStatus, exMetaDataList).BrowseObjectFunc = () => _headOfficeStatusesBrowse;
            // AssociatedHeadOffice gets the head office accounts browse, which is separate from
            // the head office statuses browse used for HeadOfficeStatus above.
            FindItem<CustomerDTO>(x => x.AssociatedHeadOffice, exMetaDataList).BrowseObjectFunc = () => _headOfficeAccountsBrowse;
        }

        /// <summary>
        /// Returns the stored browse as IBrowse. This is the same instance that the FinanceCharges
        /// factory in AddBrowseObjects yields, and each getter below works the same way for its own
        /// field.
        /// </summary>
        private IBrowse GetFinanceChargesBrowse()
        {
            return _financeChargesBrowse;
           
        }

        private IBrowse GetStatementLayoutsBrowse()
        {
            return _statementLayoutsBrowse;
        }

        private IBrowse GetSaleInvoiceLayoutsBrowse()
        {
            return _saleInvoiceLayoutsBrowse;
        }
     
        private IBrowse GetPriceBandsBrowse()
        {
            return _priceBandsBrowse;
        }         

        private IBrowse GetDiscountGroupsBrowse()
        {
            return _discountGroupsBrowse;
        }

        private IBrowse GetOrderValueDiscountsBrowse()
        {
            return _orderValueDiscountsBrowse;
        }

        private IBrowse GetHeadOfficeStatusesBrowse()
        {
            return _headOfficeStatusesBrowse;
        }

        private IBrowse GetHeadOfficeAccountsBrowse()
        {
            return _headOfficeAccountsBrowse;
        }
    }
}
