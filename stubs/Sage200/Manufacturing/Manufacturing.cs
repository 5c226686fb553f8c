// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Manufacturing.BusinessObjects - the
// manufacturing settings of stock items and warehouse items.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Stock;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Manufacturing.BusinessObjects.Stock
{
    public enum BomStockItemType { NormalStockItem = 0, Manufactured = 1, StockBom = 2, Phantom = 3, Stocked = 4, Purchased = 5, Subcontract = 6, Requirement = 7 }

    /// <summary>The manufacturing settings of a stock item.</summary>
    [PersistentObject(TableName = "MseStockItem")]
    public partial class MseStockItem : PersistableBusinessObject
    {
        private PersistentObjectCollection<MseWarehouseItem> _warehouses;

        [Alias("ItemID")]
        public virtual DbKey AccountsStockItemID { get; set; }
        public virtual string StockCode { get; set; }
        public virtual BomStockItemType BomStockItemType { get; set; }
        public virtual int AggregateDays { get; set; }
        public virtual bool ApplyReorderLevelAfterMaximum { get; set; }
        public virtual bool BuiltBoughtDefaultMake { get; set; }
        public virtual bool BulkIssue { get; set; }
        public virtual bool CanCancelPurchaseOrders { get; set; }
        public virtual bool CanCancelWorksOrders { get; set; }
        public virtual decimal MrpReplenishmentMultipleValue { get; set; }
        public virtual MrpReplenishmentRulesType MrpReplenishmentRulesType { get; set; }
        public virtual short ReplenishmentHorizonDays { get; set; }
        public virtual decimal ScrapPercent { get; set; }
        public virtual bool Linked { get; set; }
        public virtual bool UseDemandWarehouse { get; set; }
        public virtual bool UseWOCompletionWarehouse { get; set; }
        public virtual decimal WorksOrderBatchMinQty { get; set; }
        public virtual decimal WorksOrderBatchMaxQty { get; set; }
        public virtual DbKey CostHeadingDbKey { get; set; }

        public virtual CostHeading CostHeading
        {
            get => Link<CostHeading>(CostHeadingDbKey) ?? new CostHeading();
            set => CostHeadingDbKey = Key(value);
        }

        public virtual MseStockItem StockItem => this;
        public virtual Sage.Accounting.Stock.StockItem AccountsStockItem => Link<Sage.Accounting.Stock.StockItem>(AccountsStockItemID);
        public virtual IList<MseWarehouseItem> MseWarehouseItems => ChildList(ref _warehouses, "MseStockItemID").ToList();

        public virtual MseWarehouseItem DefaultWorksOrderWarehouseItem
        {
            get => MseWarehouseItems.FirstOrDefault(w => w.IsDefaultWorksOrderWarehouse) ?? new MseWarehouseItem();
            set
            {
                foreach (var w in ChildList(ref _warehouses, "MseStockItemID")) w.IsDefaultWorksOrderWarehouse = false;
                if (value == null) return;
                value.IsDefaultWorksOrderWarehouse = true;
                ChildList(ref _warehouses, "MseStockItemID").Add(value);
            }
        }
    }

    [PersistentObject(TableName = "MseWarehouseItem")]
    public partial class MseWarehouseItem : PersistableBusinessObject
    {
        public virtual DbKey MseStockItemID { get; set; }
        public virtual DbKey WarehouseItemDbKey { get; set; }
        public virtual bool IsDefaultWorksOrderWarehouse { get; set; }
        public virtual string WarehouseName => Link<WarehouseItem>(WarehouseItemDbKey)?.WarehouseName;
    }
}

namespace Sage.Manufacturing.BusinessObjects.Stock.Factories
{
    public partial class MseStockItemFactory : ObjectFactory<MseStockItemFactory, MseStockItem>
    {
        /// <summary>The manufacturing settings of the stock item with the key (new ones when
        /// the item has none yet).</summary>
        public override MseStockItem Fetch(DbKey itemKey) =>
            new PersistentObjectCollection<MseStockItem>().FirstOrDefault(m => m.AccountsStockItemID == itemKey) ?? new MseStockItem { AccountsStockItemID = itemKey };

        /// <summary>The manufacturing settings of the stock item with the code.</summary>
        public virtual MseStockItem Fetch(string stockCode)
        {
            var item = new Sage.Accounting.Stock.StockItems().FirstOrDefault(s => string.Equals(s.Code, stockCode, StringComparison.OrdinalIgnoreCase));
            return item == null ? null : Fetch(item.Item);
        }
    }

    public partial class MseWarehouseItemFactory : ObjectFactory<MseWarehouseItemFactory, MseWarehouseItem>
    {
    }
}

namespace Sage.Manufacturing.BusinessObjects.Stock.Factories
{
    public partial class CostHeadingCollectionFactory : CollectionFactory<CostHeadingCollectionFactory, Sage.Accounting.Stock.CostHeadings>
    {
    }

    public partial class MseProductGroupCollectionFactory : CollectionFactory<MseProductGroupCollectionFactory, MseProductGroups>
    {
    }
}

namespace Sage.Manufacturing.BusinessObjects.Stock
{
    /// <summary>The manufacturing settings of a product group.</summary>
    [PersistentObject(TableName = "ProductGroup")]
    public partial class MseProductGroup : PersistableBusinessObject
    {
        [Alias("ProductGroupID")]
        public virtual DbKey ProductGroupID => PrimaryKey.GetDbKey();
        public virtual DbKey CostHeadingDbKey { get; set; }
        public virtual CostHeading CostHeading => Link<CostHeading>(CostHeadingDbKey);
    }

    public partial class MseProductGroups : PersistentObjectCollection<MseProductGroup>
    {
    }
}
