/*
 * Drives the customer delivery address spreadsheet. It fetches each customer's delivery addresses
 * through the API and writes the returned DTOs to the sheet. Download reads account references
 * from the sheet and replaces the sheet's contents. The browse paths instead append customers at a
 * given row, skipping any that are already loaded. Print and the save result list build on the
 * shared transactions base, which supplies the sheet I/O, event publisher, validation and progress
 * handling these methods call.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;
using Prilelia.Excelerator.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.Types.Browse;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Excelerator.UI.BrowseCore;
using Prilelia.Excelerator.UI.Printing;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Excelerator.Sage200.Types;
using Prilelia.Excelerator.Sage200.Finance.Printing;
using Prilelia.Sage200.Types;
using Prilelia.Excelerator.Types.Browse;

namespace Prilelia.Excelerator.Sage200.CustomerDeliveryAddress
{
    public class Excelerator : S200TransactionsExceleratorBase
    {
        #region Fields
        /// <summary>
        /// Taken from the base's BusinessAPI with an as-cast, so it is null when that API does not
        /// implement ICustomerDeliveryAddressAPI.
        /// </summary>
        private readonly ICustomerDeliveryAddressAPI _customerDeliveryAddressAPI;
        private readonly ISLBrowseServiceParams _slBrowseServiceParams;
        /// <summary>
        /// Download sets this to true once the ranges pass validation.
        /// </summary>
        protected bool IsFromDownload = false;
        #endregion Fields

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate,
                           ISLBrowseServiceParams slBrowseServices)
            : base(serviceAggregate)
        {
            _slBrowseServiceParams = slBrowseServices ?? throw new ArgumentNullException(nameof(slBrowseServices));
            _customerDeliveryAddressAPI = BusinessAPI as ICustomerDeliveryAddressAPI;
        }
        #region Private Methods

        /// <summary>
        /// Appends only the selected customers not yet on the sheet, starting at row index. For
        /// example, if the sheet holds A1 and A2 and the selection's first columns are A2 and B1,
        /// only B1 is fetched.
        /// </summary>
        private void DownloadCustomersFromBrowse(IList selectedData, ExcelMetaDataField currentRange, int index)
        {

            var alreadyDownloadedCustomers = new List<string>();

            // If loading or casting the sheet fails, the error is swallowed and the known list
            // stays empty, so every selected customer is downloaded.
            try
            {
                var sheetData = (CustomerDeliveryAddressBaseDTO)ExceleratorServicesBase.LoadSheet();
                foreach (CustomerDeliveryAddressDTO cust in sheetData.CustomerDeliveryAddressList)
                {
                    alreadyDownloadedCustomers.Add(cust.AccountReference);
                }
            }
            catch { }

            var results = new List<string>();
            foreach (var data in selectedData)
            {
                // Each selected row is treated as a sequence whose first element is the account
                // reference.
                if (!alreadyDownloadedCustomers.Contains(((IEnumerable<object>)data).ToArray()[0].ToString()))
                {
                    results.Add(((IEnumerable<object>)data).ToArray()[0].ToString());
                }
            }

            if (results.Count > 0)
            {
                DownloadBrowseData(results, index, "");
            }

        }

        /// <summary>
        /// Handles a browse selection. Rows are deduplicated on CustomerAccountNumber, and GroupBy
        /// keeps the order in which keys first appear, so the selection A, B, A gives [A, B]. The
        /// customers are then written at the current browse range offset.
        /// </summary>
        protected virtual void DownloadResults(object sender, BrowseResultArgs args)
        {

            var results = ((List<Dictionary<string, object>>)args.SelectedItems)
                           .GroupBy(x => x["CustomerAccountNumber"].ToString())
                           .Select(x => x.First()).Select(i => i["CustomerAccountNumber"].ToString()).ToList();

            if (results.Count > 0)
            {
                DownloadBrowseData(results, OffsetInBrowseRange, "");
            }
        }

        /// <summary>
        /// Makes one API call per account reference, in list order. Only the source "download"
        /// clears all ranges before writing; any other value appends. lineIndex is passed by
        /// reference to the writer, but the new value stays in this method. An empty list does
        /// nothing.
        /// </summary>
        protected void DownloadBrowseData(List<string> SelCustomers, int lineIndex, string source)
        {
            if (SelCustomers.Count > 0)
            {
                var allResults = new List<CustomerDeliveryAddressDTO>();

                foreach (var result in SelCustomers)
                {
                    allResults.Add(_customerDeliveryAddressAPI.GetCustomerDeliveryAddressDetails(result));
                }

                if (source == "download")
                {
                    ClearAllRanges();
                }

                SpreadsheetIOAPI.PutDTOListToSheet(allResults, ref lineIndex);
            }
        }
        #endregion Private Methods

        public void Download()
        {
            // This check sits outside the try block, so when it fails the error event is published
            // and HideProgress is not called.
            if (!_customerDeliveryAddressAPI.CanEnquire())
            {
                var businessErrorEvent = new BusinessErrorEvent("You cannot download customer delivery address(s) because this feature is disabled in Sage. Please contact Sage Administrator. ", "");
                EventPublisher.Publish(businessErrorEvent);
                return;
            }

            try
            {
                var rangeErrors = ValidateRanges();

                // When validation reports any range error, nothing is read or downloaded.
                if (!rangeErrors.Any())
                {
                    IsFromDownload = true;

                    //Take records from the sheet and validate
                    var selectedCustomerCodes = new List<string>();
                    var rowCount = SpreadsheetIOAPI.GetRowCount<CustomerDeliveryAddressDTO>(t => t.AccountReference);
                    // Sheet rows are read from 1 to rowCount inclusive; null and whitespace-only
                    // references are skipped, so a sheet of blanks ends in the exception below.
                    for (var i = 1; i <= rowCount; i++)
                    {
                        var customerCode = SpreadsheetIOAPI.GetValue<CustomerDeliveryAddressDTO>(i, t => t.AccountReference);
                        if (customerCode != null && !string.IsNullOrWhiteSpace(customerCode.ToString()))
                        {
                            selectedCustomerCodes.Add(customerCode.ToString());
                        }
                    }

                    if (selectedCustomerCodes.Count > 0)
                    {
                        // Starting at row 1 with source "download" clears the sheet and rewrites
                        // it with fresh data for every listed customer.
                        DownloadBrowseData(selectedCustomerCodes, 1, "download");
                    }
                    else
                    {
                        // This exception is caught just below and reported through
                        // HandleAppException, like any failure while fetching or writing.
                        throw new Exception("No customer found. Please provide customer code for Download.");
                    }
                }
            }
            catch (Exception ex)
            {
                // Both API failures and the empty-sheet case end up here, and the finally block
                // hides progress in either case.
                HandleAppException(ex);
            }
            finally
            {
                HideProgress();
            }
        }

        #region Protected Methods

        protected override string DemoMessage
        {
            get => "Demo licences are limited to a maximum of 10 lines. Please obtain a full licence to remove restrictions." + Environment.NewLine + "Thank you for using Excelerator Technology." + Environment.NewLine + "Prilelia Limited : +44 (0)20 7946 0123";
        }

        protected override string HelpFileName
        {
            get => "";
        }

        protected override string ProgramName
        {
            get => "Sage200 Customer Delivery Address Excelerator";
        }

        /// <summary>
        /// The message is the same whatever DTO was saved.
        /// </summary>
        protected override string SavedMessage(IMainBusinessObject dto)
        {
            return "Save successful";
        }


        /// <summary>
        /// Intentionally empty: after a save the sheet is left exactly as it was.
        /// </summary>
        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
        }
        #endregion Protected Methods



        public void Print()
        {
            // The cast needs the sales ledger browse parameters to also implement
            // INewBrowseParams; if they do not, it throws InvalidCastException.
            var browseSpecBase = new BrowseExceleratorBaseParams(((INewBrowseParams)_slBrowseServiceParams).BrowseSettingsService,
                                                            SpreadsheetIOAPI,
                                                            RangeGroupStatusCache,
                                                            EventPublisher);


            var browseServices = _slBrowseServiceParams.SLBrowseServices;

            var printItemSelection = new PrintItemSelection(browseServices.CustomersByFieldsAsObjects,
                                                        browseServices.GetCustomerMetadata,
                                                        browseSpecBase, "CustomerPrint", null,
                                                        "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/printing");

            // The printing itself runs through the base class's item print flow.
            InternalPrintItems();
        }

        /// <summary>
        /// Builds the save result list with one row per delivery address DTO, labelled "Customer".
        /// The row's only cell is the account reference, or "Ignored(not saved)" when the DTO was
        /// skipped, under a three-column header whose last two captions are blank.
        /// </summary>
        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {

            var batchDTO = result;

            string Display(CustomerDeliveryAddressDTO dto)
            {
                var accountReference = dto.IsIgnored ? "Ignored(not saved)" : dto.AccountReference;
                return accountReference;
            }
// Wraps the display text in a one-element list, which matches the per-row shape the generic base
// helper expects.
IList x(CustomerDeliveryAddressDTO dto) => new List<string> { Display(dto) };        

            return base.CreateResultsListViewModelHelper<CustomerDeliveryAddressDTO>(batchDTO, x,
                                                  new List<string>
                                                  {
                                                     "Account Reference","",""                                                     
                                                  }, "Customer", isSaved);
        }

    }
}
