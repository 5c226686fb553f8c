/*
 * Attaches browse (lookup) objects to the Excel metadata fields for price bands, so cells for
 * names, dates, types, currencies and stock items offer a picker. The constructor takes its
 * browses from one aggregate parameter object, plus the options service. AddBrowseObjects reads
 * the UsePriceBandSideBySide option and follows one of two layouts. In the side-by-side layout it
 * wires the stock fields and then each array field under the main price band's PriceBands,
 * choosing by element property name. Otherwise it sets a fixed BrowseObject on the single price
 * band header and detail fields.
 */
using System.Collections.Generic;
using System.Linq;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Types.PriceBands;
using Prilelia.Excelerator.Types;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;

namespace Prilelia.Excelerator.Sage200.PriceBands
{
    public class PriceBandsAddBrowseObjects : S200AddBrowseObjectsBase
    {
        public int NumberOfPriceBandsList { get; set; } = 5;
        private readonly IPriceBandsBrowseByList _priceBandsBrowseByList;
        private readonly IPriceBandTypes _priceBandTypesBrowse;
        private readonly ISetStartingPricesBrowse _setStartingPricesBrowse;
        private readonly ICopyFromPriceBandsBrowse _copyFromPriceBandsBrowse;
        private readonly ICurrenciesBrowse _currenciesBrowse;
        private readonly IStockCodeBrowseList _stockCodeBrowseList;
        private readonly IStockCodeBrowse _stockCodeBrowse;
        private readonly IPriceBandsStockBrowse _priceBandsStockBrowse;
        private readonly IPriceBandsBrowseSideBySide _priceBandsBrowseSideBySide;
        private readonly IOptionsConfigurationService _optionsConfigurationService;

        /// <summary>
        /// Each browse is checked here, so a missing one fails with an ArgumentNullException naming
        /// that property when the object is built, rather than later when a field is wired.
        /// </summary>
        public PriceBandsAddBrowseObjects(IPriceBandsAddBrowseObjectsParams priceandsAddBrowseObjectsParams, IOptionsConfigurationService optionsConfigurationService)
            : base(priceandsAddBrowseObjectsParams)
        {
            _optionsConfigurationService = optionsConfigurationService ?? throw new System.ArgumentNullException("optionsConfigurationService");
            _priceBandTypesBrowse = priceandsAddBrowseObjectsParams.PriceBandTypesBrowse ?? throw new System.ArgumentNullException("PriceBandTypesBrowse");
            _setStartingPricesBrowse = priceandsAddBrowseObjectsParams.SetStartingPricesBrowse ?? throw new System.ArgumentNullException("SetStartingPricesBrowse");
            _copyFromPriceBandsBrowse = priceandsAddBrowseObjectsParams.CopyFromPriceBandsBrowse ?? throw new System.ArgumentNullException("CopyFromPriceBandsBrowse");
            _currenciesBrowse = priceandsAddBrowseObjectsParams.CurrenciesBrowse ?? throw new System.ArgumentNullException("CurrenciesBrowse");
            _priceBandsBrowseByList = priceandsAddBrowseObjectsParams.PriceBandsBrowseByList ?? throw new System.ArgumentNullException("PriceBandsBrowseByList");
            _stockCodeBrowseList = priceandsAddBrowseObjectsParams.StockCodeBrowseList ?? throw new System.ArgumentNullException("StockCodeBrowseList");
            _stockCodeBrowse = priceandsAddBrowseObjectsParams.StockCodeBrowse ?? throw new System.ArgumentNullException("StockCodeBrowse");
            _priceBandsStockBrowse = priceandsAddBrowseObjectsParams.PriceBandsStockBrowse ?? throw new System.ArgumentNullException("PriceBandsStockBrowse");
            _priceBandsBrowseSideBySide = priceandsAddBrowseObjectsParams.PriceBandsBrowseSideBySide ?? throw new System.ArgumentNullException("PriceBandsBrowseSideBySide");
        }

        /// <summary>
        /// Changes the given metadata items in place and returns nothing; callers see the browses
        /// on the same list they passed in.
        /// </summary>
        public override void AddBrowseObjects(List<ExcelMetaDataField> exMetaDataList)
        {
            // Make the TO Stock fields browse to the stock code browse
            if (_optionsConfigurationService.GetBooleanValue("UsePriceBandSideBySide"))
            {
                // Side-by-side layout: the stock code gets the stock code browse, while the
                // description gets the price-band stock browse.
                FindItem<PriceBandsBaseDTO>(x => x.StockItemCode, exMetaDataList).BrowseObject = _stockCodeBrowse;
                FindItem<PriceBandsBaseDTO>(x => x.StockItemDescription, exMetaDataList).BrowseObject = _priceBandsStockBrowse;

                // Path of the main price band's PriceBands array as ExUtils names it; array
                // element fields record this same path in their ArrayBaseProperty.
                var basePropName = ExUtils.GetFullPropertyName<PriceBandsBaseDTO>(x => x.MainPriceBand.PriceBands);
                // Only fields whose ArrayBaseProperty matches that path are visited; a null
                // ArrayBaseProperty is compared as an empty string.
                foreach (var b in exMetaDataList.Where(x => (x.ArrayBaseProperty ?? "") == basePropName))
                {
                    // Maps the element field's name back to the PriceBandsDTO property it stands
                    // for; a null result means no match, and the field is left unchanged.
                    var p = PBPropertyCache.GetPropertyInfoForArray(b.PropertyName.Name, typeof(PriceBandsDTO));
                    if (p != null)
                    {
                        // Array fields get a deferred BrowseObjectFunc instead of a BrowseObject,
                        // so the browse is fetched only when asked for. Property names not listed
                        // here keep whatever browse they already had.
                        switch (p.Name)
                        {
                            case "Name":
                                b.ExcelData.BrowseObjectFunc = () => _priceBandsBrowseSideBySide;
                                break;
                            case "StartDate":
                                b.ExcelData.BrowseObjectFunc = () => DateBrowse;
                                break;
                            case "EndDate":
                                b.ExcelData.BrowseObjectFunc = () => DateBrowse;
                                break;
                            case "PriceBandType":
                                b.ExcelData.BrowseObjectFunc = () => _priceBandTypesBrowse;
                                break;
                            case "SetStartingPrices":
                                b.ExcelData.BrowseObjectFunc = () => _setStartingPricesBrowse;
                                break;
                        }
                    }
                }
            }

            else
            {
                // Make the Name field browse to the price bands list browse
                FindItem<PriceBandsExtDTO>(x => x.Name, exMetaDataList).BrowseObject = _priceBandsBrowseByList;

                // Make the Primary EndDate field browse
                FindItem<PriceBandsExtDTO>(x => x.EndDate, exMetaDataList).BrowseObject = DateBrowse;

                // Make the EndDate fields browse
                FindItem<PriceBandsExtDTO>(x => x.EndDate, exMetaDataList).BrowseObject = DateBrowse;

                // Make the TO Stock fields browse to the stock code browse
                FindItem<PriceBandsDetailDTO>(x => x.StockItemCode, exMetaDataList).BrowseObject = _stockCodeBrowseList;
                // List layout: the stock code uses the stock code list browse and the description
                // uses the single stock code browse. The assignments that follow give each price
                // band header field its own browse.
                FindItem<PriceBandsDetailDTO>(x => x.StockItemDescription, exMetaDataList).BrowseObject = _stockCodeBrowse;

                // Make the Currency field browse
                FindItem<PriceBandsExtDTO>(x => x.Currency, exMetaDataList).BrowseObject = _currenciesBrowse;

                // Make the PriceBandType field browse
                FindItem<PriceBandsExtDTO>(x => x.PriceBandType, exMetaDataList).BrowseObject = _priceBandTypesBrowse;

                // Make the SetStartingPrices field browse
                FindItem<PriceBandsExtDTO>(x => x.SetStartingPrices, exMetaDataList).BrowseObject = _setStartingPricesBrowse;

                // Make the PricesFromPriceBand field browse
                FindItem<PriceBandsExtDTO>(x => x.PricesFromPriceBand, exMetaDataList).BrowseObject = _copyFromPriceBandsBrowse;
            }
        }
    }
}
