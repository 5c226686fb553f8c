/*
 * Builds the lookup from stock DTO property paths, as spreadsheet ranges name them, to the field
 * names the stock item browse view uses. Keys come from lambda expressions over StockDto, so
 * renaming a DTO property moves the key with it. Values are schema constants, nameof of the same
 * property where the view field has the same name, or string literals where the view field has a
 * different name. StockStockBrowse reads this map both as the set of ranges to populate and to
 * test whether every selected range is covered.
 */
using System.Collections.Generic;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.BrowseSchema;

namespace Prilelia.Excelerator.Sage200.Stock.Browses
{
  /// <summary>
  /// Holds no state; an instance only builds the map on request.
  /// </summary>
  public class StockRangeToFieldMappings
  {
    /// <summary>
    /// Returns a new dictionary on every call, so a caller may change it without affecting other
    /// callers, but every call evaluates all the expression lambdas again.
    /// </summary>
    public Dictionary<string, string> GetStockViewMappings()
    {
      // The collection initializer calls Add for each pair, so two entries with the same property
      // path would throw ArgumentException when the map is built. The nominal-code groups appear
      // only through their sub-properties, such as RevenueDefaultNominalCode.AccountReference, and
      // never as whole objects. TaxCodeShort is paired with the schema tax code and TaxCode with
      // the tax code description.
      var stockRangeToFieldMappings = new Dictionary<string, string>
                                      {
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.Code), StockItemSchema.Code },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.Description), StockItemSchema.Description },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.Name), StockItemSchema.Name },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.Manufacturer), nameof(StockDto.Manufacturer) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.PartNumber), nameof(StockDto.PartNumber) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.ProductGroupCode), nameof(StockDto.ProductGroupCode) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.StockUnit), StockItemSchema.StockUnitName },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.TaxCodeShort), StockItemSchema.TaxCode },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.TaxCode), StockItemSchema.TaxCodeDescription },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.AllowSalesOrders), "AllowSalesOrder" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.UseItemDescriptiononOrdersandInvoices), "UseDescriptionOnDocs" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.AverageBuyingPrice), nameof(StockDto.AverageBuyingPrice) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.CommodityCode), nameof(StockDto.CommodityCode) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.Weight), nameof(StockDto.Weight) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.StockTakeCyclePeriod), nameof(StockDto.StockTakeCyclePeriod) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.SuppressMassOnDeclaration), "SuppressNetMass" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.CountryOfOrigin), StockItemSchema.CountryOfOrigin },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.UseReverseChargeVATRules), nameof(StockDto.UseReverseChargeVATRules) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.UseSupplimentaryUnits), StockItemSchema.UsesSupplementaryUnit },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.SupplementaryUnitRatio), "SupplementaryUnitConversionRatio" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.Status), "StockItemStatusName" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.SingleBatch), "SaleFromSingleBatch" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.AllowDuplicateNumbers), nameof(StockDto.AllowDuplicateNumbers) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.UsesAlternativeRef), nameof(StockDto.UsesAlternativeRef) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.UsesSellByDates), "UsesSellByDate" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.UsesUseByDates), "UsesUseByDate" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.CommentDespatchNote), "DefaultDespatchNoteComment" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.CommentPickingList), "DefaultPickingListComment" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.LabelPrintingOptions), "LabelPrintingType" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.ShelfLife), nameof(StockDto.ShelfLife) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.ShelfLifeType), nameof(StockDto.ShelfLifeType) },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.TraceableType), "TraceableTypeName" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.AutomaticNumberGeneration), "AutoGenerateOptionType" },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.RevenueDefaultNominalCode.AccountReference), StockItemSchema.SalesNominalCode },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.RevenueDefaultNominalCode.Department), StockItemSchema.SalesNominalDepartment },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.RevenueDefaultNominalCode.CostCentre), StockItemSchema.SalesNominalCostCentre },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.StockDefaultNominalCode.AccountReference), StockItemSchema.StockNominalCode },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.StockDefaultNominalCode.Department), StockItemSchema.StockNominalDepartment },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.StockDefaultNominalCode.CostCentre), StockItemSchema.StockNominalCostCentre },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.IssuesDefaultNominalCode.AccountReference), StockItemSchema.IssuesNominalCode },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.IssuesDefaultNominalCode.Department), StockItemSchema.IssuesNominalDepartment },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.IssuesDefaultNominalCode.CostCentre), StockItemSchema.IssuesNominalCostCentre },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.IssuesDefaultNominalCode.Description), StockItemSchema.IssuesNominalDescription },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.AccruedReceiptsDefaultNominalCode.AccountReference), StockItemSchema.AccruedReceiptsNominalCode },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.AccruedReceiptsDefaultNominalCode.Department), StockItemSchema.AccruedReceiptsDepartment },
                                        { ExUtils.GetFullPropertyName<StockDto>(x => x.AccruedReceiptsDefaultNominalCode.CostCentre), StockItemSchema.AccruedReceiptsCostCentre }
                                      };

      // Adds the twenty analysis code slots, 1 through 20, in one loop instead of twenty literal
      // entries. None of these keys may equal a key above, or Add throws.
      for (int i = 1; i <= 20; i++)
      {
        // Every "1" in the path built for AnalysisCode1 is replaced with the loop number. For
        // example, i = 12 turns the AnalysisCode1 part into AnalysisCode12 and pairs it with the
        // field "AnalysisCode12".
        stockRangeToFieldMappings.Add(ExUtils.GetFullPropertyName<StockDto>(x => x.AnalysisCodes.AnalysisCode1).Replace("1", i.ToString()), $"AnalysisCode{i}");
      }

      // The map now holds the 46 fixed entries plus the 20 analysis code entries.
      return stockRangeToFieldMappings;
    }
  }
}
