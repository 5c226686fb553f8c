/*
 * Option key strings for stock settings. The constants ending in Key hold key text without that
 * suffix, so match on the values rather than the names.
 */
namespace Prilelia.Excelerator.Sage200.Types.Stock
{
    public static class StockExceleratorOptions
    {
        public const string IgnoreInactiveProducts = "IgnoreInactiveProducts";
        public const string UnitsArraySizeKey = "UnitsArraySize";
        public const string SearchCategoriesKey = "SearchCategories";
        public const string DeleteUnitsNotOnSheetKey = "DeleteUnitsNotOnSheet";
        public const string IgnoreMissingLocationsKey = "IgnoreMissingLocations";
    }
}
