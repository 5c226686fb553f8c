using Prilelia.Excelerator.Interfaces;
using Prilelia.Excelerator.MetaData;
using Prilelia.Sage200.Finance.Types.PriceBands;
using Prilelia.Sage200.Finance.Types.BrowseMetadata;
using Prilelia.Sage200.Finance.Types.Finance;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.Excelerator.Browses;
using Prilelia.Excelerator.MetaData.Layouts;
using Prilelia.Excelerator.MetaData.UIMetadataDefinition;
using Prilelia.Excelerator.MetaData.MappedBindingProviders;
using Prilelia.Excelerator.MetaData.ListMappings;
using System.Security;
using Prilelia.Excelerator.Sage200.Finance;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    /// <summary>
    /// The standard Price Band Excel metadata.
    /// </summary>
    public partial class StandardExcelMetadataSource : IExcelMetaDataSource
    {
        /// <summary>
        /// These group and label names are used as keys when the metadata layout is built.
        /// </summary>
        public const string PriceBandsGroup = "PriceBandsGroup";
        public const string PriceBandText = "Price Band";
        public const string PriceBand = "PriceBand";
        public const string PriceBandsDetailGroup = "PriceBandsDetailsGroup";

        /// <summary>
        /// Gets or sets the number of price bands.
        /// </summary>
        public int NumberOfPriceBandsList { get; set; } = 5;

        /// <summary>
        /// Gets the metadata.
        /// </summary>
        /// <returns></returns>
        public ExcelBasicMetaData GetMetaData()
        {
            // PriceBandsDisplayTypeProvider must be injected before this is called, because no
            // null check is made here.
            if (PriceBandsDisplayTypeProvider.GetDisplayType() == DisplayType.SideBySide)
            {
                // Side-by-side layout.
                return GetPriceBandsExcelMetadataSideBySide();
            }

            // Any other display type falls back to the list layout.
            return GetPriceBandsAsList();
        }

        #region IOC properties

        /// <summary>
        /// Gets or sets the price band API.
        /// </summary>
        /// <value>
        /// The price band API.
        /// </value>
        public IPriceBandsAPI PriceBandsAPI { get; set; }

        /// <summary>
        /// Gets or sets the browse metadata provider.
        /// </summary>
        /// <value>
        /// The browse metadata provider.
        /// </value>
        public IBrowseMetadataProvider BrowseMetadataProvider { get; set; }

        /// <summary>
        /// The browse services server
        /// </summary>
        public IBrowseServicesServer BrowseServicesServer { get; set; }

        /// <summary>
        /// Gets or sets the browse settings service.
        /// </summary>
        /// <value>
        /// The browse settings service.
        /// </value>
        public ISettingsService BrowseSettingsService { get; set; }

        /// <summary>
        /// Gets or sets the price band types browse.
        /// </summary>
        /// <value>
        /// The price band types browse.
        /// </value>
        public IBrowse PriceBandTypesBrowse { get; set; }

        /// <summary>
        /// Gets or sets the set starting prices browse.
        /// </summary>
        /// <value>
        /// The set starting prices browse.
        /// </value>
        public IBrowse SetStartingPricesBrowse { get; set; }

        /// <summary>
        /// Gets or sets the copy from price bands browse.
        /// </summary>
        /// <value>
        /// The copy from price bands browse.
        /// </value>
        public IBrowse CopyFromPriceBandsBrowse { get; set; }

        /// <summary>
        /// Gets or sets the currencies browse.
        /// </summary>
        /// <value>
        /// The currencies browse.
        /// </value>
        public IBrowse CurrenciesBrowse { get; set; }

        /// <summary>
        /// This provider decides which metadata layout GetMetaData returns, so changing its setting
        /// changes the spreadsheet shape.
        /// </summary>
        public PriceBandsDisplayTypeProvider PriceBandsDisplayTypeProvider { get; set; }
        #endregion
    }
}
