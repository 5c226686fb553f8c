/*
 * Groups the manufacturing-related stock validators behind the BOM/manufacturing switch that the
 * base class provides. The constructor receives each validator and stores it in a public, settable
 * property. The Validators list is then assembled from those properties, so the group's validation
 * runs that list.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;

namespace Prilelia.Sage200.Stock.Server.Validation.Manufacturing
{
    public class ManufacturingValidatorsGroup: ManufacturingBaseValidatorsGroup
    {
        public ManufacturingValidatorsGroup(StockItemManufacturingValidator stockItemManufacturingValidator,
            CostHeadingValidator costHeadingValidator, ProcessingValidator processingValidator, MinimumOrderBatchQuantityValidator minimumOrderBatchQuantityValidator,
            DefaultWarehouseValidator defaultWarehouseValidator, BOMOptionValidator bomOptionValidator, 
            IStockSystemValuesProvider stockSystemValuesProvider) : base(stockSystemValuesProvider)
        {
            StockItemManufacturingValidator = stockItemManufacturingValidator;
            CostHeadingValidator = costHeadingValidator;
            ProcessingValidator = processingValidator;
            MinimumOrderBatchQuantityValidator = minimumOrderBatchQuantityValidator;
            DefaultWarehouseValidator = defaultWarehouseValidator;
            BOMOptionValidator = bomOptionValidator;
        }

        public StockItemManufacturingValidator StockItemManufacturingValidator { get; set; }
        public CostHeadingValidator CostHeadingValidator { get; set; }
        public ProcessingValidator ProcessingValidator { get; set; }
        public MinimumOrderBatchQuantityValidator MinimumOrderBatchQuantityValidator { get; set; }
        public DefaultWarehouseValidator DefaultWarehouseValidator { get; set; }
        public BOMOptionValidator BOMOptionValidator { get; set; }

        /// <summary>
        /// A new list is built on each read, so a validator swapped in through its property after
        /// construction is picked up on the next read. The order here (stock item manufacturing,
        /// cost heading, BOM option, default warehouse, processing, minimum order batch quantity)
        /// differs from the constructor's parameter order.
        /// </summary>
        protected override List<IDTOValidator> Validators
        {
            get
            {
                return new List<IDTOValidator> { StockItemManufacturingValidator, CostHeadingValidator, BOMOptionValidator,
                  DefaultWarehouseValidator,ProcessingValidator, MinimumOrderBatchQuantityValidator};
            }
        }
    }
}
