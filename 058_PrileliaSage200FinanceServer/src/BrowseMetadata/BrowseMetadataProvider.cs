/*
 * Supplies the column metadata that browse lists show for stock, customers, suppliers, sales and
 * purchase orders, nominal accounts and sales invoices. Stock columns come straight from
 * STBrowseServices. The sales and purchase stock lists copy those columns and append tax and
 * nominal columns of their own. The other lists are produced by a new MetadataProvider from a Sage
 * view, a set of schema columns and true. Each result except the invoice list is stored in a
 * field, so later calls return the same object.
 */
namespace Prilelia.Sage200.Finance.Server.BrowseMetadata
{
    using System.Collections.Generic;
    using System.Linq;
    using Prilelia.Sage200.Finance.Server.CoreBrowse;
    using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
    using Prilelia.Sage200.Finance.Types.BrowseMetadata;
    using Prilelia.Sage200.Server.Core;
    using Sage.MMS.View.Data;
    using Sage.MMS.View.Data.Invoicing;
    using Sage.MMS.View.Data.POP;
    using Sage.MMS.View.Data.PurchaseLedger;
    using Sage.MMS.View.Data.SalesLedger;
    using Sage.MMS.View.Data.SOP;
    using BrowseMetadata = Prilelia.DTO.Base.MetaData.BrowseMetadata;

    /// <summary>
    /// The browse meta data provider. Each list is built from its Sage view on first use and kept
    /// for the life of the instance; the sales invoice list is built on every call.
    /// </summary>
    public class BrowseMetadataProvider : IBrowseMetadataProvider
    {
        /// <summary>
        /// Sales and purchase stock lists are held as List so that the collection initialiser can
        /// append to the copied stock columns. Each is null until its getter first runs.
        /// </summary>
        private List<BrowseMetadata> _sopStockMetadata;
        private List<BrowseMetadata> _popStockMetadata;
        private IEnumerable<BrowseMetadata> _supplierMetadata;
        private IEnumerable<BrowseMetadata> _custMetadata;
        private IEnumerable<BrowseMetadata> _sorderMetadata;
        private IEnumerable<BrowseMetadata> _porderMetadata;
        private IEnumerable<BrowseMetadata> _nominalAccountMetadata;

        /// <summary>
        /// Nothing is cached here, so each call invokes STBrowseServices.GetStockMetadataFunc. Both
        /// stock getters below read it only once, when their own list is first built.
        /// </summary>
        public IEnumerable<BrowseMetadata> GetStockMetadata()
        {
            return STBrowseServices.GetStockMetadataFunc();
        }

        public IEnumerable<BrowseMetadata> GetSOPStockMetadata()
        {
            // A copy of the stock columns, so the sales columns never reach the stock list.
            return _sopStockMetadata ?? (_sopStockMetadata = new List<BrowseMetadata>(GetStockMetadata())
            {
                new BrowseMetadata(StockItemSchema.TaxCode, "Short Tax Code"),
                new BrowseMetadata(StockItemSchema.TaxCodeDescription, "Tax Code"),
                new BrowseMetadata(StockItemSchema.SalesNominalCode, "Sales Nominal Code"),
                new BrowseMetadata(StockItemSchema.SalesNominalDepartment, "Sales Department"),
                new BrowseMetadata(StockItemSchema.SalesNominalCostCentre, "Sales Cost Centre")
            });
        }

        /// <summary>
        /// Same shape as the sales list but with stock nominal, department and cost centre columns.
        /// Both share the two tax code columns, so each derived list ends with five extra entries
        /// after the stock columns.
        /// </summary>
        public IEnumerable<BrowseMetadata> GetPOPStockMetadata()
        {
            return _popStockMetadata ?? (_popStockMetadata = new List<BrowseMetadata>(GetStockMetadata())
            {
                new BrowseMetadata(StockItemSchema.TaxCode, "Short Tax Code"),
                new BrowseMetadata(StockItemSchema.TaxCodeDescription, "Tax Code"),
                new BrowseMetadata(StockItemSchema.StockNominalCode, "Stock Nominal Code"),
                new BrowseMetadata(StockItemSchema.StockNominalDepartment, "Stock Department"),
                new BrowseMetadata(StockItemSchema.StockNominalCostCentre, "Stock Cost Centre")
            });
        }

        /// <summary>
        /// The ?? check means a null from GetMetadata is not kept as a result, so the view would be
        /// read again on the next call. The same holds for the getters below.
        /// </summary>
        public IEnumerable<BrowseMetadata> GetSupplierMetadata()
        {
            return _supplierMetadata ?? (_supplierMetadata = new MetadataProvider().GetMetadata(new SupplierView(),
                new[] { SupplierSchema.Reference, SupplierSchema.ShortName, SupplierSchema.Name }, true));
        }

        public IEnumerable<BrowseMetadata> GetCustomerMetadata()
        {
            return _custMetadata ?? (_custMetadata = new MetadataProvider().GetMetadata(new CustomerView(),
                new[] { CustomerSchema.Reference, CustomerSchema.ShortName, CustomerSchema.Name }, true));
        }

        public IEnumerable<BrowseMetadata> GetSalesOrderMetadata()
        {
            return _sorderMetadata ?? (_sorderMetadata = new MetadataProvider().GetMetadata(new SalesOrderView(),
                new[] { SalesOrderSchema.DocumentNo, SalesOrderSchema.DocumentStatus }, true));
        }

        public IEnumerable<BrowseMetadata> GetPurchaseOrderMetadata()
        {
            return _porderMetadata ?? (_porderMetadata = new MetadataProvider().GetMetadata(new PurchaseOrderView(),
                new[] { SalesOrderSchema.DocumentNo, SalesOrderSchema.DocumentStatus }, true));
        }

        public IEnumerable<BrowseMetadata> GetNominalAccountMetadata()
        {
            return _nominalAccountMetadata ?? (_nominalAccountMetadata = new MetadataProvider().GetMetadata(new NominalAccountView(),
                new[] { NominalAccountSchema.NominalAccount, NominalAccountSchema.CostCentre, NominalAccountSchema.Department, NominalAccountSchema.NominalName }, true));
        }

        /// <summary>
        /// A new InvoiceView and MetadataProvider are created for each request, and nothing is kept
        /// between calls.
        /// </summary>
        public IEnumerable<BrowseMetadata> GetSOPInvoiceMetadata()
        {
            return new MetadataProvider().GetMetadata(new InvoiceView(),
                new[] { SOPInvoiceSchema.DocumentNo, SOPInvoiceSchema.DocumentType }, true);
        }
    }
}
