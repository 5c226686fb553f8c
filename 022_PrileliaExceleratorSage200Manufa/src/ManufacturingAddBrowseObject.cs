/*
 * Extends the stock browse wiring so that three manufacturing fields of StockDto get their own
 * lookup browses. The constructor rejects null browses and stores them in private properties.
 * AddBrowseObjects lets the base fill the metadata list first. It then finds each field's metadata
 * entry by a property expression and attaches the matching browse.
 */
using Prilelia.Excelerator.Sage200.Manufacturing.Browses;
using Prilelia.Excelerator.Sage200.Stock;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace Prilelia.Excelerator.Sage200.Manufacturing
{
    public class ManufacturingAddBrowseObject : StockAddBrowseObjects
    {
        public ManufacturingAddBrowseObject(IOptionsConfigurationService optionsConfigurationService, IStockAddBrowseObjectsParams stockAddBrowseObjectsParams,
            ComponentReplenishments componentReplenishmentsBrowse, RecommendationLocations recommendationLocationsBrowse,
            ReplenishmentRules replenishmentRulesBrowse)
            : base(optionsConfigurationService, stockAddBrowseObjectsParams)
        {
            // These null checks run only after the base constructor has finished, so a null browse
            // is reported after the base has been built.
            if (componentReplenishmentsBrowse == null) throw new ArgumentNullException("componentReplenishmentsBrowse");
            if (recommendationLocationsBrowse == null) throw new ArgumentNullException("recommendationLocationsBrowse");
            if (replenishmentRulesBrowse == null) throw new ArgumentNullException("replenishmentRulesBrowse");

            ComponentReplenishmentsBrowse = componentReplenishmentsBrowse;
            RecommendationLocationsBrowse = recommendationLocationsBrowse;
            ReplenishmentRulesBrowse = replenishmentRulesBrowse;
        }

        /// <summary>
        /// Private properties set once in the constructor and read only by AddBrowseObjects.
        /// </summary>
        ComponentReplenishments ComponentReplenishmentsBrowse { get; set; }
        RecommendationLocations RecommendationLocationsBrowse { get; set; }
        ReplenishmentRules ReplenishmentRulesBrowse { get; set; }

        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // Runs first, so the three assignments below come later and replace anything the base
            // put on the same entries.
            base.AddBrowseObjects(exMetaDataList);

            // Each lookup is keyed on a StockDto.ManufacturingDTO property path. The replenishment
            // location field receives the component-replenishments browse.
            FindItem<StockDto>(x => x.ManufacturingDTO.RecommendationLocation, exMetaDataList).BrowseObject = RecommendationLocationsBrowse;
            FindItem<StockDto>(x => x.ManufacturingDTO.ReplenishmentLocation, exMetaDataList).BrowseObject = ComponentReplenishmentsBrowse;
            FindItem<StockDto>(x => x.ManufacturingDTO.MrpReplenishmentRulesType, exMetaDataList).BrowseObject = ReplenishmentRulesBrowse;
        }
    }
}
