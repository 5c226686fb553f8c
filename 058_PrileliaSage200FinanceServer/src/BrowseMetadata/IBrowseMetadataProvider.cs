/*
 * Declares one query per Sage 200 list, each returning the browse column descriptions for that
 * list. Every method takes no arguments, so a caller picks the list by the method it calls and the
 * implementation decides where the columns come from.
 */
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Types.BrowseMetadata
{
    /// <summary>
    /// The browse columns of the Sage 200 lists that the client's metadata sources show.
    /// </summary>
    public interface IBrowseMetadataProvider
    {
        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetStockMetadata();

        /// <summary>
        /// The sales and purchase order stock queries are separate from GetStockMetadata, so an
        /// implementation may give each of those browses its own columns.
        /// </summary>
        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetSOPStockMetadata();

        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetPOPStockMetadata();

        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetSupplierMetadata();

        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetCustomerMetadata();

        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetSalesOrderMetadata();

        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetPurchaseOrderMetadata();

        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetNominalAccountMetadata();

        IEnumerable<DTO.Base.MetaData.BrowseMetadata> GetSOPInvoiceMetadata();
    }
}
