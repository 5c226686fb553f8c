/*
 * Reads price-band data from the spreadsheet into a PriceBandsBaseDTO. Range statuses of the
 * current template are grouped by the first segment of their property names. Groups other than the
 * main-band and customer-list ones are treated as product ranges and appended to every main-band
 * group. Each band group then becomes one PriceBandsDTO: single-cell ranges fill its header, and
 * multi-row ranges, driven by a key range, fill its detail rows. Property lookup uses the static
 * Cache, whose dictionary indexer throws unless CacheProperty has already run for each DTO type
 * written.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Excelerator.Interfaces;
using Prilelia.Excelerator.MetaData;
using Prilelia.Excelerator.SpreadsheetInterface;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
   public class PriceBandsLoader
   {
      public ISpreadsheetIO SpreadSheetIO;
      public SpreadsheetIOAPI SpreadSheetIOAPI;

      /// <summary>
      /// Defaults to true; when set, PopulateDto drops detail rows that have neither Price nor
      /// UseStandardPrice.
      /// </summary>
      public bool IgnoreNoPriceOrStdIndicator { get; set; } = true;
      /// <summary>
      /// Current excelerator template schema
      /// </summary>
      public IRangeGroupStatus RangeGroupStatus { get; set; }
      /// <summary>
      /// Excel metadata for currently excelerator template
      /// </summary>
      public ExcelMetaData ExcelMetaData { get; set; }

      public PriceBandsLoader(IRangeGroupStatus rangeGroupStatus, ISpreadsheetIO spreadSheetIO,
         ExcelMetaData excelMetadata, SpreadsheetIOAPI spreadSheetIOApi)
      {
         RangeGroupStatus = rangeGroupStatus;
         ExcelMetaData = excelMetadata;
         SpreadSheetIO = spreadSheetIO;
         SpreadSheetIOAPI = spreadSheetIOApi;
      }

      /// <summary>
      /// With loadDetails false, each band carries only header values. When nothing is read (null
      /// or an empty list), MainPriceBand.PriceBands is left untouched.
      /// </summary>
      public PriceBandsBaseDTO Load(bool loadDetails)
      {
         var result = new PriceBandsBaseDTO();

         Dictionary<string, List<RangeStatus>> productServiceCode = GetProductRange();
         Dictionary<string, List<RangeStatus>> priceBandsRange = GetPriceBandsRangeByDtoName($"{nameof(PriceBandsBaseDTO.MainPriceBand)}");
         

         var mainPriceBands = PopulateMainDto(productServiceCode, priceBandsRange, null, loadDetails);

         if (mainPriceBands != null && mainPriceBands.Count > 0)
         {
            result.MainPriceBand.PriceBands = mainPriceBands;
         }

         
         return result;
      }

      private Dictionary<string, List<RangeStatus>> GetProductRange()
      {
         // Example: names "StockItemCode" and "MainPriceBand.Name" group under "StockItemCode" and
         // "MainPriceBand". Exclusion uses StartsWith, so any key beginning with either excluded
         // prefix is left out.
         return RangeGroupStatus.StatusList
            .GroupBy(r => r.PropertyName.Name.Split('.').First()) //group the name that is grouped together with '.'
            .Where(g => !g.Key.StartsWith($"{nameof(PriceBandsBaseDTO.MainPriceBand)}") //exclude mainPriceBand
                        && !g.Key.StartsWith("PriceBandCustomerList"))//exclude price band customer list
            .ToDictionary(g => g.Key, g => g.ToList());
      }

      /// <summary>
      /// ToList builds new lists, so later appends into these groups do not change
      /// RangeGroupStatus.StatusList.
      /// </summary>
      private Dictionary<string, List<RangeStatus>> GetPriceBandsRangeByDtoName(string name)
      {
         return RangeGroupStatus.StatusList
            .GroupBy(r => r.PropertyName.Name.Split('.').First()) //group the name that is grouped together with '.'
            .Where(g => g.Key.StartsWith(name))
            .ToDictionary(g => g.Key, g => g.ToList());
      }

      private List<PriceBandsDTO> PopulateMainDto(Dictionary<string, List<RangeStatus>> singleRangeGroup,
         Dictionary<string, List<RangeStatus>> groupByDetail,
         Dictionary<string, List<RangeStatus>> customerGroup, bool populateDetails)
      {
         Dictionary<RangeStatus, object> singleItemRangeValue = new Dictionary<RangeStatus, object>();
     Dictionary<RangeStatus, object[,]> multiRowRangeValues = new Dictionary<RangeStatus, object[,]>();
     Dictionary<RangeStatus, object[,]> customerRangeValues = new Dictionary<RangeStatus, object[,]>();

         // Returns null when there are no product ranges or no band groups; Load treats this like
         // an empty result.
         if (singleRangeGroup.Count == 0 || groupByDetail.Count == 0)
            return null;
         foreach (var s in singleRangeGroup)
         {
            foreach (var b in groupByDetail)
            {
               // Each band group gains every product range, so the product column is read along
               // with that band's own ranges.
               b.Value.AddRange(s.Value);
            }
         }

         var prices = new List<PriceBandsDTO>();
        // The first StockItemCode range is written into every detail row later; without one,
        // loading stops with an exception.
        var productServiceCodeStatus = singleRangeGroup.ContainsKey("StockItemCode") ? singleRangeGroup["StockItemCode"].FirstOrDefault() : null;

        

        if(productServiceCodeStatus == null) throw new Exception("Product/Service range required");

          // Band numbers are 1-based, in dictionary order. They advance only for groups that have
          // a single-cell range. Example: groups A (header), B (none), C (header) give A=1 and
          // C=2, even if A yields no band.
          var sourceId = 1;
              foreach (var g in groupByDetail)
              {
                  singleItemRangeValue.Clear();
                  multiRowRangeValues.Clear();

                  foreach (RangeStatus r in g.Value)
                  {
                      // Single-cell ranges read their first value, and larger ranges read the
                      // whole block as object[,]. Both are addressed through the metadata's full
                      // range name.
                      if (r.RangeSize == 1)
                      {
                          singleItemRangeValue.Add(r,
                             SpreadSheetIO.GetValue(1, SpreadSheetIOAPI.RangeNames.FullRangeName(this.ExcelMetaData[r.PropertyName.FullName()])));
                      }
                      else
                      {               
                          multiRowRangeValues.Add(r,
                              (object[,])SpreadSheetIO.GetRangeValues(SpreadSheetIOAPI.RangeNames.FullRangeName(this.ExcelMetaData[r.PropertyName.FullName()])));
                      }
                  }

                  if (singleItemRangeValue.Count > 0)
                  {
                     // The key range is the first multi-row range whose full name is listed in
                     // ExcelMetaData.KeyRange; a group without one produces no band.
                     var keyRange = multiRowRangeValues.Keys.Where(k => ExcelMetaData.KeyRange.Contains(k.PropertyName.FullName())).FirstOrDefault();

                    if (keyRange != null)
                    {
                        var tmp = new PriceBandsDTO();
                        tmp.SourceID = sourceId;

                      var pricesObj = PopulateDto(tmp, singleItemRangeValue, multiRowRangeValues, customerRangeValues, keyRange, populateDetails, productServiceCodeStatus);

                      if (pricesObj != null)
                      {
                         // Detail loads drop bands with a blank name, while header-only loads keep
                         // them.
                         if (!string.IsNullOrWhiteSpace(pricesObj.Name) || !populateDetails)
                            prices.Add(pricesObj);
                      }
                   }
                   //next price band should have the sequence number
                   sourceId++;
                  }
               }

            return prices;
         }

      /// <summary>
      /// Sets header properties from row 1 of each single-cell range. It returns the header alone
      /// when details are not requested or the name is blank; otherwise it adds one child for each
      /// filled key row.
      /// </summary>
      private PriceBandsDTO PopulateDto(PriceBandsDTO parentObject,
         Dictionary<RangeStatus, object> singleItemRangeValue,
         Dictionary<RangeStatus, object[,]> multiRowRangeValues, Dictionary<RangeStatus, object[,]> customerRangeValues, RangeStatus keyRange, bool populateDetails, RangeStatus productServiceCodeRangeStatus = null)
      {
         int headerRowNumber = 1;

         if (headerRowNumber == 1)
         {
            foreach (var s in singleItemRangeValue)
            {
               SetValue(parentObject, s.Key, 1);
            }
         }
         if (!populateDetails || string.IsNullOrWhiteSpace(parentObject.Name))
         {
            return parentObject;
         }

         // The row count comes from the first multi-row range, so all multi-row ranges are indexed
         // as if they had its size. For example, RangeSize 10 walks rows 1 to 10.
         for (int i = headerRowNumber; i <= multiRowRangeValues.First().Key.RangeSize; i++)
         {
            // Null when the key cell in row i is empty.
            var child = GetChildObject(typeof(PriceBandsDetailDTO), i, multiRowRangeValues, keyRange);

            if (child != null)
            {
               if (productServiceCodeRangeStatus != null)
               {
                  SetValue(child, productServiceCodeRangeStatus, i);
               }

               // SourceID records the row position within the range.
               child.SourceID = i;

               var details = (PriceBandsDetailDTO)child;

               // Example: Price null and UseStandardPrice null skips the row, while a Price of 0
               // still has a value and is kept.
               if (IgnoreNoPriceOrStdIndicator)
               {
                  //Do not add if there is no price and no UseStandardPrice indicator
                  if (!details.Price.HasValue)
                  {
                     if (!details.UseStandardPrice.HasValue)
                     {
                        continue;
                     }
                  }
               }
               
               parentObject.Children.AddChild(child);
            }
         }

         return parentObject;
      }
      /// <summary>
      /// Creates the child only when column 1 of the key range in this row is not null. It then
      /// writes every multi-row property from the same row; the type needs a parameterless
      /// constructor and must derive from BusinessDTO.
      /// </summary>
      private BusinessDTO GetChildObject(Type childObjectType, int index,
         Dictionary<RangeStatus, object[,]> multiRowRangeValues, RangeStatus keyRange)
      {
         if (multiRowRangeValues[keyRange][index, 1] != null)
         {
            object child = Activator.CreateInstance(childObjectType);

            foreach (var rangeValue in multiRowRangeValues)
            {
               SetValue(child, rangeValue.Key, index);
            }
            return (BusinessDTO)child;
         }

         return null;
      }

      /// <summary>
      /// For dotted metadata names it prefers the second segment when the type has a cached
      /// property by that name, else the first. Example: "MainPriceBand.Name" sets Name. When no
      /// property matches, nothing is written.
      /// </summary>
      private void SetValue(Object obj, RangeStatus range, int index)
      {
         var conversionError = string.Empty;

         PropertyInfo propInfo = null;

         var propNames = ExcelMetaData[range.PropertyName.FullName()].PropertyName.Name.Split('.');
         if ((propNames.Length > 1) && Cache._propertyCache[obj.GetType()].ContainsKey(propNames[1]))
            propInfo = Cache._propertyCache[obj.GetType()][propNames[1]];
         else if (Cache._propertyCache[obj.GetType()].ContainsKey(propNames[0]))
            propInfo = Cache._propertyCache[obj.GetType()][propNames[0]];

         if (propInfo != null)
         {
            // The cell at this row is converted to the property's type by SpreadSheetIOAPI before
            // being assigned.
            propInfo.SetValue(obj, SpreadSheetIOAPI.GetValue(index, this.ExcelMetaData[range.PropertyName.FullName()], propInfo.PropertyType, ref conversionError));
         }
      }

   }


   /// <summary>
   /// Maps each type to its public properties that carry DTOFieldAttribute directly, keyed by
   /// property name; a second CacheProperty call for the same type does nothing.
   /// </summary>
   internal static class Cache
   {
      public static void CacheProperty(Type t)
      {
         if (_propertyCache.ContainsKey(t))
            return;
         // ToDictionary throws if two such properties share a name.
         _propertyCache.Add(t, t.GetProperties()
             .Where(p => p.GetCustomAttributes(typeof(DTOFieldAttribute), false).Length > 0)
             .ToDictionary(p => p.Name, p => p));
      }

      public static Dictionary<Type, Dictionary<string, PropertyInfo>> _propertyCache = new Dictionary<Type, Dictionary<string, PropertyInfo>>();
   }
}
