/*
 * Customer browse for sales invoice entry, fed by the sales ledger services' customer lookup and
 * metadata calls, with its saved settings kept under the given file name. Its ranges-and-fields
 * map ties invoice header properties to customer columns, so a chosen customer can fill those
 * cells.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Browses.Ledger;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.SalesInvoice;
using System.Collections.Generic;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.SalesInvoice.Browses
{
    public class SlInvoiceCustomersBrowse : CustomersBrowse
    {
        public SlInvoiceCustomersBrowse(ISLBrowseServiceParams browseServiceParams, string settingsFileName)
            : base(browseServiceParams.SLBrowseServices.CustomersByFieldsAsObjects, browseServiceParams.SLBrowseServices.GetCustomerMetadata,
                browseServiceParams, settingsFileName)
        {
        }

        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                // Keys are full property paths on the invoice DTO and values are browse schema
                // column names. Postcode comes from the trader schema rather than the customer
                // schema.
                var init = new Dictionary<string, string>
                {
                    {
                        ExUtils.GetFullPropertyName<SalesInvoiceDTO>(x => x.AccountReference),
                        CustomerSchema.Reference
                    },
                    {
                        ExUtils.GetFullPropertyName<SalesInvoiceDTO>(x => x.ShortName),
                        CustomerSchema.ShortName
                    },
                    {ExUtils.GetFullPropertyName<SalesInvoiceDTO>(x => x.Name), CustomerSchema.Name},
                    {ExUtils.GetFullPropertyName<SalesInvoiceDTO>(x => x.PostCode), TradersSchema.PostCode}
                };

                foreach (var kv in new TraderToLedgerMappings<SalesInvoiceDTO, SalesInvoiceDetailDTO>()
                    .GetTradersViewMappings())
                {
                    // Add throws on a duplicate key, so a trader mapping that repeats one of the
                    // four keys above makes the getter fail.
                    init.Add(kv.Key, kv.Value);
                }

                return init;
            }
        }
    }
}
