/*
 * Gives price bands their own range status validator type, which overrides nothing and hands the
 * spreadsheet IO and both caches unchanged to the base constructor.
 */
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
  public class PriceBandsRangeStatusValidator : RangeStatusValidator
  {
    public PriceBandsRangeStatusValidator(ISpreadsheetIO spreadsheetIo,
      IReadonlyRangeGroupStatusCache rangeGroupStatusCache,
      IExcelMetaDataCache excelMetaDataCache)
      : base(spreadsheetIo, rangeGroupStatusCache, excelMetaDataCache)
    {        
    }
  }
}
