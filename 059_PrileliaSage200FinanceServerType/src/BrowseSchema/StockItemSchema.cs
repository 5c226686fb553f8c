/*
 * Gives each stock item browse field name as a static read-only property that returns a string
 * equal to the property's own name, so callers can refer to fields in code instead of typing
 * literals. Each getter returns the same literal on every call, and nothing can set it. Changing a
 * returned string changes the field name that every caller sends or reads, so both sides of the
 * browse have to change together.
 */
namespace Prilelia.Sage200.Finance.Server.Types.BrowseSchema
{
    /// <summary>
    /// The fields of the stock item browse, by the names the browse asks for and the server reads.
    /// </summary>
    public class StockItemSchema
    {
        public static string Code { get { return "Code"; } }
        public static string Name { get { return "Name"; } }
        public static string Description { get { return "Description"; } }
        /// <summary>
        /// DescriptionOrName is a field name of its own, not built here from Description and Name;
        /// whatever fills the field decides which of the two it carries.
        /// </summary>
        public static string DescriptionOrName { get { return "DescriptionOrName"; } }
        public static string UseDescriptionOnDocs { get { return "UseDescriptionOnDocs"; } }
        public static string ProductGroupCode { get { return "ProductGroupCode"; } }
        public static string DefaultWarehouse { get { return "DefaultWarehouse"; } }
        public static string StockUnitName { get { return "StockUnitName"; } }
        public static string TaxCode { get { return "TaxCode"; } }
        public static string TaxCodeDescription { get { return "TaxCodeDescription"; } }
        public static string SalesPrice { get { return "SalesPrice"; } }
        public static string BomType { get { return "BomType"; } }
        public static string CountryOfOrigin { get { return "CountryOfOrigin"; } }
        /// <summary>
        /// Stock level of the item as a whole; the per-bin quantities come at the end as pairs.
        /// </summary>
        public static string ConfirmedQuantityInStock { get { return "ConfirmedQuantityInStock"; } }
        public static string UsesSupplementaryUnit { get { return "UsesSupplementaryUnit"; } }
        public static string SupplementaryUnitConversionRatio { get { return "SupplementaryUnitConversionRatio"; } }
        /// <summary>
        /// Nominal fields come in groups of four (code, cost centre, department, description) for
        /// sales, stock, issues and accrued receipts. The accrued receipts group drops the word
        /// Nominal from its last three names, e.g. AccruedReceiptsCostCentre, not
        /// AccruedReceiptsNominalCostCentre.
        /// </summary>
        public static string SalesNominalCode { get { return "SalesNominalCode"; } }
        public static string SalesNominalCostCentre { get { return "SalesNominalCostCentre"; } }
        public static string SalesNominalDepartment { get { return "SalesNominalDepartment"; } }
        public static string SalesNominalDescription { get { return "SalesNominalDescription"; } }
        public static string StockNominalCode { get { return "StockNominalCode"; } }
        public static string StockNominalCostCentre { get { return "StockNominalCostCentre"; } }
        public static string StockNominalDepartment { get { return "StockNominalDepartment"; } }
        public static string StockNominalDescription { get { return "StockNominalDescription"; } }
        public static string IssuesNominalCode { get { return "IssuesNominalCode"; } }
        public static string IssuesNominalCostCentre { get { return "IssuesNominalCostCentre"; } }
        public static string IssuesNominalDepartment { get { return "IssuesNominalDepartment"; } }
        public static string IssuesNominalDescription { get { return "IssuesNominalDescription"; } }
        public static string AccruedReceiptsNominalCode { get { return "AccruedReceiptsNominalCode"; } }
        public static string AccruedReceiptsCostCentre { get { return "AccruedReceiptsCostCentre"; } }
        public static string AccruedReceiptsDepartment { get { return "AccruedReceiptsDepartment"; } }
        public static string AccruedReceiptsDescription { get { return "AccruedReceiptsDescription"; } }
        /// <summary>
        /// Free and allocated quantities for a from bin and a to bin, two fields per bin.
        /// </summary>
        public static string FromBinFreeQty { get { return "FromBinFreeQty"; } }
        public static string FromBinAllocQty { get { return "FromBinAllocQty"; } }
        public static string ToBinFreeQty { get { return "ToBinFreeQty"; } }
        public static string ToBinAllocQty { get { return "ToBinAllocQty"; } }
    }
}
