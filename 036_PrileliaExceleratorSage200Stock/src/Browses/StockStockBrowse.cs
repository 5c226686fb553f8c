/*
 * Provides the stock item browse. Listing and metadata come from the stock browse services, while
 * the download of chosen items goes through the master API, with options shaped by the ranges on
 * the sheet. The view model gets two argument builders: one for listing, which reads the
 * inactive-products option on each call, and one for selected data, which turns range tags into
 * download option groups. AreAllRangesMapped uses the range-to-field map to judge whether the
 * view's own fields can fill every selected range.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.Types.Ranges;
using Prilelia.Excelerator.UI.ViewModels;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Types.Browse;
using Prilelia.Sage200.Types.Interfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Stock.Browses
{
  /// <summary>
  /// Joins the shared stock browse behaviour with the master-download contract.
  /// </summary>
  public class StockStockBrowse : NewStockBrowse, IMasterDownloadBrowse
  {
    #region ConstructorRelated

    /// <summary>
    /// Lists stock items through the stock browse services; a selection that spans ranges the
    /// view does not map downloads whole stock records for the chosen codes.
    /// </summary>
    public StockStockBrowse(ISTBrowseServiceParams stParams, IMasterAPI<StockDto> masterAPI, Action<BasicBrowseViewModel, int> ifAllMethodToInvoke, string settingsFileName)
      : base(stParams.STBrowseServices.StockByFieldsAsObjects, stParams.STBrowseServices.GetStockMetadata, stParams.STBrowseServices.StockByFieldsAsObjects,
             dataArgs => GetStockForCodes((MasterDataServiceArgs)dataArgs, masterAPI), ifAllMethodToInvoke, stParams, settingsFileName)
    {
      // Kept so the listing arguments can read the options service after construction.
      _stParams = stParams;
      // Passed to the base as a delegate, so coverage is checked against the ranges present when
      // the check runs, not at construction.
      AreAllRangesMappedFunc = AreAllRangesMapped;
    }

    /// <summary>
    /// Runs the base setup first, so the two builders assigned below replace whatever the base sets
    /// up instead of being replaced by it.
    /// </summary>
    protected override void InitialiseViewModel()
    {
      base.InitialiseViewModel();

      ViewModel.CreateBrowseDataArgs = (justFields) =>
                                       {
                                         // The option is read again on each args creation, so a
                                         // changed setting takes effect on the next fetch. A value
                                         // of true gives InactiveProducts false.
                                         InactiveProducts = !_stParams.OptionsConfigurationService.GetBooleanValue("IgnoreInactiveProducts", true);
                                         return new ActiveBrowseGetDataArgs(InactiveProducts, justFields);
                                       };

      ViewModel.CreateGetSelectedDataArgs = CreateGetSelectedDataArgs;
    }

    /// <summary>
    /// Runs the master API download and boxes each StockDto as object, the row type the base browse
    /// works with. The cast in the constructor lambda throws InvalidCastException for args of any
    /// type other than MasterDataServiceArgs.
    /// </summary>
    private static List<object> GetStockForCodes(MasterDataServiceArgs dataArgs, IMasterAPI<StockDto> masterAPI)
    {
      var masterData     = masterAPI.Downloads(dataArgs);
      return masterData.Cast<object>().ToList();
    }

    #endregion //ConstructorRelated

    #region MethodOverrides

    /// <summary>
    /// Builds a new map on every access, so code that uses it repeatedly should read it once into a
    /// local, as AreAllRangesMapped does.
    /// </summary>
    protected override Dictionary<string, string> RangesAndFieldsToPopulate => new StockRangeToFieldMappings().GetStockViewMappings();

    protected bool AreAllRangesMapped()
    {
      var allViewMappings = RangesAndFieldsToPopulate;

      foreach (var selectedRange in RangeGroupStatusCache.GetData().StatusList)
      {
        // A null Name becomes empty, so it matches none of the four group names and falls through
        // to the full-name lookup.
        var propertyName = selectedRange.PropertyName.Name ?? "";
        // The four nominal groups are accepted by their top-level name, because the map lists only
        // their sub-fields. For example, a range on StockDefaultNominalCode passes although only
        // paths such as StockDefaultNominalCode.AccountReference are keys.
        if (propertyName != nameof(StockDto.StockDefaultNominalCode) &&
            propertyName != nameof(StockDto.RevenueDefaultNominalCode) &&
            propertyName != nameof(StockDto.IssuesDefaultNominalCode) &&
            propertyName != nameof(StockDto.AccruedReceiptsDefaultNominalCode) &&
            !allViewMappings.ContainsKey(selectedRange.PropertyName.FullName()))
        {
          // The first unmapped range ends the check. An empty status list reaches the end and
          // returns true.
          return false;
        }
      }

      return true;
    }

    #endregion //MethodOverrides

    #region CreationMethods

    /// <summary>
    /// Its parameters match the constructor's except stParams, which whoever supplies the factory
    /// must provide.
    /// </summary>
    public delegate StockStockBrowse Factory(IMasterAPI<StockDto> masterAPI, Action<BasicBrowseViewModel, int> ifAllMethodToInvoke, string settingsFileName);

    #endregion //CreationMethods

    #region PrivateFields

    private ISTBrowseServiceParams _stParams;

    #endregion //PrivateFields

    #region PrivateMethods

    /// <summary>
    /// Starts from default download options and adds one option group for each range tag found
    /// among the sheet's ranges. The requested fields flds go through as GetTheseFields.
    /// </summary>
    private TaskServiceArgs CreateGetSelectedDataArgs(List<object> codes, List<string> flds)
    {
      var downloadStockOptions             = new StockDownloadOptions();
      // Location data is included when a LocationStockDto.Warehouse range exists; this check looks
      // for the property, not for a tag.
      var restrictWarehousesForThisCompany = RangeGroupStatusCache.GetData().PropertyExists<LocationStockDto>(x => x.Warehouse);
      if (restrictWarehousesForThisCompany)
      {
        downloadStockOptions.IncludeLocationsGroup();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.ns))
      {
        downloadStockOptions.IncludeStockNominals();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.ss))
      {
        downloadStockOptions.IncludeStockSuppliers();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.sa))
      {
        downloadStockOptions.IncludeStockAlternatives();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.sm))
      {
        downloadStockOptions.IncludeStockMemos();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.sp))
      {
        downloadStockOptions.IncludeStockSpareData();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.sn))
      {
        downloadStockOptions.IncludeStockAnalysisCodes();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.sb))
      {
        downloadStockOptions.IncludeStockBatchAndSerialNumberDetails();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.sf))
      {
        downloadStockOptions.IncludeStockManufacturing();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.so))
      {
        downloadStockOptions.IncludeStockBalance();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.sg))
      {
        downloadStockOptions.IncludeSearchCategories();
      }
      if (RangeGroupStatusCache.GetData().RangeExistsWithTag(DTO.Base.RangeTags.su))
      {
        downloadStockOptions.IncludeUnits();
      }
      // The codes chosen in the browse become the download keys, paired with the option groups
      // gathered above.
      var masterDataServiceArgs = new MasterDataServiceArgs(codes) { DownloadOptions = downloadStockOptions, GetTheseFields = flds };
      return masterDataServiceArgs;
    }

    #endregion //PrivateMethods
  }
}
