/*
 * Builds the spreadsheet field metadata for price bands in one of two layouts, chosen on each call
 * from the UsePriceBandSideBySide option. The list layout takes band-level fields from
 * PriceBandsExtDTO and per-item price fields from PriceBandsDetailDTO, with the band name as
 * control range and the stock item code as key range. The side-by-side layout makes each row a
 * stock item and repeats a configurable number of band column groups, described by an array
 * metadata entry. Both layouts add a company field bound to the sage_company browse column.
 */
using System;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.Services.PriceBands
{
    public class PriceBandsExcelMetadataSource : MetaDataSourceBase
    {
        private const string PriceBandsGroup = "PriceBandsGroup";
        private const string PriceBandText = "Price Band";
        private const string PriceBand = "PriceBand";
        private const string PriceBandsDetailGroup = "PriceBandsDetailsGroup";

        /// <summary>
        /// Count of repeated band column groups in the side-by-side layout; GetMetaData overwrites
        /// the default of 5 from configuration, and the side-by-side builder restores 5 if the
        /// value is zero or negative.
        /// </summary>
        public int NumberOfPriceBandsList { get; set; } = 5;

        public PriceBandsExcelMetadataSource(IOptionsConfigurationService optionsConfigurationService, Func<Int32> versionFunc)
            : base(optionsConfigurationService, versionFunc)
        {
        }

        public override ExcelBasicMetaData GetMetaData()
        {
            // Read before the layout is chosen, so it is refreshed even when the list layout is
            // built.
            NumberOfPriceBandsList = OptionsConfigurationService.GetIntegerValue("SideBySideItemsSize");

            // The loading service reads the same option, so metadata and loading agree on the
            // layout while the option is unchanged between them.
            var metadata = OptionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide")
                ? GetPriceBandsExcelMetadataSideBySide()
                : GetPriceBandsAsList();
            
            return metadata;
        }

        /// <summary>
        /// Getsthe meta data for the Price Bands Excel worksheet.
        /// </summary>
        /// <returns></returns>
        public ExcelBasicMetaData GetPriceBandsAsList()
        {
            // A new metadata object is created on each call, so nothing carries over from an
            // earlier layout.
            var excelBasicMetaData = new ExcelBasicMetaData();
            excelBasicMetaData.HasDownloadOnlyRanges = false;

            var displayGroups = excelBasicMetaData.GroupHeadingsList;
            // Clearing first leaves only the price band and detail groups that the fields below
            // refer to.
            displayGroups.Clear();
            displayGroups.Add(new ExcelDisplayGroup(PriceBandsGroup, "Price Bands"));
            displayGroups.Add(new ExcelDisplayGroup(PriceBandsDetailGroup, "Details"));

            var fields = excelBasicMetaData.MetaDataFields;
            // Name is the only list-layout field flagged as control range; the stock item code is
            // set as the key range at the end.
            fields.Add<PriceBandsExtDTO>(x => x.Name, HeadDetailInd.Header, PriceBandsGroup)
                .CanBeHeader().IsControlRange();

            fields.Add<PriceBandsExtDTO>(x => x.Description, HeadDetailInd.Header, PriceBandsGroup);
            fields.Add<PriceBandsExtDTO>(x => x.Currency, HeadDetailInd.Header, PriceBandsGroup);

            fields.Add<PriceBandsExtDTO>(x => x.PriceBandType, HeadDetailInd.Header, PriceBandsGroup)
                .Tooltip("The type of the price band: Universal or Limited.  Use Limited for time limited price bands or price bands that only apply to limited products");

            fields.Add<PriceBandsExtDTO>(x => x.StartDate, HeadDetailInd.Header, PriceBandsGroup)
                .Tooltip("The start date for a time limited price band");
            fields.Add<PriceBandsExtDTO>(x => x.EndDate, HeadDetailInd.Header, PriceBandsGroup)
                .Tooltip("The end date for a time limited price band");

            fields.Add<PriceBandsExtDTO>(x => x.SetStartingPrices, HeadDetailInd.Header, PriceBandsGroup)
                .Tooltip("Starting prices for Universal (if not specified).  Default is to use standard");

            fields.Add<PriceBandsExtDTO>(x => x.PricesFromPriceBand, HeadDetailInd.Header, PriceBandsGroup)
                .Tooltip("The price band to copy starting prices from");

            // Although it belongs to the detail DTO, the stock item code is registered as a header
            // field, and it is the key range for this layout.
            fields.Add<PriceBandsDetailDTO>(x => x.StockItemCode, HeadDetailInd.Header, PriceBandsDetailGroup)
                .CanBeHeader();

            // The description is shown on detail rows but flagged download-only, unlike the
            // editable price columns that follow.
            fields.Add<PriceBandsDetailDTO>(x => x.StockItemDescription, HeadDetailInd.Detail, PriceBandsDetailGroup)
                .IsDownloadOnly();

            // Added after the detail description, but it is still a header field of the price band
            // group.
            fields.Add<PriceBandsExtDTO>(x => x.IsActive, HeadDetailInd.Header, PriceBandsGroup)
                .Tooltip("Is this price band active? (Limited price bands only)");

            fields.Add<PriceBandsDetailDTO>(x => x.StandardPrice, HeadDetailInd.Detail, PriceBandsDetailGroup);
            fields.Add<PriceBandsDetailDTO>(x => x.Price, HeadDetailInd.Detail, PriceBandsDetailGroup);
            fields.Add<PriceBandsDetailDTO>(x => x.UseStandardPrice, HeadDetailInd.Detail, PriceBandsDetailGroup)
                .RangeHeading("Use Std (Y/N)");
            fields.Add<PriceBandsDetailDTO>(x => x.Unit, HeadDetailInd.Detail, PriceBandsDetailGroup);

            // The same company setup is repeated in the side-by-side layout.
            var mwField = fields.Add<PriceBandsExtDTO>(x => x.Company, HeadDetailInd.Both, null, "Sage Company");
            mwField.BrowseColumn = "sage_company";

            // The key is the full property path of the detail DTO's stock item code.
            excelBasicMetaData.KeyRange = ExUtils.GetFullPropertyName<PriceBandsDetailDTO>(x => x.StockItemCode);
            
            return excelBasicMetaData;
        }

        /// <summary>
        /// Getsthe meta data for the Price Bands Excel worksheet.
        /// </summary>
        /// <returns></returns>
        public ExcelBasicMetaData GetPriceBandsExcelMetadataSideBySide()
        {
            var excelBasicMetaData = new ExcelBasicMetaData();
            excelBasicMetaData.HasDownloadOnlyRanges = false;

            // Guards the group loop and the array length below: a configured 0 or -3 becomes 5,
            // while 8 stays 8, and the corrected value is written back to the property.
            if (NumberOfPriceBandsList <= 0)
                NumberOfPriceBandsList = 5;

            var displayGroups = excelBasicMetaData.GroupHeadingsList;
            displayGroups.Clear();
            displayGroups.Add(new ExcelDisplayGroup(PriceBandsGroup, "Price Bands"));

            // One numbered group is added per band; with 3 bands the keys are PriceBand1 to
            // PriceBand3 and the headings are Price Band_1 to Price Band_3.
            for (int idx = 1; idx <= NumberOfPriceBandsList; idx++)
            {
                displayGroups.Add(new ExcelDisplayGroup(PriceBand + idx, PriceBandText + "_" + idx));
            }

            var fields = excelBasicMetaData.MetaDataFields;

            // Row-level fields come from PriceBandsBaseDTO. Here the stock item code is the
            // control range, and the fields after it carry an empty group name instead of a group
            // key.
            fields.Add<PriceBandsBaseDTO>(x => x.MainPriceBand.PriceBands, HeadDetailInd.Header, PriceBandsGroup);
            fields.Add<PriceBandsBaseDTO>(x => x.StockItemCode, HeadDetailInd.Header, string.Empty).IsControlRange();
            fields.Add<PriceBandsBaseDTO>(x => x.StockItemDescription, HeadDetailInd.Header, string.Empty).IsDownloadOnly();
            fields.Add<PriceBandsBaseDTO>(x => x.StandardPrice, HeadDetailInd.Header, string.Empty).IsDownloadOnly();

            // The array at MainPriceBand.PriceBands is repeated NumberOfPriceBandsList times, and
            // its SubGroup is the same PriceBand prefix used to build the numbered group keys
            // above.
            var arrays = excelBasicMetaData.ExcelArrayMetaDataList;
            var array = arrays.Add<PriceBandsBaseDTO>(x => x.MainPriceBand.PriceBands);
            array.ArrayLength = NumberOfPriceBandsList;
            array.SubGroup = PriceBand;

            var arrayFields = array.ExcelBasicMetaDataList;
            // Band-level fields apply to both header and detail in the price bands group, while
            // the price, standard-price flag and unit come from the detail DTO and are detail
            // only.
            arrayFields.Add<PriceBandsDTO>(x => x.Name, HeadDetailInd.Both, PriceBandsGroup);
            arrayFields.Add<PriceBandsDTO>(x => x.Description, HeadDetailInd.Both, PriceBandsGroup);
            arrayFields.Add<PriceBandsDTO>(x => x.Currency, HeadDetailInd.Both, PriceBandsGroup);
            arrayFields.Add<PriceBandsDTO>(x => x.PriceBandType, HeadDetailInd.Both, PriceBandsGroup);
            arrayFields.Add<PriceBandsDTO>(x => x.StartDate, HeadDetailInd.Both, PriceBandsGroup);
            arrayFields.Add<PriceBandsDTO>(x => x.EndDate, HeadDetailInd.Both, PriceBandsGroup);
            arrayFields.Add<PriceBandsDTO>(x => x.IsActive, HeadDetailInd.Both, PriceBandsGroup);
            arrayFields.Add<PriceBandsDTO>(x => x.SetStartingPrices, HeadDetailInd.Both, PriceBandsGroup)
                .Tooltip("Starting prices for Universal (if not specified).  Default is to use standard");
            arrayFields.Add<PriceBandsDTO>(x => x.PricesFromPriceBand, HeadDetailInd.Both, PriceBandsGroup)
                .Tooltip("The price band to copy starting prices from");
            arrayFields.Add<PriceBandsDetailDTO>(x => x.Price, HeadDetailInd.Detail, PriceBandsGroup);
            arrayFields.Add<PriceBandsDetailDTO>(x => x.UseStandardPrice, HeadDetailInd.Detail, PriceBandsGroup)
                .Tooltip("The standard price for the stock item");
            arrayFields.Add<PriceBandsDetailDTO>(x => x.Unit, HeadDetailInd.Detail, PriceBandsGroup);

            var mwField = fields.Add<PriceBandsBaseDTO>(x => x.Company, HeadDetailInd.Both, null, "Sage Company");
            mwField.BrowseColumn = "sage_company";

            // The key range matches the stock item code control range, so each row is identified
            // by its stock item.
            excelBasicMetaData.KeyRange = ExUtils.GetFullPropertyName<PriceBandsBaseDTO>(x => x.StockItemCode);

            return excelBasicMetaData;
        }

    }
}
