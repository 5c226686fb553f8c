namespace Prilelia.Excelerator.Sage200.PriceBands
{
    using Prilelia.DTO.Base;
    using Prilelia.Excelerator.Types.Interfaces;
    using Prilelia.Excelerator.Types.MetaData;
    using Prilelia.Excelerator.Types.Ranges;
    using Prilelia.Sage200.Finance.Server.Types.PriceBook;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Price bands loader
    /// </summary>
    public partial class PriceBandsLoader
    {
        /// <summary>        /// SpreadSheetIO class        /// </summary>
        private readonly ISpreadsheetIO _spreadSheetIO;

        /// <summary>        /// SpreadSheetIOAPI class        /// </summary>
        private readonly ISpreadsheetIOAPI _spreadSheetIOAPI;

        /// <summary>        /// RangeName class        /// </summary>
        private readonly IRangeNames _rangeNames;

        /// <summary>        /// RangeGroupStatusCache class        /// </summary>
        private readonly IReadonlyRangeGroupStatusCache _rangeGroupStatusCache;

        /// <summary>        /// If we should ignore null entries in No Price and Std indicator properties        /// </summary>
        public bool IgnoreNoPriceOrStdIndicator { get; set; } = true;

        /// <summary>        /// Initializes a new instance of the <see cref="PriceBandsLoader"/> class.        /// </summary>        /// <param name="rangeGroupStatusCache">The range group status cache.</param>        /// <param name="spreadSheetIO">The spread sheet input and output functions.</param>        /// <param name="spreadSheetIOApi">The spread sheet input and output API functions.</param>        /// <param name="rangeNames">The range names.</param>        /// <exception cref="ArgumentNullException"></exception>
        public PriceBandsLoader(IReadonlyRangeGroupStatusCache rangeGroupStatusCache, ISpreadsheetIO spreadSheetIO, ISpreadsheetIOAPI spreadSheetIOApi, IRangeNames rangeNames)
        {
            _rangeGroupStatusCache = rangeGroupStatusCache ?? throw new ArgumentNullException(nameof(rangeGroupStatusCache));
            _spreadSheetIO = spreadSheetIO ?? throw new ArgumentNullException(nameof(spreadSheetIO));
            _spreadSheetIOAPI = spreadSheetIOApi ?? throw new ArgumentNullException(nameof(spreadSheetIOApi));
            _rangeNames = rangeNames ?? throw new ArgumentNullException(nameof(rangeNames));
        }

        /// <summary>        /// Gets the excel meta data key range.        /// </summary>        /// <returns>Excel meta data.</returns>
        private ExcelMetaDataDTO ExcelMetaData() { return _rangeGroupStatusCache.GetData().ExcelMetaData; }

        /// <summary>        /// Load all price band.        /// </summary>        /// <param name="loadDetails">If we should also load price bands and their customer lists.</param>        /// <returns>Loaded price bands from the spreadsheet.</returns>
        public PriceBandsBaseDTO Load(bool loadDetails)
        {
            // An empty base DTO is returned when no bands are found, so callers never receive
            // null.
            var priceBandsBaseDTO = new PriceBandsBaseDTO();
            var productServicePriceRange = this.GetProductRange();
            var mainPriceBandRange = this.GetPriceBandsRangeByDtoName("MainPriceBand");
            var mainPriceBandList = this.PopulateMainDto(productServicePriceRange,
                                                         mainPriceBandRange,
                                                         null,
                                                         loadDetails);
            if (mainPriceBandList != null && mainPriceBandList.Count > 0) priceBandsBaseDTO.MainPriceBand.PriceBands = mainPriceBandList;
            return priceBandsBaseDTO;
        }

        /// <summary>        /// Get's product range.        /// </summary>        /// <returns>Product range keyed on DTO name.</returns>
        private Dictionary<string, List<RangeStatus>> GetProductRange()
        {
            // Groups ranges by the text before the first dot and keeps only those that are not
            // main band or customer list ranges, for example "StockItemCode".
            return _rangeGroupStatusCache.GetData().StatusList.GroupBy(r => r.PropertyName.Name.Split('.').First())
                .Where(g => !g.Key.StartsWith("MainPriceBand") && !g.Key.StartsWith("PriceBandCustomerList"))
                .ToDictionary(g => g.Key, g => g.ToList());
        }

        /// <summary>        /// Gets a price bands range by DTO name.        /// </summary>        /// <param name="name">The DTO name.</param>        /// <returns>Price bands range.</returns>
        private Dictionary<string, List<RangeStatus>> GetPriceBandsRangeByDtoName(string name)
        {
            // Matches by prefix, so every group whose name starts with the given DTO name is
            // included.
            return _rangeGroupStatusCache.GetData().StatusList.GroupBy(r => r.PropertyName.Name.Split('.').First())
                .Where(g => g.Key.StartsWith(name))
                .ToDictionary(g => g.Key, g => g.ToList());
        }

        private List<PriceBandsDTO> PopulateMainDto(Dictionary<string, List<RangeStatus>> singleRangeGroup,
            Dictionary<string, List<RangeStatus>> groupByDetail,
            Dictionary<string, List<RangeStatus>> customerGroup,
            bool populateDetails)
        {
            var rangeValues = new Dictionary<RangeStatus, object>();
            var multiRowRangeValues = new Dictionary<RangeStatus, object[,]>();
            var customerRangeValues = new Dictionary<RangeStatus, object[,]>();

            // Returns null when either group is empty; Load treats this the same as an empty list.
            if (singleRangeGroup.Count == 0 ||
                groupByDetail.Count == 0)
            {
                return null;
            }

            foreach (var sr in singleRangeGroup)
            {
                foreach (var dr in groupByDetail)
                {
                    // Appends the product ranges to every detail group, which changes the lists
                    // held in the callers' dictionaries, so each detail row is read together with
                    // the product columns.
                    dr.Value.AddRange(sr.Value);
                }
            }

            var dtoList = new List<PriceBandsDTO>();
            // The stock item code range is required and is passed on as the product for every
            // band.
            var productServicePriceRange = singleRangeGroup.ContainsKey(nameof(PriceBandsBaseDTO.StockItemCode))
                ? singleRangeGroup[nameof(PriceBandsBaseDTO.StockItemCode)].FirstOrDefault()
                : null;

            if (productServicePriceRange == null)
            {
                throw new Exception("Product/Service range required");
            }

            // SourceID counts from 1 and increases only for groups that have single-cell values,
            // whether or not a DTO is added.
            var rowCount = 1;
            foreach (var detailGroup in groupByDetail)
            {
                rangeValues.Clear();
                multiRowRangeValues.Clear();
                foreach (var range in detailGroup.Value)
                {
                    // A single-cell range is read as one value, and anything larger is read as a
                    // 2D array indexed from 1.
                    if (range.RangeSize == 1)
                    {
                        rangeValues.Add(range, _spreadSheetIO.GetValue(1, _rangeNames.FullRangeName(ExcelMetaData()[range.PropertyName.FullName()])));
                    }
                    else
                    {
                        multiRowRangeValues.Add(range, (object[,]) _spreadSheetIO.GetRangeValues(_rangeNames.FullRangeName(ExcelMetaData()[range.PropertyName.FullName()])));
                    }
                }

                if (rangeValues.Count > 0)
                {
                    // Only a multi-row range named in the metadata KeyRange can drive row
                    // iteration; without one the group is skipped but rowCount still advances.
                    var keyRange = multiRowRangeValues.Keys.FirstOrDefault(k => ExcelMetaData().KeyRange.Contains(k.PropertyName.FullName()));
                    if (keyRange != null)
                    {
                        var dto = new PriceBandsDTO {SourceId = rowCount};
                        var rowDto = PopulateDto(dto, rangeValues, multiRowRangeValues, customerRangeValues, keyRange, populateDetails, productServicePriceRange);
                        // When details are loaded, a band with a blank name is dropped; without
                        // details every non-null row is kept.
                        if (rowDto != null && (!string.IsNullOrWhiteSpace(rowDto.Name) || !populateDetails))
                        {
                            dtoList.Add(rowDto);
                        }
                    }

                    rowCount++;
                }
            }

            return dtoList;
        }

        /// <summary>        /// Gets a child object for the row.        /// </summary>        /// <param name="childObjectType">The child object type.</param>        /// <param name="index">The row number.</param>        /// <param name="multiRowRangeValues">Multi item range.</param>               /// <returns>Child object for the row.</returns>
        private BusinessDTO GetChildObject(Type childObjectType, int index, Dictionary<RangeStatus, object[,]> multiRowRangeValues, RangeStatus keyRange)
        {
            // A row whose key cell is empty yields no child object, which is how blank rows end
            // the data. Arrays from the spreadsheet are indexed from 1, so column 1 is the first
            // column.
            if (multiRowRangeValues[keyRange][index, 1] != null)
            {
                var childObject = Activator.CreateInstance(childObjectType);
                foreach (var range in multiRowRangeValues)
                {
                    // Every multi-row range is applied to the child; ranges with no matching
                    // property are skipped inside SetValue.
                    SetValue(childObject, range.Key, index);
                }

                return (BusinessDTO) childObject;
            }

            return null;
        }

        /// <summary>        /// Sets a value on a DTO.        /// </summary>        /// <param name="obj">The object to set the value on.</param>        /// <param name="range">The range / property.</param>        /// <param name="index">The row number.</param>
        private void SetValue(object obj, RangeStatus range, int index)
        {
            var error = string.Empty;
            // The property is resolved through the metadata entry's name, not the range's own
            // name, so the cell type conversion follows that property's type.
            var propInfo = PBPropertyCache.GetPropertyInfoForArray(ExcelMetaData()[range.PropertyName.FullName()].PropertyName.Name, obj.GetType());
            if (propInfo != null)
            {
                // Any conversion error text is returned through error, which is discarded here, so
                // a failed conversion only affects the value that is set.
                propInfo.SetValue(obj, _spreadSheetIOAPI.GetValue(index, ExcelMetaData()[range.PropertyName.FullName()], propInfo.PropertyType, ref error));
            }
        }
    }
}
