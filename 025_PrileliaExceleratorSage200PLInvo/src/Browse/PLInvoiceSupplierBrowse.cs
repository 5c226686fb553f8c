/*
 * Supplier lookup for purchase invoice entry. It reuses the general supplier browse, handing it
 * the purchase ledger's supplier query and metadata delegates. It also pairs invoice header
 * properties with the supplier and trader columns they correspond to.
 */
using Prilelia.Excelerator.Sage200.Types.Browse;
using BrowseSchema = Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using System.Collections.Generic;
using static Prilelia.Excelerator.Types.MetaData.ExUtils;

namespace Prilelia.Excelerator.Sage200.PLInvoice.Browse
{
    /// <summary>
    /// Supplier browse.
    /// </summary>
    public class PLInvoiceSupplierBrowse : SuppliersBrowse
    {
        /// <summary>
        /// Both delegates come from the same browse service parameters that are passed on to the
        /// base. The settings file name is supplied by the DI module as "PLInvoiceSupplier".
        /// </summary>
        public PLInvoiceSupplierBrowse(IPLBrowseServiceParams browseServiceParams, string settingsFileName)
            : base(browseServiceParams.PLBrowseServices.SuppliersByFieldsAsObjects, browseServiceParams.PLBrowseServices.GetSupplierMetadata,
                browseServiceParams, settingsFileName)
        {
        }

        /// <summary>
        /// A new dictionary is built on every read. Keys are full property paths of PLInvoiceDTO
        /// members and values are schema column names. PostCode maps to the traders schema, not the
        /// supplier schema. The four pairs are then passed to CopyAll together with the trader view
        /// mappings for the PLInvoiceDTO/PLInvoiceDetailDTO pair.
        /// </summary>
        protected override Dictionary<string,string> RangesAndFieldsToPopulate   => new Dictionary<string, string>
        {
            {
                GetFullPropertyName<PLInvoiceDTO>(x => x.AccountReference),
                BrowseSchema.SupplierSchema.Reference
            },
            {
                GetFullPropertyName<PLInvoiceDTO>(x => x.ShortName),
                BrowseSchema.SupplierSchema.ShortName
            },
            {
                GetFullPropertyName<PLInvoiceDTO>(x => x.Name),
                BrowseSchema.SupplierSchema.Name
            },
            {
                GetFullPropertyName<PLInvoiceDTO>(x => x.PostCode),
                BrowseSchema.TradersSchema.PostCode
            }
        }.CopyAll(new TraderToLedgerMappings<PLInvoiceDTO,PLInvoiceDetailDTO>().GetTradersViewMappings());
    }
}
