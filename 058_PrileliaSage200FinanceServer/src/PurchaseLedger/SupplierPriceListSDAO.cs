/*
 * Reads purchase ledger supplier records and their stock item supplier links from Sage, and maps
 * them into transfer objects for price list screens. GetSupplierStockItem is the main path. It
 * resolves the supplier by account reference, loads every stock item supplier link for that
 * supplier, keeps only the items matching the requested codes, and converts each kept item through
 * CreateStockItemSupplierDTO. Lead time units go out as TimeUnitEnum names with a fixed prefix
 * removed, and FindLeadTimeUnit adds that prefix back when parsing. The explicit interface members
 * only forward to the public ones, so both routes give the same result.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.PriceList;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.PurchaseLedger;
using Sage.Accounting.Stock;
using Sage.ObjectStore;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Sage200.Finance.Server.PurchaseLedger
{
    public class SupplierPriceListSDAO : SageDAOBase, ISupplierPriceListSDAO
    {
        /// <summary>
        /// This text is removed from TimeUnitEnum member names for display and prepended again when
        /// parsing. GetLeadTimeUnits, CreateStockItemSupplierDTO and FindLeadTimeUnit all depend on
        /// it staying the same.
        /// </summary>
        private const string LeadTimeUnitReplacement = "EnumTimeUnit";

        public SupplierPriceListSDAO(IDAOServiceAggregate daoServiceAggregate) : base(daoServiceAggregate)
        {
        }

        internal List<CodeAndNameDTO> GetLeadTimeUnits()
        {
            // Code and name are both set to the stripped member name. For example, a member named
            // EnumTimeUnitX becomes X in both fields.
            return Enum.GetNames(typeof(TimeUnitEnum)).Select(name => new CodeAndNameDTO(name.Replace(LeadTimeUnitReplacement, string.Empty), name.Replace(LeadTimeUnitReplacement, string.Empty))).ToList();
        }

        List<CodeAndNameDTO> ISupplierPriceListSDAO.GetLeadTimeUnits()
        {
            return GetLeadTimeUnits();
        }

        public List<CodeAndNameDTO> GetPriceSource()
        {
            // The code is the enum's integer value as text and the name is the member name. Only
            // these two pricing sources are offered.
            return new List<CodeAndNameDTO>
            {
                new CodeAndNameDTO(((int)PricingSourceEnum.LastBuyingPrice).ToString(), PricingSourceEnum.LastBuyingPrice.ToString()), 
                new CodeAndNameDTO(((int)PricingSourceEnum.ListPrice).ToString(), PricingSourceEnum.ListPrice.ToString())
            };
        }

        List<CodeAndNameDTO> ISupplierPriceListSDAO.GetPriceSource()
        {
            return GetPriceSource();
        }

        public List<SupplierPriceListDTO> GetSupplierStockItems(List<SupplierStockItemsFetchDTO> suppliersStockItemsFetchDTO)
        {
            // Results keep the input order, one per request. Because each request goes through
            // GetSupplierStockItem, one bad account reference throws and aborts the whole batch.
            if (suppliersStockItemsFetchDTO == null)
            {
                throw new ArgumentNullException("suppliersStockItemsFetchDTO");
            }

            return suppliersStockItemsFetchDTO.Select(s => GetSupplierStockItem(s)).ToList();
        }

        List<SupplierPriceListDTO> ISupplierPriceListSDAO.GetSupplierStockItems(List<SupplierStockItemsFetchDTO> suppliersStockItemsFetchDTO)
        {
            return GetSupplierStockItems(suppliersStockItemsFetchDTO);
        }

        public object FindLeadTimeUnit(string leadTimeUnit)
        {
            // Blank input, or text that names no member, gives null. Otherwise the boxed
            // TimeUnitEnum value is returned.
            if (string.IsNullOrWhiteSpace(leadTimeUnit))
            {
                return null;
            }

            TimeUnitEnum leadTimeUnitEnum;
            // Parsing ignores case and adds the prefix first, so it accepts the stripped names
            // that GetLeadTimeUnits produces.
            return Enum.TryParse(LeadTimeUnitReplacement + leadTimeUnit, true, out leadTimeUnitEnum) ? (object)leadTimeUnitEnum : null;
        }

        public SupplierPriceListDTO GetSupplierStockItem(SupplierStockItemsFetchDTO supplierStockItemsFetchDTO)
        {
            // A null request or a blank account reference throws before any lookup.
            if (supplierStockItemsFetchDTO == null || string.IsNullOrWhiteSpace(supplierStockItemsFetchDTO.AccountReference))
            {
                throw new Exception("Account reference required.");
            }

            var supplier = FindSupplier(supplierStockItemsFetchDTO.AccountReference);
            // FindSupplier passes back whatever the query's First gives. A null result here is
            // treated as an unknown reference.
            if (supplier == null)
            {
                throw new Exception(string.Format("Invalid account reference : {0}", supplierStockItemsFetchDTO.AccountReference));
            }

            var supplierPriceList = new SupplierPriceListDTO();
            supplierPriceList.AccountReference = supplier.Reference;
            supplierPriceList.ShortName = supplier.ShortName;
            supplierPriceList.Name = supplier.Name;
            supplierPriceList.SourceId = supplierStockItemsFetchDTO.SourceId;

            // This looks the supplier up again by reference inside FindStockItemSupplier, rather
            // than reusing the supplier found above.
            var stockItemSuppliers = FindStockItemSupplier(supplierStockItemsFetchDTO.AccountReference);
            foreach (StockItemSupplier stockItemSupplier in stockItemSuppliers)
            {
                // Take value in temp variable to fix issue around modified closures
                var tempItemcode = stockItemSupplier.Item.Code;
                var tempSupplierStockCode = stockItemSupplier.SupplierStockCode;
                StockItemFetchDTO stockItemSupplierSourceId;

                //filter for the requested stock codes
                stockItemSupplierSourceId = supplierStockItemsFetchDTO.StockOrSupplierStockCodes.AsParallel().AsOrdered().Where(x =>
                        string.IsNullOrWhiteSpace(x.StockCode) || (x.StockCode ?? "") == (tempItemcode ?? "") || (x.StockCode ?? "") == (tempSupplierStockCode ?? ""))
                    .FirstOrDefault();

                // When codes were requested but none match, the item is left out. When no codes
                // were requested at all, every item is included and SourceId keeps its default.
                if (stockItemSupplierSourceId != null || supplierStockItemsFetchDTO.StockOrSupplierStockCodes.Count == 0)
                {
                    var itemSupplierDTO = CreateStockItemSupplierDTO(stockItemSupplier);
                    if (stockItemSupplierSourceId != null)
                            itemSupplierDTO.SourceId = stockItemSupplierSourceId.SourceId;

                    supplierPriceList.StockItemSupplierList.Add(itemSupplierDTO);
                }
            }

            return supplierPriceList;
        }

        SupplierPriceListDTO ISupplierPriceListSDAO.GetSupplierStockItem(SupplierStockItemsFetchDTO supplierStockItemsFetchDTO)
        {
            return GetSupplierStockItem(supplierStockItemsFetchDTO);
        }

        private StockItemSupplierDTO CreateStockItemSupplierDTO(StockItemSupplier stockItemSupplier)
        {
            if (stockItemSupplier == null)
            {
                return null;
            }

            var stockItemSupplierDTO = new StockItemSupplierDTO();
            stockItemSupplierDTO.Supplier = stockItemSupplier.Supplier.Reference;
            stockItemSupplierDTO.StockItemCode = stockItemSupplier.Item.Code;
            stockItemSupplierDTO.StockName = stockItemSupplier.Item.Name;
            stockItemSupplierDTO.SupplierStockCode = stockItemSupplier.SupplierStockCode;
            stockItemSupplierDTO.UsualOrderQuantity = stockItemSupplier.UsualOrderQuantity;
            stockItemSupplierDTO.MinimumOrderQuantity = stockItemSupplier.MinimumOrderQuantity;
            stockItemSupplierDTO.LeadTime = stockItemSupplier.LeadTime;
            // The stored enum value becomes its member name with the prefix removed, which matches
            // the codes from GetLeadTimeUnits.
            stockItemSupplierDTO.LeadTimeUnit = Enum.GetName(typeof(TimeUnitEnum), stockItemSupplier.LeadTimeUnit).Replace(LeadTimeUnitReplacement, string.Empty);
            stockItemSupplierDTO.LandedCostsPercentage = stockItemSupplier.LandedCostsPercentage;
            stockItemSupplierDTO.LandedCostsValue = stockItemSupplier.LandedCostsValue;
            stockItemSupplierDTO.OrderHistory.LastOrderPrice = stockItemSupplier.LastBuyingPrice;
            stockItemSupplierDTO.OrderHistory.QuantityYearToDate = stockItemSupplier.OrderQuantityYTD;
            stockItemSupplierDTO.OrderHistory.ValueYearToDate = stockItemSupplier.OrderValueYTD;
            stockItemSupplierDTO.OrderHistory.LastOrderDate = GetDateValue(stockItemSupplier.DateLastOrder);
            stockItemSupplierDTO.OrderHistory.LastOrderQuantity = stockItemSupplier.LastOrderQuantity;
            stockItemSupplierDTO.OrderHistory.CurrentlyOnOrder = stockItemSupplier.QuantityOnOrder;
            // Any pricing source other than these two leaves PriceSource at its default value.
            if (stockItemSupplier.PricingSource == PricingSourceEnum.LastBuyingPrice)
            {
                stockItemSupplierDTO.PriceSource = "LastBuyingPrice";
            }
            else if (stockItemSupplier.PricingSource == PricingSourceEnum.ListPrice)
            {
                stockItemSupplierDTO.PriceSource = "ListPrice";
            }

            stockItemSupplierDTO.ListPrice = stockItemSupplier.ListPrice;
            stockItemSupplierDTO.ListPriceExpiryDate = GetDateValue(stockItemSupplier.ListPriceExpiryDate);
            return stockItemSupplierDTO;
        }

        private DateTime? GetDateValue(DateTime value)
        {
            // DateTime.MinValue stands for "no date" and is returned as null, so empty last order
            // or expiry dates reach the DTO as null.
            if (value.Equals(DateTime.MinValue))
            {
                return null;
            }
            else
            {
                return value;
            }
        }

        public virtual StockItems FilterStocks()
        {
            // The collection is only set up with a sort on Code; Find is not called, so the caller
            // runs the query.
            var stockItems = new StockItems();
            stockItems.Query.Sorts.Add(new Sort("Code", true));
            return stockItems;
        }

        public StockItem FindStock(string code)
        {
            var stockItems = new StockItems();
            stockItems.Query.Filters.Add(new Filter("Code", code));
            stockItems.Find();
            // Returns null when no stock item has this code, otherwise the first match.
            return stockItems.IsEmpty ? null : stockItems.First;
        }

        public Supplier FindSupplier(string accountReference)
        {
            var supplier = Sage.Accounting.PurchaseLedger.SuppliersFactory.Factory.CreateNew();
            supplier.Query.Filters.Add(new Filter("Reference", accountReference));
            supplier.Find();
            return supplier.First;
        }

        Supplier ISupplierPriceListSDAO.FindSupplier(string accountReference)
        {
            return FindSupplier(accountReference);
        }

        public StockItemSuppliers FindStockItemSupplier(string accountReference)
        {
            var stockItemSuppliers = new StockItemSuppliers();
            // The filter takes the Supplier object itself as the SupplierDbKey value, resolved
            // again by reference.
            stockItemSuppliers.Query.Filters.Add(new Filter("SupplierDbKey", FindSupplier(accountReference)));
            stockItemSuppliers.Find();
            return stockItemSuppliers;
        }

        StockItemSuppliers ISupplierPriceListSDAO.FindStockItemSupplier(string accountReference)
        {
            return FindStockItemSupplier(accountReference);
        }

        //  Returns a null list of objects.
        public List<object> SupplierPriceListByFieldsAsObjects(BrowseGetDataArgs dataArgs)
        {
            return null;
        }
    }
}
