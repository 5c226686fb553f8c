/*
 * Prints price bands as a report, picking the bands to print from the active cells, from every
 * band on the loaded sheet, or from a browse list. The boolean option "UsePriceBandSideBySide",
 * read through the options service, decides whether active cells are read at all and which
 * collection of the loaded sheet supplies band names. Names taken from the sheet are turned into
 * band ids by ConvertSingleItemKeys, while the browse path yields ids directly, and the selected
 * ids plus a layout name go to the API's Print. PriceBandsOptionsService adds that option and a
 * side-by-side count to the inherited options.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Excelerator.Sage200.Services.PriceBands;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandsItemsPrint : DocumentLayoutItemPrint<PriceBandsDTO>
    {
        private readonly IPriceBandsAPI _priceBandsAPI;
        private readonly IOptionsConfigurationService _optionsConfigurationService;
        private readonly IPriceBandsBrowse.Factory _priceBandsBrowseFactory;
        private readonly PriceBandsExceleratorService _priceBandsExceleratorService;

        public PriceBandsItemsPrint(IDocumentLayoutItemPrintParams layoutItemPrintParams, IPriceBandsAPI priceBandsAPI, IOptionsConfigurationService optionsConfigurationService,
            IPriceBandsBrowse.Factory priceBandsBrowseFactory, PriceBandsExceleratorService priceBandsExceleratorService) : base(layoutItemPrintParams)
        {
            _priceBandsAPI = priceBandsAPI ?? throw new ArgumentNullException(nameof(priceBandsAPI));
            _optionsConfigurationService = optionsConfigurationService ?? throw new ArgumentNullException(nameof(optionsConfigurationService));
            _priceBandsBrowseFactory = priceBandsBrowseFactory ?? throw new ArgumentNullException(nameof(priceBandsBrowseFactory));
            _priceBandsExceleratorService = priceBandsExceleratorService ?? throw new ArgumentNullException(nameof(priceBandsExceleratorService));
        }

        protected override bool IsReport => true;

        protected override List<string> GetItemsSelectedOnSheet()
        {
            // In side-by-side mode the active cells are not read and null is returned in place of
            // a list.
            if (_optionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide"))
            {
                return null;
            }

            // Reads the first column of PrimaryRangeList for the active cells. Each result is a
            // tuple whose second item is kept as the band name, and a null result stays null
            // through the ?. operator.
            var result = SpreadsheetIoApi.GetRangeValuesForActiveCells(PrimaryRangeList, 1);

            return result?.Select(x => x.Item2).ToList();
        }

        protected override List<string> GetAllValuesOnSheet()
        {
            // Each pair keeps a band name with its source id, but only the names are returned.
            var keys = new List<(string description, object referenceID)>();
            var priceBandSideBySideEnabled = _optionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide");

            EventPublisher.Publish(new ShowProgressEvent("Getting Price Bands"));

            // The hard cast throws InvalidCastException if LoadSheet returns any other type.
            var dto = (PriceBandsBaseDTO)_priceBandsExceleratorService.LoadSheet();

            EventPublisher.Publish(new ShowProgressEvent());

            if (priceBandSideBySideEnabled)
            {
                // Side-by-side sheets hold their bands under MainPriceBand. Blank or whitespace
                // names are skipped, so the names "Trade", "" and "Retail" give ["Trade",
                // "Retail"].
                keys.AddRange(from priceBandsDTO in dto.MainPriceBand.PriceBands
                              where !String.IsNullOrWhiteSpace(priceBandsDTO.Name)
                              select (priceBandsDTO.Name, (object)priceBandsDTO.SourceId));
            }
            else
            {
                // List-mode sheets hold one detail row per band, and blank names are filtered the
                // same way.
                keys.AddRange(from priceBandsDTO in dto.PriceBandDetailList
                              where !String.IsNullOrWhiteSpace(priceBandsDTO.Name)
                              select (priceBandsDTO.Name, (object)priceBandsDTO.SourceId));
            }

            return keys.Select(x => x.description).ToList();
        }

        protected override List<string> ConvertSingleItemKeys(List<string> sheetValues)
        {
            // Looks up the bands for the given names, with the extra flag set to true, and returns
            // their ids as strings for printing.
            return _priceBandsAPI
                .GetPriceBandsForCodes(new PriceBandsDataServiceArgs(sheetValues, true))
                .Select(x => x.Id.ToString())
                .ToList();
        }

        protected override string BrowseSelectionCaption => "Price Bands";

        protected override bool PrintItems(List<string> selectedItems, string useLayoutName)
        {
            return _priceBandsAPI.Print(selectedItems, useLayoutName);
        }

        protected override string DefaultLayout => "pricebook\\Price Book Item Prices and Price Bands.report";

        protected override System.Linq.Expressions.Expression<Func<PriceBandsDTO, object>> PrimaryRange
        {
            get { return x => x.Name; }
        }
        /// <summary>
        /// The range over the extended DTO that GetItemsSelectedOnSheet uses to read active cells.
        /// </summary>
        protected System.Linq.Expressions.Expression<Func<PriceBandsExtDTO, object>> PrimaryRangeList
        {
            get { return x => x.Name; }
        }

        protected override (bool browseItems, List<string> selectedItems) BrowseSelection(List<string> sheetValues,
            bool isSelectedOnSheet)
        {
            // The browse list is built from the values found on the sheet.
            var initialList = _priceBandsBrowseFactory(sheetValues);
            var browseResult = initialList.BrowseData();

            // A null browse result means nothing is printed and no ids are returned.
            if (browseResult == null)
            {
                return (false, null);
            }

            // Cast throws InvalidCastException if any row is not a PriceBandBrowseDTO.
            var priceBands = browseResult.DataRows.Cast<PriceBandBrowseDTO>();
            var priceBandCodes = priceBands.Select(x => x.ID.ToString());

            return (true, priceBandCodes.ToList());
        }
    }

    /// <summary>
    /// Extends the inherited option list with the two price band settings used by this application.
    /// </summary>
    public class PriceBandsOptionsService : TransactionsExOptionsServiceBase
    {
        protected override string ApplicationName => "Sage200PriceBandsExcelerator";

        protected override Prilelia.Excelerator.Types.Configuration.OptionDefinitionList OptionDefinitions()
        {
            var optionDefinitions = base.OptionDefinitions();

            // Defaults to false, so sheets use the list layout until the option is turned on.
            optionDefinitions.Add(new Prilelia.Excelerator.Types.Configuration.OptionDefinitionDTO
            {
                Description = "Use Price Band Ranges Side-By-Side?",
                Key = "UsePriceBandSideBySide",
                ValueType = Prilelia.Excelerator.Types.Configuration.OptionValueType.Boolean,
                DefaultValue = bool.FalseString
            });

            // User-scoped integer stored as the string "5" by default.
            optionDefinitions.Add(new Prilelia.Excelerator.Types.Configuration.OptionDefinitionDTO
            {
                Description = "Number Of Side-By-Side Price Bands",
                Key = "SideBySideItemsSize",
                ValueType = Prilelia.Excelerator.Types.Configuration.OptionValueType.Int,
                Scope = Prilelia.Excelerator.Types.Configuration.OptionScopeEnum.User,
                DefaultValue = "5"
            });

            return optionDefinitions;
        }
    }
}
