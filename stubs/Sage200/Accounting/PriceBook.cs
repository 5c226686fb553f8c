// Stand-in for the Sage 200 SDK (not the real SDK): Sage.Accounting.PriceBook - price bands and
// the stock item prices in them, the customers a band applies to, and discount groups.
using System;
using System.Collections.Generic;
using System.Linq;
using Sage.Accounting.Exceptions;
using Sage.Accounting.SystemManager;
using Sage.Common.Data;
using Sage.Common.DataAccess;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;

namespace Sage.Accounting.PriceBook
{
    public enum PriceBandTypeEnum
    {
        Universal = 0,
        Limited = 1,
    }

    public enum DiscountOrSurchargeTypeEnum { Discount = 0, Surcharge = 1 }
    public enum DiscountTypeEnum { Percentage = 0, Value = 1 }

    [PersistentObject(TableName = "PriceBand")]
    public partial class PersistentPriceBand : PersistableBusinessObject
    {
        [Alias("PriceBandID", "PriceBandDbKey")]
        public virtual DbKey PriceBand => PrimaryKey.GetDbKey();
    }

    public partial class PriceBand : PersistentPriceBand
    {
        private StockItemPrices _prices;
        public virtual string Name { get; set; }
        public virtual string Description { get; set; }
        public virtual PriceBandTypeEnum PriceBandType { get; set; }
        public virtual bool ThisIsTheStandardBand { get; set; }
        public virtual bool IsActive { get; set; } = true;
        public virtual bool IsTimeBased { get; set; }
        public virtual DateTime ActiveDateTimeFrom { get; set; }
        public virtual DateTime ActiveDateTimeTo { get; set; }
        public virtual DbKey CurrencyDbKey { get; set; }
        [MetaDataField(IsTransient = true)]
        public virtual bool OkToContineDeletion { get; set; }

        public virtual FinancialCurrency Currency
        {
            get => Link<FinancialCurrency>(CurrencyDbKey) ?? FinancialCurrencyFactory.Factory.GetBaseCurrency();
            set => CurrencyDbKey = Key(value);
        }

        public virtual StockItemPrices StockItemPrices => ChildList(ref _prices, "PriceBandDbKey");

        /// <summary>The customers whose accounts use the band.</summary>
        public virtual PriceBookCustomers Customers
        {
            get
            {
                var c = new PriceBookCustomers();
                c.Query.Filters.Add(new Filter("PriceBandDbKey", IsStored ? PriceBand : new DbKey(-1)));
                return c;
            }
        }

        public virtual void AddCustomer(PriceBookCustomer customer)
        {
            customer.PriceBand = this;
            customer.Update();
        }

        public virtual void RemoveCustomer(PriceBookCustomer customer)
        {
            customer.PriceBand = null;
            customer.Update();
        }

        protected internal override void OnDeleting()
        {
            if (ThisIsTheStandardBand) throw new SageAccountingException("The standard price band cannot be deleted.");
            foreach (var p in StockItemPrices.ToList()) p.Delete();
        }
    }

    public partial class PriceBands : PersistentObjectCollection<PriceBand>
    {
        /// <summary>The company's standard price band.</summary>
        public static PriceBand ReturnStandardBand() => new PriceBands().FirstOrDefault(b => b.ThisIsTheStandardBand);
    }

    /// <summary>The price of a stock item in a price band.</summary>
    [PersistentObject(TableName = "StockItemPrice")]
    public partial class StockItemPrice : PersistableBusinessObject
    {
        [Alias("ItemID", "Item")]
        public virtual DbKey ItemDbKey { get; set; }
        [Alias("PriceBandID", "PriceBand")]
        public virtual DbKey PriceBandDbKey { get; set; }
        public virtual decimal Price { get; set; }
        public virtual bool UseStandard { get; set; }

        public virtual Stock.StockItem Item => Link<Stock.StockItem>(ItemDbKey);

        public virtual PriceBand PriceBand
        {
            get => Link<PriceBand>(PriceBandDbKey);
            set => PriceBandDbKey = Key(value);
        }

        protected internal override void OnSaving()
        {
            if (IsNew && new StockItemPrices().Any(p => p.ItemDbKey == ItemDbKey && p.PriceBandDbKey == PriceBandDbKey))
                throw new DuplicateKeyException("The item already has a price in the band.");
            if (Price == 0 && !UseStandard)
                Application.AllowableWarnings.Raise(this, new PriceStructureStockItemFreeOfChargeException("The item would be free of charge in the band."));
        }
    }

    public partial class StockItemPrices : PersistentObjectCollection<StockItemPrice>
    {
        /// <summary>Saves every price in the collection.</summary>
        public virtual void Update()
        {
            foreach (var p in this) p.Update();
        }
    }

    /// <summary>A customer account as the price book sees it.</summary>
    [PersistentObject(TableName = "SLCustomerAccount")]
    public partial class PriceBookCustomer : PersistableBusinessObject
    {
        public virtual string Reference { get; set; }
        public virtual string Name { get; set; }
        public virtual DbKey PriceBandDbKey { get; set; }
        public virtual DbKey CurrencyDbKey { get; set; }

        public virtual FinancialCurrency Currency => Link<FinancialCurrency>(CurrencyDbKey) ?? FinancialCurrencyFactory.Factory.GetBaseCurrency();

        public virtual PriceBand PriceBand
        {
            get => Link<PriceBand>(PriceBandDbKey);
            set => PriceBandDbKey = Key(value);
        }
    }

    public partial class PriceBookCustomers : PersistentObjectCollection<PriceBookCustomer>
    {
    }

    [PersistentObject(TableName = "CustomerDiscountGroup")]
    public partial class PersistentCustomerDiscountGroup : PersistableBusinessObject
    {
        [Alias("CustomerDiscountGroupID")]
        public virtual DbKey CustomerDiscountGroup => PrimaryKey.GetDbKey();
    }

    public partial class CustomerDiscountGroup : PersistentCustomerDiscountGroup
    {
        private CustStockItemDiscounts _discounts;

        public virtual string Name { get; set; }
        public virtual string Description { get; set; }
        public virtual CustStockItemDiscounts StockItemDiscounts => ChildList(ref _discounts, "CustomerDiscountGroupID");
    }

    public partial class CustomerDiscountGroups : PersistentObjectCollection<CustomerDiscountGroup>
    {
    }

    [PersistentObject(TableName = "CustStockItemDiscount")]
    public partial class CustStockItemDiscount : PersistableBusinessObject
    {
        public virtual DbKey CustomerDiscountGroupID { get; set; }
        public virtual DbKey StockItemDiscountID { get; set; }
        public virtual StockItemDiscount Discount => Link<StockItemDiscount>(StockItemDiscountID);
    }

    public partial class CustStockItemDiscounts : PersistentObjectCollection<CustStockItemDiscount>
    {
    }

    [PersistentObject(TableName = "StockItemDiscount")]
    public partial class StockItemDiscount : PersistableBusinessObject
    {
        private StockItemQtyDiscBreaks _breaks;

        public virtual string Name { get; set; }
        public virtual DbKey ItemID { get; set; }
        public virtual DiscountTypeEnum DiscountType { get; set; }
        public virtual bool FlatRateUsed { get; set; }
        public virtual decimal FlatRateValue { get; set; }

        public virtual Stock.StockItem StockItem
        {
            get => Link<Stock.StockItem>(ItemID);
            set => ItemID = Key(value);
        }

        public virtual StockItemQtyDiscBreaks QuantityBreaks => ChildList(ref _breaks, "StockItemDiscountID");
    }

    public partial class StockItemDiscounts : PersistentObjectCollection<StockItemDiscount>
    {
    }

    [PersistentObject(TableName = "ProductGroupDiscount")]
    public partial class ProductGroupDiscount : PersistableBusinessObject
    {
        private StockItemQtyDiscBreaks _breaks;

        public virtual DbKey ProductGroupID { get; set; }

        public virtual Stock.ProductGroup ProductGroup
        {
            get => Link<Stock.ProductGroup>(ProductGroupID);
            set => ProductGroupID = Key(value);
        }

        public virtual StockItemQtyDiscBreaks QuantityBreaks => ChildList(ref _breaks, "ProductGroupDiscountID");
    }

    public partial class ProductGroupDiscounts : PersistentObjectCollection<ProductGroupDiscount>
    {
    }

    [PersistentObject(TableName = "StockItemQtyDiscBreak")]
    public partial class StockItemQtyDiscBreak : PersistableBusinessObject
    {
        public virtual DbKey StockItemDiscountID { get; set; }
        public virtual DbKey ProductGroupDiscountID { get; set; }
        public virtual decimal QuantityMoreThan { get; set; }
        public virtual decimal DiscountValue { get; set; }
        public virtual decimal DiscountPercentValue { get; set; }
        public virtual decimal DiscountAmountValue { get; set; }
        public virtual decimal DiscountValuePercentage { get; set; }
    }

    public partial class StockItemQtyDiscBreaks : PersistentObjectCollection<StockItemQtyDiscBreak>
    {
    }

    [PersistentObject(TableName = "OrderValueDiscount")]
    public partial class PersistentOrderValueDiscount : PersistableBusinessObject
    {
        [Alias("OrderValueDiscountID")]
        public virtual DbKey OrderValueDiscount => PrimaryKey.GetDbKey();
    }

    public partial class OrderValueDiscount : PersistentOrderValueDiscount
    {
        public virtual string Name { get; set; }
        public virtual string Description { get; set; }
        public virtual DbKey CurrencyDbKey { get; set; }
        public virtual FinancialCurrency Currency => Link<FinancialCurrency>(CurrencyDbKey) ?? FinancialCurrencyFactory.Factory.GetBaseCurrency();
    }

    public partial class OrderValueDiscounts : PersistentObjectCollection<OrderValueDiscount>
    {
    }

    [PersistentObject(TableName = "PriceBookSetting")]
    public partial class PriceBookSetting : PersistableBusinessObject
    {
        public virtual bool UseLimitedPriceBands { get; set; }
    }

    public partial class PriceBookSettingFactory : ObjectFactory<PriceBookSettingFactory, PriceBookSetting>
    {
        public virtual PriceBookSetting Fetch() => Settings.Single<PriceBookSetting>();
    }

    /// <summary>Where the prices of a new universal band start from.</summary>
    public enum NewSellingPriceTerms { PriceUnchanged = 0, StandardPrice = 1, CopyPrices = 2 }
}

namespace Sage.Accounting.PriceBook.Views
{
    /// <summary>A stock item's price in a band, with the item's code and name.</summary>
    [PersistentObject(TableName = "StockItemPrice")]
    public partial class StockItemStockItemPriceView : View
    {
        [Alias("ItemID")]
        public virtual DbKey ItemDbKey { get; set; }
        [Alias("PriceBandID")]
        public virtual DbKey PriceBandDbKey { get; set; }
        public virtual decimal Price { get; set; }
        public virtual bool UseStandard { get; set; }

        private Stock.StockItem Item => ObjectStoreEngine.Get<Stock.StockItem>(ItemDbKey);
        [Alias("StockItemCode")]
        public virtual string Code => Item?.Code;
        public virtual string Name => Item?.Name;
        public virtual string StockUnitName => Item?.StockUnitName;
        public virtual StockItemPrice StockItemPrice => ObjectStoreEngine.Get<StockItemPrice>(PrimaryKey.GetDbKey());
    }

    public partial class StockItemStockItemPriceViews : PersistentObjectCollection<StockItemStockItemPriceView>
    {
    }
}
