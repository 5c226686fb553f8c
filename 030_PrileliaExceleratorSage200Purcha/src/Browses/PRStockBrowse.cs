/*
 * A stock item browse for purchase return detail rows. Unlike the purchase order stock browse, it
 * does not start from the base class's field mapping but builds its own, so only the fields listed
 * here are filled when an item is chosen. The data and metadata functions come from the caller,
 * while the settings name is fixed.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using System;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;
using BrowseSchema = Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class PRStockBrowse : NewStockBrowse<POReturnDetailDTO>
    {
        #region Constructor

        /// <summary>
        /// Callers choose where stock data and metadata come from; the settings name is always
        /// PurchaseReturnStockBrowseFields.
        /// </summary>
        public PRStockBrowse(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : base(getDataFunc, metadataFunc, browseExceleratorBaseParams, "PurchaseReturnStockBrowseFields")
        { }
        #endregion

        /// <summary>
        /// Each key is a property path on POReturnDetailDTO and each value is the stock schema
        /// column copied into it.
        /// </summary>
        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                // A new dictionary is built on every read. The keys are distinct, so the
                // collection initializer's Add calls, which throw on a repeated key, all succeed.
                // TaxCodeShort takes the TaxCode column while TaxCode takes TaxCodeDescription.
                var dict = new Dictionary<string, string>
                               {
                                   { ExUtils.GetFullPropertyName<POReturnDetailDTO>(x => x.Code), BrowseSchema.StockItemSchema.Code },
                                   { ExUtils.GetFullPropertyName<POReturnDetailDTO>(x => x.Name), BrowseSchema.StockItemSchema.Name },
                                   { ExUtils.GetFullPropertyName<POReturnDetailDTO>(x => x.TaxCodeShort), BrowseSchema.StockItemSchema.TaxCode },
                                   { ExUtils.GetFullPropertyName<POReturnDetailDTO>(x => x.TaxCode), BrowseSchema.StockItemSchema.TaxCodeDescription },
                                   {
                                       ExUtils.GetFullPropertyName<POReturnDetailDTO>(x => x.NominalAccountDTO.AccountReference),
                                       BrowseSchema.StockItemSchema.StockNominalCode
                                   },
                                   {
                                       ExUtils.GetFullPropertyName<POReturnDetailDTO>(x => x.NominalAccountDTO.CostCentre),
                                       BrowseSchema.StockItemSchema.StockNominalCostCentre
                                   },
                                   {
                                       ExUtils.GetFullPropertyName<POReturnDetailDTO>(x => x.NominalAccountDTO.Department),
                                       BrowseSchema.StockItemSchema.StockNominalDepartment
                                   },
                               };


                // Returned directly, so nothing from base.RangesAndFieldsToPopulate is included.
                return dict;
            }
        }
    }
}
