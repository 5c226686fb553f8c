/*
 * String constants naming the groups of stock item data, such as details, analysis, nominal codes,
 * suppliers, alternatives, locations, memos and prices. Because they are const, C# compiles each
 * value into every assembly that references it. Changing a value therefore only reaches callers in
 * other assemblies after those assemblies are rebuilt.
 */
namespace Prilelia.Excelerator.Sage200.Services.Stock
{
    public class GroupNames
    {
        /// <summary>
        /// The stored string can differ from the member name, as here ("Details" for
        /// StockItemDetails). Anything matched at run time sees the string, not the member name.
        /// </summary>
        public const string StockItemDetails = "Details";
        public const string StockItemAnalysis = "Analysis";
        public const string BatchSerialNumbers = "BatchSerialNumbers";
        public const string SalesPurchaseUnit = "SalesPurchaseUnit";
        /// <summary>
        /// The value is "AdditionalUnit", which differs from the member name and from the plural
        /// UnitsOfMeasure constant below.
        /// </summary>
        public const string UnitOfMeasure = "AdditionalUnit";
        public const string UnitsOfMeasure = "UnitsOfMeasure";
        public const string ProductGroupBaseUnit = "ProdGroupBaseUnit";
        public const string MainBaseUnit = "MainBaseUnit";
        public const string ProductGroupStockUnit = "ProdGroupStockUnit";

        public const string AnalysisCodesDetails = "AnalysisCodes";

        public const string NominalCodes = "NominalCodes";
        public const string StockDefaultNominalCode = "StockDefaultNominalCode";
        public const string RevenueDefaultNominalCode = "RevenueDefaultNominalCode";
        public const string AccruedReceiptsDefaultNominalCode = "AccruedReceiptsDefaultNominalCode";
        public const string LegislativeInformation = "LegislativeInformation";
        /// <summary>
        /// Keep this string value exactly as written, because anything that matches on it compares
        /// this text.
        /// </summary>
        public const string StockTakeCycle = "StockStakeCycle";
        public const string StockLandedCost = "LandedCost";
        public const string IssuesDefaultNominalCode = "IssuesDefaultNominalCode";

        public const string StockItemSuppliers = "Suppliers";
        /// <summary>
        /// The numbered supplier slots run from 1 to 5. Adding a sixth slot needs a new constant
        /// here.
        /// </summary>
        public const string StockItemSupplier1 = "Supplier1";
        public const string StockItemSupplier2 = "Supplier2";
        public const string StockItemSupplier3 = "Supplier3";
        public const string StockItemSupplier4 = "Supplier4";
        public const string StockItemSupplier5 = "Supplier5";

        public const string StockItemAlternatives = "Alternatives";
        /// <summary>
        /// There are five alternative slots, matching the five supplier slots above.
        /// </summary>
        public const string Alternative1 = "Alternative1";
        public const string Alternative2 = "Alternative2";
        public const string Alternative3 = "Alternative3";
        public const string Alternative4 = "Alternative4";
        public const string Alternative5 = "Alternative5";

        public const string SearchCategories = "SearchCategories";

        public const string StockItemLocations = "Locations";
        public const string Location = "Location";
        public const string StockItemAttachements = "Attachements";
        public const string StockItemMemos = "Memos";
        /// <summary>
        /// There are ten memo slots, Memo1 to Memo10, each with its own constant.
        /// </summary>
        public const string Memo1 = "Memo1";
        public const string Memo2 = "Memo2";
        public const string Memo3 = "Memo3";
        public const string Memo4 = "Memo4";
        public const string Memo5 = "Memo5";
        public const string Memo6 = "Memo6";
        public const string Memo7 = "Memo7";
        public const string Memo8 = "Memo8";
        public const string Memo9 = "Memo9";
        public const string Memo10 = "Memo10";
        public const string Comments = "Comments";

        /// <summary>
        /// SellingPrice and SellingPrices are separate strings, as are SearchCategories and
        /// SearchCategory, so pick the exact one a caller expects.
        /// </summary>
        public const string SellingPrice = "SellingPrice";
        public const string SellingPrices = "SellingPrices";
        public const string Balances = "Balances";
        public const string SearchCategory = "SearchCategory";

    }
}
