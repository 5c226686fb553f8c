/*
 * Browses the company's price bands through a metadata-driven browse. A data function turns browse
 * arguments into price band rows, and a static column list describes their fields. The band's name
 * is the mandatory column and is the value a picked row yields. The public constructor fetches
 * every band the API returns for the arguments, while the protected one lets subclasses filter the
 * rows and use their own settings file name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.PriceBands;

namespace Prilelia.Excelerator.Sage200.PriceBands.UI.Browses
{
    /// <summary>
    /// Lists the company's price bands; a pick writes the band's name into the current range.
    /// </summary>
    public class PriceBandsBrowseByList : BrowseMetadataFeedBased, IPriceBandsBrowseByList
    {
        /// <summary>
        /// Rows are cast to object because the base works on untyped rows; this browse passes its
        /// own settings file name, and subclasses pass theirs.
        /// </summary>
        public PriceBandsBrowseByList(IPriceBandsAPI priceBandsAPI, IBrowseExceleratorBaseParams browseExceleratorBaseParams)
            : this(args => priceBandsAPI.GetPriceBandsBrowse(args).Cast<object>().ToList(), browseExceleratorBaseParams, "PriceBandsBrowseByList")
        {
        }

        protected PriceBandsBrowseByList(Func<BrowseGetDataArgs, List<object>> getDataFunc, IBrowseExceleratorBaseParams browseExceleratorBaseParams, string settingsFileName)
            : base(getDataFunc, PriceBandMetadata, browseExceleratorBaseParams, settingsFileName)
        {
            // Set after the base constructor runs, so every subclass gets this caption unless it
            // sets another.
            Caption = "Price Bands";
        }

        /// <summary>
        /// The columns are the fields of the price band rows the server returns.
        /// </summary>
        private static List<BrowseMetadata> PriceBandMetadata() => new List<BrowseMetadata>
        {
            new BrowseMetadata(nameof(PriceBandBrowseDTO.Name), "Price Band Name"),
            new BrowseMetadata(nameof(PriceBandBrowseDTO.Description), "Price Band Description"),
            new BrowseMetadata(nameof(PriceBandBrowseDTO.Currency), "Price Band Currency"),
            new BrowseMetadata(nameof(PriceBandBrowseDTO.PriceBandType), "Price Band Type"),
            new BrowseMetadata(nameof(PriceBandBrowseDTO.StartDate), "Price Band Start Date"),
            new BrowseMetadata(nameof(PriceBandBrowseDTO.EndDate), "Price Band End Date")
        };

        /// <summary>
        /// Name has to stay available because PrimaryColumnValue reads it from each picked row.
        /// </summary>
        protected override List<string> MandatoryFields => new List<string> { nameof(PriceBandBrowseDTO.Name) };

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // The default columns are name, description and type, in that order; currency and the
            // start and end dates are left out of the default set.
            return SetDefaultFieldsToList(allFields, new Dictionary<string, int>
            {
                { nameof(PriceBandBrowseDTO.Name), 1 },
                { nameof(PriceBandBrowseDTO.Description), 2 },
                { nameof(PriceBandBrowseDTO.PriceBandType), 3 }
            });
        }

        /// <summary>
        /// Casts each row to PriceBandBrowseDTO, so the data function must return rows of that type
        /// or this throws InvalidCastException.
        /// </summary>
        protected override string PrimaryColumnValue(object dto) => ((PriceBandBrowseDTO)dto).Name;
    }
}
