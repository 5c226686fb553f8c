/*
 * Reads stock records from a spreadsheet into stock DTOs and writes selected stock back, shaping
 * the nested location and bin collections to match the ranges the sheet has. Loading first records
 * whether warehouse and bin ranges exist. It then installs OnLoadObject as a per-object callback,
 * so each loaded stock or location object gets its collections and option flags. Writing checks
 * the same ranges and asks for confirmation before dropping bin details the sheet cannot hold. It
 * publishes progress events around the put.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Services.Master;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types;
using Prilelia.Sage200.Types.Interfaces;

namespace Prilelia.Excelerator.Sage200.Services.Stock
{
    public class StockExceleratorService : MasterExceleratorServices<StockDto>
    {
        #region Member Variables

        /// <summary>
        /// Range flags cached by CheckRangesPresent, so the per-object callback does not query the
        /// range cache for every row.
        /// </summary>
        private bool _warehouseRangePresent;
        private bool _binRangePresent;
        private bool _deleteUnitsNotOnSheet;
        private bool _ignoreMissingLocations;
        #endregion

        #region Constructors

        public StockExceleratorService(IExceleratorServicesBaseParams servicesBaseParams) : base(servicesBaseParams)
        {
        }

        #endregion
        #region Methods

        protected override MainBusinessDTO InternalLoadSheet()
        {            
            // The finally block clears the callback even when LoadSheet throws, so no later load
            // keeps calling this instance's handler.
            try
            {
                CheckRangesPresent();

                // Create delegate for load extra details routine
                SpreadsheetIOAPI.ExtraDetailsInvoke = OnLoadObject;

                // Both options are read once per load, then copied onto every StockDto in
                // OnLoadObject.
                _deleteUnitsNotOnSheet = OptionsConfigurationService.GetBooleanValue(DeleteUnitsNotOnSheetKey);
                _ignoreMissingLocations = OptionsConfigurationService.GetBooleanValue(IgnoreMissingLocations);

                return SpreadsheetIOAPI.LoadSheet<StockBaseDto>();
            }
            finally
            {
                // Remove delegate for load extra details routine
                SpreadsheetIOAPI.ExtraDetailsInvoke = null;
            }
        }

        /// <summary>
        /// Work out which ranges are present on the sheet to import into
        /// </summary>
        public void CheckRangesPresent()
        {
            _warehouseRangePresent = _rangeGroupStatusCache.GetData().PropertyExists<LocationStockDto>(x => x.Warehouse);

            _binRangePresent = _rangeGroupStatusCache.GetData().PropertyExists<BinDTO>(x => x.Bin);
        }

        private void OnLoadObject(object dto, int index, string parentType)
        {
            // These are exact type matches, so subclasses of StockDto or LocationStockDto get none
            // of this setup.
            if (dto.GetType() == typeof(StockDto))
            {
                StockDto stockDto = (StockDto)dto;

                // Without a warehouse range, Locations is left untouched and no location list is
                // created for the item.
                if (_warehouseRangePresent)
                    stockDto.Locations = new LocationList();

                stockDto.DeleteUnitsNotInCollection = _deleteUnitsNotOnSheet;
                stockDto.IgnoreMissingLocations = _ignoreMissingLocations;
            }
            else if (dto.GetType() == typeof(LocationStockDto))
            {
                LocationStockDto locationDto = (LocationStockDto)dto;

                // Bins can only be loaded when both ranges exist. For example, a sheet with a
                // warehouse range but no bin range gets null BinItems.
                if (_binRangePresent && _warehouseRangePresent)
                    locationDto.BinItems = new BinList();
                else
                    locationDto.BinItems = null;
            }
        }

        public void PutStockToSheet(List<StockDto> selectedData, int startIndex, bool isFromDownload)
        {
            try
            {
                // Check if warehouse range exists and not bin range
                bool warehousePresent = _rangeGroupStatusCache.GetData().PropertyExists<LocationStockDto>(x => x.Warehouse);
                bool binRangePresent = _rangeGroupStatusCache.GetData().PropertyExists<BinDTO>(x => x.Bin);

                // This is the only case where bins are dropped: location rows are written with no
                // bin column.
                if (warehousePresent && !binRangePresent)
                {
                    bool confirmedYes = false;

                    foreach (LocationStockDto item in selectedData.SelectMany(stockDto => stockDto.Locations))
                    {
                        // Check if one or more stock items have bins
                        if (!confirmedYes)
                        {
                            // The ?? "" pairing makes a null bin name equal to a null default. Any
                            // bin not named as the default triggers the prompt.
                            if ((item.BinItems.Any(binItem => (binItem.Bin ?? "") != (BinDTO.DefaultBinName ?? "")))) //There is a bin, but no bin range, warn user
                            {
                                DisplayConfirmationEvent paramsEvent =
                                    new DisplayConfirmationEvent(
                                        "You have not included the bin range on the sheet, but you are trying to download stock items that have bins specified.",
                                        "Continue?", ConfirmationIcons.Question,
                                        ConfirmationOptions.Yes | ConfirmationOptions.No, ConfirmationOptions.No);

                                EventPublisher.Publish(paramsEvent);

                                // Declining returns before anything is written, but the finally
                                // block still hides progress.
                                if (!paramsEvent.Result)
                                    return;

                                // After one Yes, the remaining items skip the check but still have
                                // their bins cleared.
                                confirmedYes = true;
                            }
                        }

                        // Clearing changes the caller's DTOs, so selectedData loses its bin items,
                        // including items that only had the default bin.
                        item.BinItems.Clear();
                    }
                }

                EventPublisher.Publish(new ShowProgressEvent("Putting data"));
                PutDataToSheet(selectedData, startIndex, isFromDownload);
            }
            catch (Exception ex)
            {
                // Exceptions are reported as an event rather than rethrown. Progress is hidden
                // here and again in finally.
                EventPublisher.Publish(new ShowProgressEvent());
                EventPublisher.Publish(new AppExceptionEvent(ex));
            }
            finally
            {
                EventPublisher.Publish(new ShowProgressEvent());
            }
        }
        #endregion
        #region Constants

        /// <summary>
        /// These are the option keys passed to OptionsConfigurationService when a sheet is loaded.
        /// </summary>
        public const string DeleteUnitsNotOnSheetKey = "DeleteUnitsNotOnSheet";
        public const string IgnoreMissingLocations = "IgnoreMissingLocations";
        #endregion
    }
}
