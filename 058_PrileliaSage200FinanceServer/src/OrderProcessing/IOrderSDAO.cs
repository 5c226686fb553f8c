/*
 * Declares shared order-processing lookups that turn plain strings into Sage accounting objects
 * and build code-and-name lists for pickers. Both the purchase order and sales order contracts
 * extend it.
 */
using System.Collections.Generic;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.Common;
using Sage.Accounting.PriceBook;
using Sage.Accounting.Stock;
using Sage.Accounting.SystemManager;

namespace Prilelia.Sage200.Finance.Server.OrderProcessing
{
    public interface IOrderSDAO : ISageBaseDAO
    {
        CountryCode FindCountryByCode(string code);
        /// <summary>
        /// The nullable return type allows a result that carries no enum value.
        /// </summary>
        DiscountOrSurchargeTypeEnum? FindDiscountSurcharge(string name);
        StockItemUnit FindStockUnit(string unit, string stockCode);
        List<CodeAndNameDTO> GetDocumentStatus();
        List<CodeAndNameDTO> CreateCodeAndNameListFromEnum<T>(string replaceFrom, string replaceTo);
        AnalysisCodeDto GetAnalysisCodes(int analysisCodeIndex);
    }
}
