/*
 * Shared base classes for order services and their data access. OrderServerAPI's list methods
 * first call RegisterInstancesAndReset, then build CodeAndNameDTO lists from enums, units and
 * payment methods, or pass stock queries to the injected IStockSDAO. Tax codes come from the
 * injected ITaxCodesAndTypesSDAO. OrderSDAO supplies lookups for countries, discount or surcharge
 * types, stock units and document status values. It also reads analysis code mappings for the
 * entity class name that each subclass supplies. Enum names are shortened by stripping a fixed
 * prefix on output, and FindDiscountSurcharge adds the prefix back on input.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

using Autofac;
using Autofac.Extras.AggregateService;

using Sage.Common.Data;
using Sage.ObjectStore;
using Sage.ObjectStore.Builder;
using Sage.Utils;
using Sage.Utils.ErrorHandling;

using Prilelia.API.Types.Interfaces;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Server.Stock;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Server.Core;

using Sage.Accounting.Analysis;
using Sage.Accounting.BankStatement;
using Sage.Accounting.Common;
using Sage.Accounting.Exceptions.Common;
using Sage.Accounting.MSV2;
using Sage.Accounting.OrderProcessing;
using Sage.Accounting.PriceBook;
using Sage.Accounting.Sales;
using Sage.Accounting.SOP;
using Sage.Accounting.Stock;
using Sage.Accounting.Stock.Views;
using Sage.Accounting.SystemManager;
using Sage.Accounting.Taxes;
using Sage.Accounting.Workflow;


namespace Prilelia.Sage200.Finance.Server.OrderProcessing
{
    #region Class: OrderServerAPI

    /// <summary>
    /// Abstract order service; subclasses implement the order-specific abstract members listed
    /// below.
    /// </summary>
    [DataContract]
    public abstract class OrderServerAPI : S200BusinessAPI, Prilelia.Sage200.Finance.Types.IOrderAPI
    {
        /// <summary>
        /// Both dependencies are required; the constructor throws if either is null.
        /// </summary>
        protected readonly IStockSDAO StockSDAO;
        protected readonly ITaxCodesAndTypesSDAO TaxCodesAndTypesSDAO;

        #region Methods: Public

        public abstract List<Types.DeliveryAddressDTO> GetAccountAddresses(string name);

        public List<CodeAndNameDTO> GetDiscountAndSurcharge()
        {
            RegisterInstancesAndReset();

            // Each code is the numeric enum value and each name has the prefix removed. A member
            // EnumDiscountOrSurchargeTypeFoo with value 2 becomes code "2", name "Foo".
            return Enum.GetValues(typeof (DiscountOrSurchargeTypeEnum)).Cast<DiscountOrSurchargeTypeEnum>().Select(
                value => new CodeAndNameDTO(value.ToString("D"), 
                    Enum.GetName(typeof (DiscountOrSurchargeTypeEnum), value).Replace("EnumDiscountOrSurchargeType", String.Empty))
                ).ToList();
        }

        public List<CodeAndNameDTO> GetFulfilments()
        {
            RegisterInstancesAndReset();

            // Same shaping as the discount list: numeric value as code, name without the
            // EnumFulfilment prefix.
            return Enum.GetValues(typeof(SOPOrderFulfilmentMethodEnum)).Cast<SOPOrderFulfilmentMethodEnum>().Select(
                value => new CodeAndNameDTO(value.ToString("D"),
                    Enum.GetName(typeof(SOPOrderFulfilmentMethodEnum), value).Replace("EnumFulfilment", String.Empty))
                ).ToList();
        }

        public List<CodeAndNameDTO> GetMeasureUnits()
        {
            RegisterInstancesAndReset();

            // Units carry no code here; only the name is filled and the code is an empty string.
            return new Units().Cast<Unit>().Select(unit => new CodeAndNameDTO(String.Empty, unit.Name)).ToList();
        }

        public List<CodeAndNameDTO> GetPaymentMethods()
        {
            RegisterInstancesAndReset();

            // The SOP ledger's UseCardProcessing setting is passed when building the payment
            // method list. The method name is used as both code and name.
            return new SOPPaymentMethods(SOPLedgerFactory.Factory.Fetch().Setting.UseCardProcessing).Cast<SOPPaymentMethod>()
                    .Select(p => new CodeAndNameDTO(p.Name, p.Name))
                    .ToList();
        }

        public List<CodeAndNameDTO> GetStockItemUnits(string stockCode)
        {
            RegisterInstancesAndReset();

            // A blank or null stock code selects the parameterless overload; otherwise units are
            // limited to that stock item.
            return string.IsNullOrWhiteSpace(stockCode) ? StockSDAO.GetStockUnits() : StockSDAO.GetStockUnits(stockCode);
        }

        public List<StockBrowseDTO> GetStocks()
        {
            RegisterInstancesAndReset();

            return this.StockSDAO.Stocks();
        }

        public List<StockBrowseDTO> GetStockItemDescription(List<string> codes)
        {
            RegisterInstancesAndReset();

            return this.StockSDAO.GetStockItemDescription(codes);
        }

        public List<StockBrowseDTO> PopulateStockItem(List<string> codes)
        {
            RegisterInstancesAndReset();

            List<StockBrowseDTO> list = new List<StockBrowseDTO>();
            // One lookup per code, with results in input order. Passing a null list throws
            // NullReferenceException when the loop starts.
            foreach (string code in codes)
            {
                list.Add(this.StockSDAO.Stock(code));
            }

            return list;
        }

        /// <summary>
        /// Default implementation saves nothing and returns false; subclasses may override it.
        /// </summary>
        public virtual bool SaveAndGeneratorPO(IMainBusinessObject batchDTO)
        {
            return false;
        }

        /// <summary>
        /// Unlike the other public methods, this one does not call RegisterInstancesAndReset. It
        /// returns only tax codes matching TaxCodeFilter.AllInUse.
        /// </summary>
        [CacheResultByCompany]
        public List<TaxCodeDTO> GetTaxCodes()
        {
            return TaxCodesAndTypesSDAO.GetTaxCodes(TaxCodeFilter.AllInUse);
        }

        #endregion
        
        #region Constructor

        /// <summary>
        /// Throws ArgumentNullException for a null stock or tax DAO, so the fields are never null
        /// afterwards.
        /// </summary>
        protected OrderServerAPI(IAPIServiceAggregate apiServiceAggregate, IStockSDAO stockSDAO, ITaxCodesAndTypesSDAO taxCodesAndTypesSDAO) : base(apiServiceAggregate)
        {
            this.StockSDAO = stockSDAO ?? throw new System.ArgumentNullException("stockSDAO");
            this.TaxCodesAndTypesSDAO = taxCodesAndTypesSDAO ?? throw new System.ArgumentNullException("taxCodesAndTypesSDAO");

        }

        #endregion

        #region Methods: Abstract
        public abstract List<CodeAndNameDTO> GetConfirmations();

        public abstract OrderDTO DeleteOrderItems(OrderDTO dto);

        public abstract MainBusinessDTO CalculatePrices(MainBusinessDTO batchDTO);

        public abstract AnalysisCodeDto GetAnalysisCodes(int analysisCodeIndex);

        public abstract List<StockBrowseDTO> GetAdditionalCharges();

        public abstract List<OrderDTO> GetOrdersByDocumentNumbers(List<string> documentNos);

        public abstract List<OrderDTO> GetMainEntityByDocumentNumbers(OrderDataServiceArgs orderDataServiceArgs);

        #endregion
    }

    #endregion

    #region Class: OrderSDAO

    /// <summary>
    /// Abstract data-access base for orders, holding lookups shared by order types.
    /// </summary>
    public abstract class OrderSDAO : SageDAOBase, IOrderSDAO
    {
        private readonly IStockSDAO _stockSDAO;
        /// <summary>
        /// Prefix stripped from document status enum names before they are returned.
        /// </summary>
        public const string DOCUMENT_STATUS_REPLACE = "EnumDocumentStatus";

        public OrderSDAO(Prilelia.Sage200.Types.DAO.IDAOServiceAggregate daoServiceAggregate, IStockSDAO stockSDAO) : base(daoServiceAggregate)
        {
            this._stockSDAO = stockSDAO ?? throw new System.ArgumentNullException("stockSDAO");
        }

        #region Methods: Protected

        /// <summary>
        /// Class name whose analysis code mappings GetAnalysisCodes reads.
        /// </summary>
        protected abstract string GetEntityClassName { get; }

        #endregion

        #region Methods: Public

        
        public CountryCode FindCountryByCode(string code)
        {
            return CountryCodeFactory.Factory.Fetch(code);
        }

        public DiscountOrSurchargeTypeEnum? FindDiscountSurcharge(string name)
        {
            DiscountOrSurchargeTypeEnum discountSurcharge;
            // The name is prefixed and parsed case-insensitively, so "foo" matches
            // EnumDiscountOrSurchargeTypeFoo. If nothing matches, the result is null rather than
            // an exception.
            return Enum.TryParse("EnumDiscountOrSurchargeType" + name, true, out discountSurcharge) ? discountSurcharge : (DiscountOrSurchargeTypeEnum?)null;
        }


        /// <summary>
        ///     Find StockItemUnit for given unit and the Stock
        /// </summary>
        /// <param name="unit">Unit name to find</param>
        /// <param name="stockCode">Stock code</param>
        /// <returns>Found StockItemUnit entity.</returns>
        public StockItemUnit FindStockUnit(string unit, string stockCode)
        {
            // An unknown stock code throws, whereas a known item without the named unit returns
            // null.
            StockItem stockItem = this._stockSDAO.GetStockItem(stockCode);
            if (stockItem == null)
            {
                throw new System.Exception("Invalid stock code:" + "'" + stockCode + "'");
            }

            StockItemUnitViews unitViews = new StockItemUnitViews();
            // Both filters must match: the stock item's Item value and the exact unit name.
            unitViews.Query.Filters.Add(new Filter("ItemID", FilterOperator.Equal, stockItem.Item));
            unitViews.Query.Filters.Add(new Filter("Name", FilterOperator.Equal, unit));

            if (unitViews.IsEmpty)
            {
                return null;

            }

            return unitViews.First.StockItemUnit;
        }

        public List<CodeAndNameDTO> GetDocumentStatus()
        {
            // Status names with the prefix removed serve as both code and name.
            return this.CreateCodeAndNameListFromEnum<DocumentStatusEnum>(DOCUMENT_STATUS_REPLACE, String.Empty);
        }

        public List<CodeAndNameDTO> CreateCodeAndNameListFromEnum<T>(string replaceFrom, string replaceTo)
        {
            // Blank replaceFrom is routed to the unchanged branch, because String.Replace throws
            // ArgumentException for an empty search string.
            return string.IsNullOrWhiteSpace(replaceFrom)
                ? Enum.GetNames(typeof (T)).Select(name => new CodeAndNameDTO(name, name)).ToList()
                : Enum.GetNames(typeof (T))
                    .Select(name => new CodeAndNameDTO(name.Replace(replaceFrom, replaceTo), name.Replace(replaceFrom, replaceTo)))
                    .ToList();
        }

        public virtual AnalysisCodeDto GetAnalysisCodes(int analysisCodeIndex)
        {
            // The mapping collection is fetched before the index is checked, so an invalid index
            // still causes that lookup.
            AnalysisCodeMappingCollection collection = GetAnalysisCodeMappingCollection();

            // Only indexes 1 to 20 inclusive are accepted; for example, 3 yields the property name
            // "AnalysisCode3".
            if (analysisCodeIndex > 20 || analysisCodeIndex < 1)
            {
                throw new Exception("Invalid analysis code index");
            }

            string analysisCodeProperty = string.Format("AnalysisCode{0}", analysisCodeIndex);
            AnalysisCodeMapping analysisCodeMapping = null;
            foreach (AnalysisCodeMapping analysisCode in collection)
            {
                // Null property names compare as empty strings, and the first matching mapping
                // wins.
                if ((analysisCode.PropertyName ?? "") == (analysisCodeProperty ?? ""))
                {
                    analysisCodeMapping = analysisCode;
                    break;
                }
            }

            AnalysisCodeDto result = new AnalysisCodeDto();
            // With no mapping for that property, the caller receives an empty DTO with default
            // field values.
            if (analysisCodeMapping == null)
            {
                return result;
            }

            // AllowFreeText mirrors the analysis code's AllowOvertype. Each listed value is paired
            // with the mapping's AnalysisCodeName as its code.
            result.AllowFreeText = analysisCodeMapping.AnalysisCode.AllowOvertype;
            result.AnalysisProperty = analysisCodeMapping.PropertyName;

            //pobranie wartości do kodu analitycznego, które odpowiadają kodom analitycznym
            result.Values = analysisCodeMapping.AnalysisCode.Values.Cast<AnalysisCodeValue>().Select(v =>
                new CodeAndNameDTO(analysisCodeMapping.AnalysisCodeName, v.Value)).ToList();

            return result;
        }


        #endregion

        protected AnalysisCodeMappingCollection GetAnalysisCodeMappingCollection()
        {
            // Mappings are keyed by the subclass-supplied entity class name.
            return AnalysisCodeMappingCollection.GetAnalysisCodeMappingCollectionForClassName(GetEntityClassName);
        }


    }

    #endregion
}
