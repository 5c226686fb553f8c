/*
 * Reads, fills and deletes Sage 200 price bands and their stock item prices, and maps them to
 * DTOs. Bands are looked up by name through GetSagePriceBands. The download and fill methods get
 * their detail rows from GetStockItemPriceViews, which takes code chunks of at most 100 from
 * SplitBySize plus the download-type flags. The download, fill and fetch-by-code methods first
 * load the standard band's prices into a code-to-price map, so that each detail can carry a
 * StandardPrice. Enum browse lists and lookups share two lazily built static EnumFilterArg
 * instances.
 */
using Autofac.Extras.DynamicProxy;
using Castle.Core;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Interfaces;
using Prilelia.DTO.Base.Models;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Types.PriceBook;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Sage200.Server;
using Prilelia.Sage200.Server.Core;
using Prilelia.Sage200.Server.Types;
using Prilelia.Sage200.Types.DAO;
using Sage.Accounting.PriceBook;
using Sage.Accounting.PriceBook.Views;
using Sage.Common.DataAccess;
using Sage.Common.EnumerableOperations;
using Sage.ObjectStore;
using Sage.ObjectStore.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Security;

namespace Prilelia.Sage200.PriceBands.Server
{
    [Intercept(typeof(DebugInterceptAttribute))]
    public class PriceBandsSDAO : SageDAOBase, IPriceBandsSDAO, IReset
    {
        /// <summary>
        /// Cached EnumFilterArg for PriceBandTypeEnum, built on first use by
        /// GetPriceBandTypeEnumArg and shared by every instance; it supplies the band-type text in
        /// browse rows and header DTOs.
        /// </summary>
        private static EnumFilterArg _priceBandTypeEnumArg;
        /// <summary>
        /// Cached EnumFilterArg for NewSellingPriceTerms, built on first use by
        /// GetNewSellingPriceTermsArg and shared by every instance.
        /// </summary>
        private static EnumFilterArg _newSellingPriceTerms;

        public PriceBandsSDAO(IDAOServiceAggregate daoServiceAggregate)
            : base(daoServiceAggregate)
        {
        }

        /// <summary>
        /// Returns one browse row per band whose Name is not empty. Bands are read through
        /// LargeDataSetEnumerableOperation in batches of 1000, with GetKey supplying each band's
        /// Name as the key. The callback converts each band with PopulatePriceBandForBrowse and
        /// appends it to the shared result list, so the list is complete only after Evaluate
        /// returns.
        /// </summary>
        [SecuritySafeCritical]
        public IEnumerable<PriceBandBrowseDTO> GetPriceBandsBrowse(BrowseGetDataArgs dataArgs)
        {
            Sage.Accounting.PriceBook.PriceBands sagePriceBands = new Sage.Accounting.PriceBook.PriceBands();
            List<PriceBandBrowseDTO> returnValue = new List<PriceBandBrowseDTO>();
            const int batchSize = 1000;
            var filter = new Filter("Name", Sage.Common.Data.FilterOperator.IsNotEqualTo, string.Empty);
            sagePriceBands.Query.Filters.Add(filter);
            LargeDataSetEnumerableOperation.Op(sagePriceBands, filter, new PersistentObjectCollectionPager.KeyFn(GetKey), batchSize, new LargeDataSetEnumerableOperation.Fn(item =>
            {
                returnValue.Add(PopulatePriceBandForBrowse((PriceBand)item));
                return null;
            })).Evaluate();

            //LargeDataSetEnumerableOperation: use this instead of foreach loop for large data
            return returnValue;
        }

        /// <summary>
        /// Returns the Price Band Types for Browse
        /// </summary>
        public IEnumerable<CodeAndNameDTO> GetPriceBandTypes()
        {
            return Utility.GetEnumForBrowse(GetPriceBandTypeEnumArg);
        }

        /// <summary>
        /// Retrieves price Band Type corresponding to given key
        /// </summary>
        public bool GetPriceBandType(string code, ref int value)
        {
            return Utility.GetEnumValue(GetPriceBandTypeEnumArg, code, ref value);
        }

        public IEnumerable<CodeAndNameDTO> GetSellingPriceTerms()
        {
            // The PriceUnchanged term is dropped from the browse list. GetSellingPriceTerm below
            // reads the unfiltered enum arg, so it still resolves that code.
            return Utility.GetEnumForBrowse(GetNewSellingPriceTermsArg).Where(f => { return f.Code != "PriceUnchanged"; }).ToList();
        }

        public bool GetSellingPriceTerm(string code, ref int value)
        {
            return Utility.GetEnumValue(GetNewSellingPriceTermsArg, code, ref value);
        }

        /// <summary>
        /// Does nothing; the cached static enum args are not cleared here.
        /// </summary>
        public void Reset()
        {
        }

        /// <summary>
        /// Returns the first band whose Name equals the given name, or null when none matches;
        /// every caller in this class skips or reports a null result.
        /// </summary>
        public PriceBand GetSagePriceBands(string name)
        {
            Sage.Accounting.PriceBook.PriceBands priceBands = new Sage.Accounting.PriceBook.PriceBands();
            priceBands.Query.Filters.Add(new Filter("Name", name));

            return priceBands.First;
        }

        /// <summary>
        /// Builds one PriceBandsExtDTO per download parameter whose band exists, in parameter
        /// order. Unless HeaderOnly is set, detail rows are added. A non-empty StockItemsToDownload
        /// list is queried in chunks of 100 codes. An empty list queries with no code filter, so it
        /// returns every item price in the band, still limited by PriceBandDownloadType.
        /// Cancellation is checked before each band and before each chunk, and it sets
        /// WasCancelled.
        /// </summary>
        public List<PriceBandsDTO> GetPriceBandsByParameters(PriceBandsDataServiceArgs dataArgs)
        {
            // Standard band prices keyed by stock code, used for each detail's StandardPrice. Add
            // throws if the view returns the same code twice, and that ends the whole call.
            Dictionary<string, decimal> standardPriceDict = new Dictionary<string, decimal>();

            StockItemStockItemPriceViews standardPriceViews = new StockItemStockItemPriceViews();
            standardPriceViews.Query.Filters.Add(new Filter("PriceBandID", Sage.Accounting.PriceBook.PriceBands.ReturnStandardBand()));
            standardPriceViews.Query.Sorts.Add(new Sort("Code", true));
            foreach (StockItemStockItemPriceView view in standardPriceViews)
            {
                standardPriceDict.Add(view.Code, view.Price);
            }

            List<PriceBandsDTO> returnValue = new List<PriceBandsDTO>();
            if (dataArgs.DownloadParameters != null)
            {
                foreach (PriceBandDownloadParameters downloadParameter in dataArgs.DownloadParameters)
                {
                    // A null list is replaced on the caller's own parameter object, so after the
                    // call it holds an empty list; an empty list means all items below.
                    if (downloadParameter.StockItemsToDownload == null)
                    {
                        downloadParameter.StockItemsToDownload = new List<string>();
                    }

                    if (dataArgs.Token.IsCancellationRequested)
                    {
                        dataArgs.WasCancelled = true;
                        break;
                    }

                    PriceBand sagePriceBand = GetSagePriceBands(downloadParameter.Name);
                    if (sagePriceBand == null)
                    {
                        continue;
                    }
                    
                    var dto = new PriceBandsExtDTO();
                    PopulatePriceBand(sagePriceBand, dto);

                    if (!dataArgs.HeaderOnly)
                    {
                        if (downloadParameter.StockItemsToDownload.Count > 0)
                        {
                            var fullCodes = SplitBySize(downloadParameter.StockItemsToDownload, 100);
                            foreach (List<string> fullCode in fullCodes)
                            {
                                if (dataArgs.Token.IsCancellationRequested)
                                {
                                    dataArgs.WasCancelled = true;
                                    // This break leaves only the chunk loop. The band in progress
                                    // is still added to the result with the details read so far,
                                    // and the outer check then stops before the next band.
                                    break;
                                }
                                var views = GetStockItemPriceViews(fullCode, sagePriceBand,
                                    downloadParameter.PriceBandDownloadType);
                                // Every chunk appends to the same dto. For example, 250 codes give
                                // three queries of 100, 100 and 50 codes, and their rows land in
                                // one detail list in chunk order.
                                PopulatePriceBandDetails(sagePriceBand, dto, standardPriceDict, views);
                            }
                        }
                        else
                        {
                            // StockItemsToDownload is empty here, so GetStockItemPriceViews adds
                            // no Code filter.
                            var views = GetStockItemPriceViews(downloadParameter.StockItemsToDownload, sagePriceBand, downloadParameter.PriceBandDownloadType);
                            PopulatePriceBandDetails(sagePriceBand, dto, standardPriceDict, views);
                        }
                    }
                    returnValue.Add(dto);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Fills prices into the detail DTOs already present rather than adding rows. Details are
        /// grouped by StockItemCode, and the codes are queried in chunks of 100 against the band
        /// with the ALL flag. Each returned view row overwrites every detail that shares its code.
        /// Details whose code has no price row in the band keep their incoming values, and DTOs
        /// whose name matches no Sage band are skipped.
        /// </summary>
        [SecuritySafeCritical]
        public void PopulatePriceBands(IEnumerable<PriceBandsDTO> priceBands)
        {
            Dictionary<string, decimal> standardPriceDict = new Dictionary<string, decimal>();

            StockItemStockItemPriceViews standardPriceViews = new StockItemStockItemPriceViews();
            standardPriceViews.Query.Filters.Add(new Filter("PriceBandID", Sage.Accounting.PriceBook.PriceBands.ReturnStandardBand()));
            standardPriceViews.Query.Sorts.Add(new Sort("Code", true));
            foreach (StockItemStockItemPriceView view in standardPriceViews)
            {
                standardPriceDict.Add(view.Code, view.Price);
            }

            foreach (PriceBandsDTO dto in priceBands)
            {
                PriceBand sagePriceBand = GetSagePriceBands(dto.Name);
                if (sagePriceBand == null)
                {
                    continue;
                }

                if (dto.PriceBandDetailList == null || dto.PriceBandDetailList.Count == 0)
                {
                    // A band with an empty or null detail list is skipped; later DTOs are still
                    // filled.
                    continue;
                }
                // Groups details by code so that repeated codes all get the same values; for
                // example, two details for code A both receive A's price.
                Dictionary<string, List<PriceBandsDetailDTO>> stockItemCodeOfAPriceBand = new Dictionary<string, List<PriceBandsDetailDTO>>();
                foreach (PriceBandsDetailDTO detail in dto.PriceBandDetailList)
                {
                    if (!stockItemCodeOfAPriceBand.ContainsKey(detail.StockItemCode))
                    {
                        stockItemCodeOfAPriceBand.Add(detail.StockItemCode, new List<PriceBandsDetailDTO>());
                    }
                    stockItemCodeOfAPriceBand[detail.StockItemCode].Add(detail);
                }
                // Codes are passed with their repeats kept. A code that repeats across two chunks
                // is fetched twice, and its details are written again from the same row.
                var fullCodes = SplitBySize(dto.PriceBandDetailList.Select(d => d.StockItemCode).ToList(), 100);
                foreach (List<string> fullCode in fullCodes)
                {
                    var sagePriceBandDetailViews = GetStockItemPriceViews(fullCode, sagePriceBand, PriceBandDownloadType.ALL);
                    foreach (StockItemStockItemPriceView sagePriceBandDetailView in sagePriceBandDetailViews)
                    {
                        if (stockItemCodeOfAPriceBand.ContainsKey(sagePriceBandDetailView.Code))
                        {
                            foreach (PriceBandsDetailDTO priceData in stockItemCodeOfAPriceBand[sagePriceBandDetailView.Code])
                            {
                                priceData.Price = sagePriceBandDetailView.Price;
                                // Uses the band's own price when the code is missing from the
                                // standard band.
                                priceData.StandardPrice = standardPriceDict.ContainsKey(sagePriceBandDetailView.Code) ? standardPriceDict[sagePriceBandDetailView.Code] : sagePriceBandDetailView.Price;
                                priceData.StockItemCode = sagePriceBandDetailView.Code;
                                priceData.StockItemDescription = sagePriceBandDetailView.Name;
                                priceData.UseStandardPrice = sagePriceBandDetailView.UseStandard;
                                priceData.Unit = sagePriceBandDetailView.StockUnitName;
                            }
                        }
                    }
                }

            }
        }

        /// <summary>
        /// Treats each entry in GetTheseCodes as a band name. For each name that matches a band it
        /// returns a header DTO and, unless HeaderOnly is set, every price row in that band, with
        /// no code or download-type filtering. A null or empty list returns an empty list before
        /// any query runs. Cancellation is checked before each name.
        /// </summary>
        public List<PriceBandsDTO> GetPriceBandsForCodes(PriceBandsDataServiceArgs dataArgs)
        {
            DebugLog("In PriceBandsSDAO.GetPriceBandsForCodes");
            List<PriceBandsDTO> returnValue = new List<PriceBandsDTO>();
            if (dataArgs.GetTheseCodes == null || dataArgs.GetTheseCodes.Count == 0)
            {
                return returnValue;
            }

            Dictionary<string, decimal> standardPriceDict = new Dictionary<string, decimal>();

            StockItemStockItemPriceViews views = new StockItemStockItemPriceViews();
            views.Query.Filters.Add(new Filter("PriceBandID", Sage.Accounting.PriceBook.PriceBands.ReturnStandardBand()));
            views.Query.Sorts.Add(new Sort("Code", true));
            foreach (StockItemStockItemPriceView view in views)
            {
                standardPriceDict.Add(view.Code, view.Price);
            }

            foreach (string code in dataArgs.GetTheseCodes)
            {
                if (dataArgs.Token.IsCancellationRequested)
                {
                    dataArgs.WasCancelled = true;
                    break;
                }

                PriceBand sagePriceBand = GetSagePriceBands(code);
                if (sagePriceBand == null) 
                {
                    continue;
                }

                // This query filters on the band object itself and takes no PriceBandDownloadType,
                // unlike GetStockItemPriceViews.
                StockItemStockItemPriceViews sagePriceBandDetailViews = new StockItemStockItemPriceViews();
                sagePriceBandDetailViews.Query.Filters.Add(new Filter("PriceBandID", sagePriceBand));
                sagePriceBandDetailViews.Query.Sorts.Add(new Sort("Code", true));
                // A plain PriceBandsDTO here, whereas GetPriceBandsByParameters builds
                // PriceBandsExtDTO.
                PriceBandsDTO dto = new PriceBandsDTO();
                PopulatePriceBand(sagePriceBand, dto);

                if (!dataArgs.HeaderOnly)
                {
                    PopulatePriceBandDetails(sagePriceBand, dto, standardPriceDict, sagePriceBandDetailViews);
                }


                returnValue.Add(dto);
            }

            DebugLog("Leaving PriceBandsSDAO.GetPriceBandsForCodes");

            return returnValue;
        }

        /// <summary>
        /// Removes the stock item prices of the given band. The band's StockItemPrices collection
        /// is filtered to this band and cleared through its PersistentObjectCollection base, and
        /// Update then persists the change.
        /// </summary>
        [SecuritySafeCritical]
        public void DeletePriceBandDetails(PriceBand sagePriceBand)
        {
            StockItemPrices stockItemPrices = sagePriceBand.StockItemPrices;
            stockItemPrices.Query.Filters.Add(new Filter("PriceBandID", sagePriceBand));
            //use object level deletion, in bulk
            ((PersistentObjectCollection)stockItemPrices).Clear();
            stockItemPrices.Update();
        }

        /// <summary>
        /// Returns the same list it was given, with IsDeleted and ErrorMessage set on its entries;
        /// a null or empty list is returned as is.
        /// </summary>
        public List<PriceBandDeleteParameter> DeletePriceBands(List<PriceBandDeleteParameter> priceBands)
        {
            if (priceBands == null || priceBands.Count == 0)
            {
                return priceBands;
            }

            // All deletes share one in-memory rollback transaction, and it is committed only if
            // every band succeeded; a single failure leaves every band undeleted, and every band
            // is then reported with IsDeleted = false.
            using (var t = new PersistentObjectTransaction(RollbackStorageType.Memory))
            {
                var exceptionEncountered = false;
                foreach (PriceBandDeleteParameter priceBand in priceBands)
                {
                    try
                    {
                        //disable error prompt that says "Are you sure you want a delete this pricelist?" 
                        //-- on the assumption we want to silently delete the pricelist

                        priceBand.IsDeleted = false;

                        // An unknown name counts as a failure, so it also blocks the commit for
                        // every other band in the list.
                        var sagePriceBand = GetSagePriceBands(priceBand.Name);
                        if (sagePriceBand == null)
                        {
                            priceBand.ErrorMessage = "Invalid price band name";
                            exceptionEncountered = true;
                            continue;
                        }
                        
                        // Only a band that still has linked customers gets OkToContineDeletion set
                        // first; both branches then call Delete.
                        if (sagePriceBand.Customers.IsEmpty)
                        {
                            sagePriceBand.Delete();
                        }
                        else
                        {
                            sagePriceBand.OkToContineDeletion = true;
                            sagePriceBand.Delete();
                        }
                        priceBand.IsDeleted = true;
                    }
                    catch (Exception exc)
                    {
                        priceBand.ErrorMessage = exc.Message;
                        exceptionEncountered = true;
                    }
                }

                if (exceptionEncountered == false)
                {
                    t.Commit();
                }
                else
                {
                    priceBands.ForEach(p => p.IsDeleted = false);
                }
            }

            return priceBands;
        }

        /// <summary>
        /// Lists every price book customer with no filter, mapping reference, name and currency ISO
        /// code.
        /// </summary>
        public List<LinkedCustomerBrowseDTO> GetLinkedCustomeras()
        {
            PriceBookCustomers linkedCustomers = new PriceBookCustomers();
            var returnValue = new List<LinkedCustomerBrowseDTO>();
            foreach (PriceBookCustomer linkedCustomer in linkedCustomers)
            {
                returnValue.Add(new LinkedCustomerBrowseDTO()
                {
                    Reference = linkedCustomer.Reference,
                    Name = linkedCustomer.Name,
                    Currency = linkedCustomer.Currency.CurrencyISOCode.Code
                });
            }
            return returnValue;
        }

        /// <summary>
        /// Maps a band to a browse row. The type becomes its enum text, the ID is the primary key
        /// read as an int, and both dates come from GetDateValue.
        /// </summary>
        private PriceBandBrowseDTO PopulatePriceBandForBrowse(PriceBand item)
        {
            var priceBand = new PriceBandBrowseDTO()
            {
                Name = item.Name,
                Description = item.Description,
                PriceBandType = Utility.GetEnumText(GetPriceBandTypeEnumArg, (int)item.PriceBandType),
                Currency = item.Currency.CurrencyISOCode.Code,
                StartDate = GetDateValue(item, true),
                EndDate = GetDateValue(item, false),
                ID = item.PrimaryKey.GetInt32()
            };
            return priceBand;
        }

        /// <summary>
        /// Paging key for LargeDataSetEnumerableOperation: the band's Name.
        /// </summary>
        private object GetKey(object priceBand)
        {
            return ((PriceBand)priceBand).Name;
        }

        private DateTime? GetDateValue(PriceBand item, bool isStartDate)
        {
            // Universal bands have no active dates, so both dates are left null for them.
            if (item.PriceBandType == PriceBandTypeEnum.Universal) return null;
            DateTime date = isStartDate ? item.ActiveDateTimeFrom : item.ActiveDateTimeTo;
            // DateTime.MinValue marks an unset date; for example, a band whose ActiveDateTimeTo is
            // MinValue gets a null EndDate while its start date is kept.
            if (date == DateTime.MinValue) return null;
            return date;
        }

        #region Enums
        /// <summary>
        /// Creates the band-type EnumFilterArg on the first call and returns that same instance on
        /// later calls.
        /// </summary>
        public static EnumFilterArg GetPriceBandTypeEnumArg()
        {
            if (_priceBandTypeEnumArg == null)
            {
                _priceBandTypeEnumArg = new EnumFilterArg(
                    new[] { "(", ")" },
                    false,
                    typeof(PriceBandTypeEnum)
                    );
            }
            return _priceBandTypeEnumArg;
        }

        /// <summary>
        /// Same lazy pattern as GetPriceBandTypeEnumArg, for NewSellingPriceTerms.
        /// </summary>
        public static EnumFilterArg GetNewSellingPriceTermsArg()
        {
            if (_newSellingPriceTerms == null)
            {
                _newSellingPriceTerms = new EnumFilterArg(
                    new[] { "NewSellingPriceTerms" },
                    false,
                    typeof(NewSellingPriceTerms)
                    );
            }
            return _newSellingPriceTerms;
        }
        #endregion

        #region PriceBandDetails code
        /// <summary>
        /// Builds, but does not run, a price-view query for one band, sorted by Code. Its filters
        /// are combined with And: an optional Code IN list, the download-type filters and the band
        /// ID. With null or empty codes there is no Code filter, so the query covers every item in
        /// the band.
        /// </summary>
        [SecuritySafeCritical]
        private StockItemStockItemPriceViews GetStockItemPriceViews(List<string> codes, PriceBand priceBand, PriceBandDownloadType priceBandDownloadType)
        {
            StockItemStockItemPriceViews returnValue = new StockItemStockItemPriceViews();


            if (codes != null && codes.Count > 0)
            {
                returnValue.Query.Filters.LogicalOperator = Sage.Common.Data.LogicalOperator.And;
                returnValue.Query.Filters.Add(InFilter.CreateNew("Code", Sage.Common.Expressions.InOperator.Contains, codes.ToArray()));
            }

            // The IgnoreZeroPrice and IgnoreStandardPrice filters apply only when the ALL flag is
            // absent; with ALL set, every price row in the band is returned.
            if (!HasValue(PriceBandDownloadType.ALL, priceBandDownloadType))
            {
                if (HasValue(PriceBandDownloadType.IgnoreZeroPrice, priceBandDownloadType))
                {
                    // A price of zero or less counts as no price set, so only prices above zero
                    // are kept.
                    returnValue.Query.Filters.Add(new Filter("Price", Sage.Common.Data.FilterOperator.GreaterThan, 0m));
                }

                if (HasValue(PriceBandDownloadType.IgnoreStandardPrice, priceBandDownloadType))
                {
                    // Keeps only rows whose UseStandard is 0.
                    returnValue.Query.Filters.Add(new Filter("UseStandard", 0));
                }
            }


          
        
            // The band filter is added after the optional ones and applies in every case.
            returnValue.Query.Filters.Add(new Filter("PriceBandID", priceBand.PriceBand));

            returnValue.Query.Sorts.Add(new Sort("Code", true));
            return returnValue;
        }

        /// <summary>
        /// Lazily yields copied consecutive ranges of at most size items. For example, 250 codes
        /// with size 100 give items 0-99, 100-199 and 200-249. An empty list yields nothing.
        /// </summary>
        private IEnumerable<List<string>> SplitBySize(List<string> fullCodes, int size)
        {
            for (int index = 0; index < fullCodes.Count; index += size)
            {
                yield return fullCodes.GetRange(index, Math.Min(size, fullCodes.Count - index));
            }
        }
        
        /// <summary>
        /// True when checkIn and valueToCheck share any set bit: the flags are ANDed, and a
        /// non-zero result converts to true.
        /// </summary>
        bool HasValue(PriceBandDownloadType valueToCheck, PriceBandDownloadType checkIn)
        {
            return Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(checkIn & valueToCheck);
        }

        /// <summary>
        /// Appends one detail per view row to dto.PriceBandDetailList, so the query runs as it is
        /// enumerated. StandardPrice comes from the standard-price map, or from the row's own price
        /// when the code is absent; for example, code X priced 12.50 with no standard row gets a
        /// StandardPrice of 12.50.
        /// </summary>
        [SecuritySafeCritical]
        private void PopulatePriceBandDetails(PriceBand sagePriceBand, PriceBandsDTO dto, Dictionary<string, decimal> standardPrices, StockItemStockItemPriceViews views)
        {
            foreach (StockItemStockItemPriceView view in views)
            {
                dto.PriceBandDetailList.Add(new PriceBandsDetailDTO()
                {
                    Price = view.Price,                  
                    StandardPrice = standardPrices.ContainsKey(view.Code) ? standardPrices[view.Code] : view.Price,
                    StockItemCode = view.Code,
                    StockItemDescription = view.Name,
                    UseStandardPrice = view.UseStandard,
                    Unit = view.StockUnitName
                });
            }
        }
        #endregion

        #region Conversions
        /// <summary>
        /// Copies the header fields onto dto and returns it. A null dto is replaced by a new
        /// PriceBandsExtDTO, so in that case the caller must use the return value.
        /// </summary>
        [SecuritySafeCritical]
        private PriceBandsDTO PopulatePriceBand(PriceBand sagePriceBand, PriceBandsDTO dto)
        {            
            if (dto == null)
            {
                dto = new PriceBandsExtDTO();
            }
                                            
            dto.Currency = sagePriceBand.Currency.CurrencyISOCode.Code;
            dto.Description = sagePriceBand.Description;
            dto.Name = sagePriceBand.Name;
            dto.PriceBandType = Utility.GetEnumText(GetPriceBandTypeEnumArg, (int)sagePriceBand.PriceBandType);
            dto.IsActive = sagePriceBand.IsActive;
            dto.Id = sagePriceBand.PrimaryKey.GetInt32();

            switch (sagePriceBand.PriceBandType)
            {
                // Universal bands leave StartDate and EndDate untouched on the DTO.
                case PriceBandTypeEnum.Universal:
                    break;
                case PriceBandTypeEnum.Limited:
                    // Only the end date maps DateTime.MinValue to null; the start date is copied
                    // as is. Band types other than Universal and Limited also leave both dates
                    // untouched.
                    dto.StartDate = sagePriceBand.ActiveDateTimeFrom;
                    dto.EndDate = (sagePriceBand.ActiveDateTimeTo == DateTime.MinValue) ? null : (DateTime?)sagePriceBand.ActiveDateTimeTo;
                    break;
            }

            return dto;
        }

        #endregion
    }
}
