/*
 * Runs the stock master-data workflow for a spreadsheet on top of a shared master base class. It
 * supplies help pages and a program name, asks for confirmation before save and validation when
 * the sheet holds a warehouse location range, downloads only when the proxy allows enquiries, and
 * builds the results list shown after an operation. Range state is read from RangeGroupStatusCache
 * on each call, so each decision reflects the sheet at that moment. Deletion checks the ranges
 * first and loads the sheet only if no range errors come back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autofac;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Sage200.Browses;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Services;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.Interfaces;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.Stock;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Types.Browse;
using Autofac.Features.Metadata;

#pragma warning disable 1591
namespace Prilelia.Excelerator.Sage200.Stock
{
    public class Excelerator : MasterExceleratorBase<StockBaseDto, StockDto, StockBrowseDTO, IStockAPI>
    {
        /// <summary>
        /// Set only by CheckRangesPresent, from the same range checks that the confirmation and
        /// download paths repeat themselves.
        /// </summary>
        private bool _warehouseRangePresent;
        private bool _binRangePresent;

        public Excelerator(IS200MasterExceleratorServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
        }

        protected override string DeletionHelpPage => @"https://help.example/articles/#!sage-200-excelerator-online-help-publication/stock-delete";

        protected override string HelpFileName => "Sage200Stock.html";

        protected override string OptionsHelpPage => @"https://help.example/articles/#!sage-200-excelerator-online-help-publication/stock-options";

        protected override string PopulateHelpPage => @"https://help.example/articles/#!sage-200-excelerator-online-help-publication/stock-populate";

        protected override string ProgramName => "Sage200 Stock Excelerator";

        protected override bool DisplaySaveConfirmation() => DisplayConfirmation(false);
        /// <summary>
        /// Shared by save and validation. With a warehouse range present, both modes ask a Yes/No
        /// question and stop if the answer is No. Without one, save falls back to the base
        /// confirmation and validation goes ahead with true. For example, validating a sheet with
        /// no location range returns true and shows no prompt.
        /// </summary>
        private bool DisplayConfirmation(bool isValidation)
        {
            var rangeData = RangeGroupStatusCache.GetData();

            if (rangeData.PropertyExists<LocationStockDto>(x => x.Warehouse))
            {
                var companyNameHelpMessage = CompanyNameProvider.GetSelectedCompany();
                var operationName = isValidation ? "validate" : "save";
                var displayMessage =
                    $"Location range exists on the sheet. Do you want to {operationName} with locations?";
                // The company name is appended only when it is not blank, so the message never
                // ends in an empty "(Company:)".
                if (!string.IsNullOrWhiteSpace(companyNameHelpMessage))
                    displayMessage += $" (Company:{companyNameHelpMessage})";
                
                var confirmationEvent = new DisplayConfirmationEvent(displayMessage,
                    "Confirmation...",
                    messageIcon: ConfirmationIcons.Warning,
                    messageBoxButtons: ConfirmationOptions.No | ConfirmationOptions.Yes,
                    expectedResult: ConfirmationOptions.Yes);

                RaiseConfirmationEvent(confirmationEvent);
                // The event's Result, set by whoever handles the raised event, decides whether the
                // operation continues.
                if (!confirmationEvent.Result)
                    return false;
            }
            else if(isValidation is false)
            {
                return base.DisplaySaveConfirmation();
            }
            return true;
        }

        public override List<ErrorMessageDTO> ValidateBatch()
        {
            // Returns null rather than an empty list when the user declines, so a cancelled
            // validation can be told apart from one that found no errors.
            if (!(DisplayConfirmation(isValidation: true)))
                return null;
            return base.ValidateBatch();
        }

        public void DownloadStockItem()
        {
            // Only a true answer from the proxy leads to a download. Any other answer publishes a
            // business error and downloads nothing.
            if (Proxy.CanEnquire() == true)
                base.Download();
            else
            {
                var ev = new BusinessErrorEvent("You cannot download stock(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(ev);
            }
        }

        public void CheckRangesPresent()
        {
            var rangeData = RangeGroupStatusCache.GetData();

            _warehouseRangePresent = rangeData.PropertyExists<LocationStockDto>(x => x.Warehouse);

            _binRangePresent = RangeGroupStatusCache.GetData().PropertyExists<BinDTO>(x => x.Bin);
        }

        public List<object> GetStockForCodes(MasterDataServiceArgs dataArgs)
        {
            var rangeData = RangeGroupStatusCache.GetData();

            var warehouseRangePresent = rangeData.PropertyExists<LocationStockDto>(x => x.Warehouse);

            RangeGroupStatusCache.GetData().PropertyExists<BinDTO>(x => x.Bin);
            // The "Locations" group is requested only when the sheet has a warehouse range.
            // Otherwise Groups stays null, so no extra groups are asked for.
            dataArgs.DownloadOptions = new StockDownloadOptions()
            {
                Groups = warehouseRangePresent
                    ? new List<string>
                    {
                        "Locations"
                    }
                    : null,

            };
            // Results are cast to object so that callers working with untyped row lists can
            // consume them.
            return Proxy.Downloads(dataArgs).Cast<object>().ToList();
        }

        public void DeleteStocks()
        {
            var errors = ValidateRanges();
            if (errors.Any())
                return;

            // The loaded sheet must be a StockBaseDto, or the cast throws an InvalidCastException
            // before anything is deleted.
            Delete((StockBaseDto)ExceleratorServicesBase.LoadSheet());
        }
        /// <summary>
        /// The code-list path always yields no records, so stock download data comes only from
        /// GetDownloadDataForCodes.
        /// </summary>
        protected override List<StockDto> GetDownloadData(List<Dictionary<string, object>> codeList) => new List<StockDto>();

        protected override List<StockDto> GetDownloadDataForCodes(MasterDataServiceArgs masterDataServiceArgs) => Proxy.Downloads(masterDataServiceArgs).ToList();

        /// <summary>
        /// Nothing is written back to the sheet after a save.
        /// </summary>
        protected override void UpdateSheetAfterSave(Prilelia.DTO.Base.Core.IMainBusinessObject batchDTO)
        {
            //no implementation
        }

        public void Print()
        {
            InternalPrintItems();
        }

        protected override ResultsEvent CreateResultsListViewModelHelper(Prilelia.DTO.Base.Core.IMainBusinessObject result, bool isSaved)
        {
            System.Func<Prilelia.Sage200.Finance.Server.Types.StockDto, System.Collections.IList> funcRow = (dto) =>
            {
                // Ignored rows show a marker in place of their reference, so the list makes clear
                // they were not saved.
                var reference = dto.IsIgnored ? "Ignored(not saved)" : dto.Reference;
                return new List<string>
                {
                    dto.Code,
                    reference,
                    dto.Description
                };
            };

            // The header order Code, Reference, Description must match the column order funcRow
            // returns, or values appear under the wrong headings.
            return CreateResultsListViewModelHelper<StockDto>(result, funcRow, new List<string> { "Code", "Reference", "Description" }, "Product", isSaved);
        }
    }
}
#pragma warning restore 1591
