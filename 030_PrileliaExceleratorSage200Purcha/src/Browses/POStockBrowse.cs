/*
 * A stock item browse for purchase order detail rows of any type derived from
 * PurchaseOrderDetailDTO. The constructor wires in the stock services' field query and purchase
 * order stock metadata. RangesAndFieldsToPopulate starts from the base class's mapping of row
 * properties to stock schema columns, then adds the nominal account fields, so picking an item
 * also fills its nominal code, cost centre and department.
 */
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.Detail;
using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;
using BrowseSchema = Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.PurchaseOrder.Browses
{
    public class POStockBrowse<TDetail> : NewStockBrowse<TDetail>
        where TDetail : PurchaseOrderDetailDTO
{
        /// <summary>
        /// Both the data and the metadata functions come from the same STBrowseServices, so one
        /// parameter object supplies the browse's whole data source; settingsFileName is passed
        /// through unchanged.
        /// </summary>
        public POStockBrowse(Prilelia.Excelerator.Sage200.Types.Browse.ISTBrowseServiceParams stBrowseServiceParams, string settingsFileName)
            : base(stBrowseServiceParams.STBrowseServices.StockByFieldsAsObjects, stBrowseServiceParams.STBrowseServices.GetPOPStockMetadata, stBrowseServiceParams, settingsFileName)
        {
        }

        protected override Dictionary<string, string> RangesAndFieldsToPopulate
        {
            get
            {
                var standardFields = base.RangesAndFieldsToPopulate;

                // The description cell is keyed by its PurchaseOrderDetailDTO path and is set to
                // the DescriptionOrName column, replacing any column the base mapping gave that
                // key or adding it if absent.
                standardFields[ExUtils.GetFullPropertyName<PurchaseOrderDetailDTO>(x => x.ItemDescription)] =
                    BrowseSchema.StockItemSchema.DescriptionOrName;

                // These keys are built from TDetail, so each path names a property of the concrete
                // detail type.
                var nominalFields = new Dictionary<string, string>
                    {
                        { 
                            ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.AccountReference),
                            BrowseSchema.StockItemSchema.StockNominalCode
                        },
                        {
                            ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.CostCentre),
                            BrowseSchema.StockItemSchema.StockNominalCostCentre
                        },
                        {
                            ExUtils.GetFullPropertyName<TDetail>(x => x.NominalAccountDTO.Department),
                            BrowseSchema.StockItemSchema.StockNominalDepartment
                        }
                    };

                // How keys found in both dictionaries are resolved depends on MergeDictionary.
                return base.MergeDictionary(standardFields, nominalFields);
            }
        }
    }
}
