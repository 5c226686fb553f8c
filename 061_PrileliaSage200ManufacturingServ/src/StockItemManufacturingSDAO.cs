/*
 * Supplies manufacturing lookup lists and copies manufacturing settings from a manufacturing stock
 * item into the stock DTO. The flag and warehouse fields are turned into text codes drawn from the
 * same lists the lookup methods return, so the lookups and the populated DTO share one set of
 * codes.
 */
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Server.Types.Interfaces;
using Prilelia.Sage200.Stock.Server;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting;
using Sage.Accounting.Stock;
using Sage.Manufacturing.BusinessObjects;
using Sage.Manufacturing.BusinessObjects.Stock;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Manufacturing.Server
{
    public class StockItemManufacturingSDAO : StockServerDAO
    {
        public StockItemManufacturingSDAO(IDAOServiceAggregate daoServiceAggregate, IWarehouseSDAO warehouseSDAO, IStockSystemValuesProvider stockSystemValuesProvider, IModuleAccessCheck moduleAccessCheck)
            : base(daoServiceAggregate, warehouseSDAO, stockSystemValuesProvider, moduleAccessCheck)
        {
        }

        /// <summary>
        /// Each code is one name of MrpReplenishmentRulesType, with an empty name, so the codes
        /// match the strings PopulateManufacturingDetails writes for the rule type.
        /// </summary>
        public List<CodeAndNameDTO> GetReplenishmentRules()
        {
            var items = Enum.GetNames(typeof(MrpReplenishmentRulesType));
            return items.Select(e => new CodeAndNameDTO(e, string.Empty)).ToList();
        }

        /// <summary>
        /// Order matters: PopulateManufacturingDetails reads index 0 for true and index 1 for
        /// false, so reordering this list swaps the mapped codes.
        /// </summary>
        public List<CodeAndNameDTO> GetRecommendationLocations()
        {
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO("Demand/Completion", "Use demand/completion warehouse"),
                new CodeAndNameDTO("Default", "Use default warehouse")
            };
        }

        /// <summary>
        /// As with recommendation locations, index 0 means the completion-warehouse flag is set and
        /// index 1 means it is clear.
        /// </summary>
        public List<CodeAndNameDTO> GetComponentReplenishments()
        {
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO("Demand/Completion", "Use demand/completion warehouse"),
                new CodeAndNameDTO("Hierarchy", "Use warehouse hierarchy")
            };
        }

        protected override void PopulateManufacturingDetails(StockItem si, MseStockItem mseStockItem, StockDto stockDto)
        {

            // The base runs first, so any of these fields it sets are then overwritten by the
            // values below.
            base.PopulateManufacturingDetails(si, mseStockItem, stockDto);

            var mfDTO = stockDto.ManufacturingDTO;
            mfDTO.AggregateDays = mseStockItem.AggregateDays;
            // Booleans become "Y" or "N" text codes.
            mfDTO.ApplyReorderLevelAfterMaximum = mseStockItem.ApplyReorderLevelAfterMaximum ? "Y" : "N";
            mfDTO.CanCancelPurchaseOrders = mseStockItem.CanCancelPurchaseOrders ? "Y" : "N";
            mfDTO.CanCancelWorksOrders = mseStockItem.CanCancelWorksOrders ? "Y" : "N";
            mfDTO.Linked = mseStockItem.Linked ? "Y" : "N";
            mfDTO.MrpReplenishmentMultipleValue = mseStockItem.MrpReplenishmentMultipleValue;
            // Enum.GetName returns null when the stored value matches no defined member.
            mfDTO.MrpReplenishmentRulesType = Enum.GetName(typeof(MrpReplenishmentRulesType), mseStockItem.MrpReplenishmentRulesType);
            // For example, UseDemandWarehouse true gives "Demand/Completion" and false gives
            // "Default".
            mfDTO.RecommendationLocation = mseStockItem.UseDemandWarehouse ? GetRecommendationLocations()[0].Code : GetRecommendationLocations()[1].Code;
            // For example, UseWOCompletionWarehouse false gives "Hierarchy".
            mfDTO.ReplenishmentLocation= mseStockItem.UseWOCompletionWarehouse ? GetComponentReplenishments()[0].Code : GetComponentReplenishments()[1].Code;
            mfDTO.ReplenishmentHorizonDays = (int)mseStockItem.ReplenishmentHorizonDays;
            mfDTO.ApplyReorderLevelAfterMaximum = mseStockItem.ApplyReorderLevelAfterMaximum ? "Y" : "N";
            mfDTO.WorksOrderBatchMaxQty = mseStockItem.WorksOrderBatchMaxQty;


        }
    }
}
