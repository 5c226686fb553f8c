/*
 * Sets up the stock item picker for printing. It passes the stock browse query and the metadata
 * lookup to the base selection class under the "StockPrint" name. It requires the Code field to be
 * present and proposes four columns as the default view.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.Stock
{
    public class StockPrintItemSelection
        : PrintItemSelection
    {
        public StockPrintItemSelection(ISTBrowseServiceParams stParams)
            : base(stParams.STBrowseServices.StockByFieldsAsObjects, stParams.STBrowseServices.GetStockMetadata, stParams, "StockPrint", null)
        {
        }

        protected override List<string> MandatoryFields
        {
            get
            {
                // Takes the base mandatory list and adds Code, which is the field the printer
                // selects on.
                var fields = base.MandatoryFields;
                fields.AddRange(new string[] {
                    StockItemSchema.Code
                });
                return fields;
            }
        }



        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // The default columns are added in this order: Code, Description, ProductGroupCode,
            // then ConfirmedQuantityInStock.
            Dictionary<string, int> fields = new Dictionary<string, int>();
            fields.AddField(StockItemSchema.Code);
            fields.AddField(StockItemSchema.Description);
            fields.AddField(StockItemSchema.ProductGroupCode);
            fields.AddField(StockItemSchema.ConfirmedQuantityInStock);
            // The chosen columns are matched against every available field's metadata to produce
            // the default list.
            return SetDefaultFieldsToList(allFields, fields);
        }
    }
}
