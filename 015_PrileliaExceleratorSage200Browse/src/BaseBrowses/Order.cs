/*
 * Abstract base for order browses and downloads, whose behaviour is wired into the base browse
 * through delegates set in the constructor. Those delegates read the spreadsheet's cached range
 * group status. When no detail columns are present the browse works header-only, which forces
 * multi-selection. BeforeDisplay reads the options, and AfterViewModelInitialise gives the view
 * model factories that call the abstract CreateDataArgs and CreateSelectedDataArgs. HeaderOnly is
 * shared state: UseMultiSelectionDelegate sets it, and the argument factories and
 * InternalCopyResultsAfterClear later read it, so they see the value from that delegate's last
 * run.
 */
using Prilelia.DTO.Base.MetaData;
using Prilelia.DTO.Base.Models;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Browse;
using Prilelia.Excelerator.Types.Configuration;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Detail;
using Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header;
using Prilelia.Sage200.Finance.Types.Browse;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Prilelia.Excelerator.Sage200.Browses.BaseBrowses
{
    /// <summary>
    /// base for order downloads and browses
    /// </summary>
    public abstract class Order<THeader, TDetail> : BrowseMetadataFeedBased, IOrder where THeader : OrderDTO where TDetail : OrderStandardItemDTO
    {
        /// <summary>
        /// Stays false until UseMultiSelectionDelegate runs. It is read at call time by the
        /// argument factories and when results are written to the sheet.
        /// </summary>
        protected bool HeaderOnly = false;
        /// <summary>
        /// Options are read through this service on each BeforeDisplay. The constructor throws if
        /// the aggregate supplies none.
        /// </summary>
        protected readonly IOptionsConfigurationService OptionsConfigurationService;

        /// <summary>
        /// Builds the arguments for the main fetch. Subclasses supply the concrete argument type,
        /// which carries the field list, status filter, trader and header-only flag.
        /// </summary>
        protected abstract OrderDataServiceArgs CreateDataArgs(IEnumerable<string> getTheseFields, OrderStatusFetchEnum orderStatusStatus, string accountName,bool isHeaderOnly);
        
        /// <summary>
        /// Builds the arguments for fetching full data for the chosen codes. It takes only the
        /// codes and the header-only flag, with no status or trader filter.
        /// </summary>
        protected abstract OrderDataServiceArgs CreateSelectedDataArgs(List<object> getTheseCodes, bool isHeaderOnly);

        public Order(Func<BrowseGetDataArgs, List<object>> getDataFunc, Func<List<BrowseMetadata>> metadataFunc, Func<BrowseGetDataArgs,List<object>> getSelDataFunc, IBrowseServiceBaseParams orderBrowseBaseAggregate)
            : base(getDataFunc,metadataFunc, getSelDataFunc, orderBrowseBaseAggregate, string.Empty)
        {
            GetTrader = () =>
            {
                // The trader is the last value in the header's Account range.
                return GetLastValueInRange<THeader>(x => x.Account);
            };
            GetHeaderOnly = () =>
            {
                var rangeStatusDTO = RangeGroupStatusCache.GetData();
                // Header-only mode applies when the sheet has neither a detail Code column nor a
                // detail ItemDescription column. For example, a sheet with only DocumentNo and
                // Account columns gives true.
                if (!rangeStatusDTO.PropertyExists<TDetail>(y => y.Code) 
                    && !RangeGroupStatusCache.GetData().PropertyExists<TDetail>(y => y.ItemDescription))
                    return true;

                return false;
            };

            // Throws ArgumentNullException when the aggregate's options service is null.
            OptionsConfigurationService = orderBrowseBaseAggregate.OptionsConfigurationService ?? throw new ArgumentNullException("OptionsConfigurationService");

            UseMultiSelectionDelegate = () =>
            {
                HeaderOnly = GetHeaderOnly();
                // Multi-selection is on in header-only mode, and also when group key 1 exists with
                // a size above 1. A size of 2 gives true, while a size of 1 or a missing key gives
                // false.
                if (HeaderOnly)
                    return true;
                else if (RangeGroupStatusCache.GetData().GroupSizes.ContainsKey(1) && RangeGroupStatusCache.GetData().GroupSizes[1] > 1)
                    return true;
                else
                    return false;
            };

            BeforeDisplay = x =>
            {
                // Read fresh each time the browse is about to display, and copied into the view
                // model by InitialiseViewModel.
                DontClearheaders = TransactionsExOptions.GetDontClearOption(OptionsConfigurationService);

                // When the DownloadIgnoreCompleteOrders option is true, only Live orders are
                // fetched; otherwise All orders are.
                OrderStatusFetchEnum = OptionsConfigurationService.GetBooleanValue("DownloadIgnoreCompleteOrders") ? OrderStatusFetchEnum.Live : OrderStatusFetchEnum.All;
                return true;
            };
            AfterViewModelInitialise = action =>
            {
                var traderCode = string.Empty;

                //if there's only one trader selected
                if (UseTraderToLimitSelection)
                {
                    // The trader filter applies only when the Account column exists and its range
                    // holds exactly one value. In that case the Account value at index 1 becomes
                    // the filter.
                    if (RangeGroupStatusCache.GetData().PropertyExists<THeader>(y => y.Account) && RangeGroupStatusCache.GetData().StatusList.Item<THeader>(y => y.Account).RangeSize == 1)
                    {
                        traderCode = SpreadsheetIOAPI.GetValue<string, THeader>(1, y => y.Account);
                    }
                }

                // traderCode is captured as it is now, while OrderStatusFetchEnum and HeaderOnly
                // are read whenever a factory runs. A later change to either of those therefore
                // affects the next fetch.
                ViewModel.CreateBrowseDataArgs = (justFields) => CreateDataArgs(justFields,OrderStatusFetchEnum,traderCode,HeaderOnly);
                ViewModel.CreateGetSelectedDataArgs = (getCodes, justfields) => CreateSelectedDataArgs(getCodes,HeaderOnly);

                // With trader code X01 the caption becomes "Sales Orders for X01"; without a
                // trader it stays plain.
                ViewModel.Caption = CaptionText + (string.IsNullOrWhiteSpace(traderCode) ? string.Empty : $" for {traderCode}");

                ViewModel.AlwaysGetSelectedData = true;
                return true;
            };
        }

        /// <summary>
        /// Browses limit the fetch to the single trader, but downloads do not.
        /// </summary>
        protected virtual bool UseTraderToLimitSelection { get => !IsDownload; }
        protected OrderStatusFetchEnum OrderStatusFetchEnum
        {
            get; set;
        }
        public Func<string> GetTrader { get; set; }
        public Func<bool> GetHeaderOnly { get; set; }
        protected virtual string CaptionText { get => "Sales Orders"; }

        protected override void InitialiseViewModel()
        {
            base.InitialiseViewModel();

            ViewModel.RemoveOnSelected = true;
            ViewModel.DontClearHeaders = DontClearheaders;
            ViewModel.AlwaysGetSelectedData = true;
        }

        /// <summary>
        /// Multi-selection is on by default for order browses.
        /// </summary>
        protected override bool DefaultMultiSelection { get => true; }

        protected override IDictionary<string, int> SetDefaultFields(IEnumerable<BrowseMetadata> allFields)
        {
            // Keys are field names and values are their default column order, 1 to 6. The base
            // method applies them to the full field list.
            var defaultItems = new Dictionary<string, int>
            {
                {"DocumentNo",1},
                {"DocumentDate",2},
                {"CustomerDocumentNo",3},
                {"CustomerName",4},
                {"DocumentStatus",5},
                {"TotalGrossValue",6},
            };

            return base.SetDefaultFieldsToList(allFields, defaultItems);
        }

        protected override void InternalCopyResultsAfterClear(IList selectedData, int startIndex)
        {
            // PutDTOToSheet moves writeRow on by reference, so each result starts where the
            // previous one ended.
            int writeRow = startIndex;
            foreach (var result in selectedData)
            {
                SpreadsheetIOAPI.PutDTOToSheet(result, ref writeRow);

                //if Header only then leave a blank for each real result
                if (HeaderOnly)
                    writeRow++;
            }
        }
        /// <summary>
        /// DocumentNo is always a required field.
        /// </summary>
        protected override List<string> MandatoryFields => new[] { "DocumentNo" }.ToList();
    }
}
