// Stand-in for the Sage 200 SDK (not the real SDK): the stock members that the stock, stock
// transfer, manufacturing and price band server parts (072, 073, 061, 065) call and the shared
// stand-in lacks.
using System;
using System.Linq;
using Sage.Accounting.TaxModule;
using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.Stock
{
    public partial class ProductGroup
    {
        // The traceability defaults a new item of the group takes, kept as the group's columns.
        public virtual bool SaleFromSingleBatch { get; set; }
        public virtual bool AllowDuplicateNumbers { get; set; }
        public virtual bool UsesAlternativeRef { get; set; }
        public virtual bool UsesUseByDate { get; set; }
        public virtual bool UsesSellByDate { get; set; }
        public virtual bool SellQuantsUseMultUnits { get; set; }
    }

    public partial class StockItem
    {
        /// <summary>When the item was last saved.</summary>
        public virtual DateTime DateTimeUpdated { get; set; }

        /// <summary>A new item saved without a tax code takes the standard rate (code 1), as Sage
        /// fills in the default tax code of a new item; every save stamps the time.</summary>
        protected internal override void OnSaving()
        {
            if (TaxCodeDbKey == null || TaxCodeDbKey.IsNull)
                TaxCodeDbKey = Key(new TaxCodes().FirstOrDefault(t => t.Code == 1));
            DateTimeUpdated = DateTime.Now;
            base.OnSaving();
        }

        /// <summary>A new item starts with a base and a stock unit of measure, both of the
        /// company's first unit (which its unit names then give), saved with the item.</summary>
        private StockItemUnitUOMTypes DefaultUnits(StockItemUnitUOMTypes units)
        {
            if (IsNew && units.Count == 0)
            {
                var unit = new Units().FirstOrDefault();
                units.Add(new StockItemUnitUOMType { UnitOfMeasureType = UnitTypeEnum.Base, PendingUnit = new StockItemUnit { Unit = unit } });
                units.Add(new StockItemUnitUOMType { UnitOfMeasureType = UnitTypeEnum.Stock, PendingUnit = new StockItemUnit { Unit = unit } });
                BaseUnitName = StockUnitName = unit?.Name;
            }
            return units;
        }
    }

    public partial class StockTransaction
    {
        /// <summary>The code of the item moved, kept with the transaction for the transaction
        /// history report.</summary>
        public virtual string StockCode { get; set; }

        protected internal override void OnSaving()
        {
            StockCode = ObjectStoreEngine.Get<StockItem>(ItemID)?.Code;
            base.OnSaving();
        }
    }

    public partial class StockItemUnitUOMType
    {
        /// <summary>The item unit of a type not saved yet; saved with the type.</summary>
        internal StockItemUnit PendingUnit;

        protected internal override void OnSaving()
        {
            if (PendingUnit != null)
            {
                if (PendingUnit.IsNew)
                {
                    PendingUnit.ItemID = ItemID;
                    PendingUnit.Update();
                }
                StockItemUnitDbKey = Key(PendingUnit);
                PendingUnit = null;
            }
            base.OnSaving();
        }
    }
}

namespace Sage.Accounting.Stock
{
    public partial class TraceableGoodsOutAdjustment
    {
        /// <summary>Drops the selection made on the adjustment, so nothing of it is posted.</summary>
        public void DiscardAllChanges()
        {
            foreach (var item in AdjustmentItems)
            {
                item.IsSelected = false;
                item.Quantity = 0;
            }
            ActivityQuantity = 0;
        }
    }
}

namespace Sage.Manufacturing.BusinessObjects.Stock
{
    public partial class MseStockItem
    {
        /// <summary>Manufacturing settings saved under a stock code are linked to that stock item.</summary>
        protected internal override void OnSaving()
        {
            if ((AccountsStockItemID == null || AccountsStockItemID.IsNull) && !string.IsNullOrEmpty(StockCode))
                AccountsStockItemID = Key(new Sage.Accounting.Stock.StockItems()[StockCode]);
            base.OnSaving();
        }
    }
}

namespace Sage.Accounting.Stock.Views
{
    public partial class WarehouseStockItemView
    {
        public virtual string Code => StockItem?.Code;
    }

    public partial class StockItemTypeView
    {
        private ProductGroup Group => ObjectStoreEngine.Get<StockItem>(Item)?.ProductGroup;

        // The item's product group settings the price book filters items on.
        public virtual bool DoItemsUseMarkup => Group?.DoItemsUseMarkup ?? false;
        public virtual bool ThisIsTheSOPProductGroup => Group?.ThisIsTheSOPProductGroup ?? false;
    }
}

namespace Sage.Accounting.PriceBook
{
    public partial class StockItemPrice
    {
        /// <summary>Writes the price as a new record, also when the object already holds one it
        /// added before (a band's prices are added through one object).</summary>
        public override void AddNew()
        {
            if (IsStored) PrimaryKey.ValueRaw = null;
            base.AddNew();
        }
    }
}

namespace Sage.MMS.View.Data.Stock
{
    public partial class StockItemsView
    {
        private Sage.Accounting.Stock.ProductGroup Group => ObjectStoreEngine.Get<Sage.Accounting.Stock.ProductGroup>(ProductGroupDbKey);

        /// <summary>The costing method of the item's product group, as the stock list names it.</summary>
        [MetaDataField(IsTransient = true)]
        public virtual string CostingMethodName
        {
            get
            {
                switch (Group?.CostingMethod)
                {
                    case Sage.Accounting.Stock.CostingMethodTypeEnum.Standard: return "Standard";
                    case Sage.Accounting.Stock.CostingMethodTypeEnum.Weighted: return "Average";
                    case null: return null;
                    default: return Group.CostingMethod.ToString();
                }
            }
        }

        [MetaDataField(IsTransient = true)]
        public virtual string StockItemStatusName => ((Sage.Accounting.Stock.StockItemStatusEnum)StockItemStatus).ToString();
    }
}
