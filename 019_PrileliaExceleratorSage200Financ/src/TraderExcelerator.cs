/*
 * Shared behaviour for customer and supplier master-data sheets. It can offer to clear the sheet
 * before work, marks row 1 as Valid after validation, and writes the account reference and update
 * status back to each saved row, found by SourceId. It also builds the save prompt from the
 * generate-accounts setting and the selected company, downloads records through Proxy, and formats
 * the results list with columns for account reference and name.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using Autofac;
    using Prilelia.DTO.Base;
    using Prilelia.DTO.Base.Core;
    using Prilelia.Excelerator.Sage200.Services;
    using Prilelia.Excelerator.Sage200.Types;
    using Prilelia.Excelerator.Sage200.Types.Interfaces;
    using Prilelia.Excelerator.Types.Events;
    using Prilelia.Excelerator.Types.Interfaces;
    using Prilelia.Sage200.Finance.Server.Types;
    using Prilelia.Sage200.Finance.Types;
    using Prilelia.Sage200.Server.Types;
    using Prilelia.Sage200.Types.Browse;
    using Microsoft.VisualBasic.CompilerServices;
    /// <summary>
    /// Trader Excelerator Base.
    /// </summary>
    /// <typeparam name="T">TraderDTO.</typeparam>
    /// <typeparam name="TBaseDTO">TraderBaseDTO</typeparam>
    /// <typeparam name="TBrowseDTO">TBrowseDTO</typeparam>
    public abstract class TraderExcelerator<T, TBaseDTO, TBrowseDTO> : MasterExceleratorBase<TBaseDTO, T, TBrowseDTO, ITraderAPI<T>>
        where T : TraderDTO
        where TBaseDTO : TraderBaseDTO
        where TBrowseDTO : TraderForBrowseDTO
    {
        /// <summary>
        /// Chooses the results heading: Customers gives "Customer", and any other value gives
        /// "Supplier".
        /// </summary>
        protected abstract ModuleTypeEnum CurrentModule { get; }

        /// <summary>
        /// Gets or sets the custom fields loader.
        /// </summary>
        /// <value>
        /// The custom fields loader.
        /// </value>
        public ICustomFieldsLoader CustomFieldsLoader { get; set; }
        /// <summary>
        /// Initializes a new instance of the <see cref="TraderExcelerator{T, TBaseDTO, TBrowseDTO}"/> class.
        /// </summary>
        public TraderExcelerator(IS200MasterExceleratorServiceAggregate serviceAggregate)
            : base(serviceAggregate)
        {

        }


        /// <summary>
        /// Clears the ranges message.
        /// </summary>
        /// <returns><code>true</code> if operation okay, otherwise <code>false</code>.</returns>
        protected bool ClearRangesMessage()
        {
            // The Yes option clears the ranges, not No; the wording and the branch below must be
            // changed together.
            var message = $"Do you want to clear sheet?{Environment.NewLine}Yes - to clear{Environment.NewLine}No - to populate in empty account reference range";
            // No is the default option, so accepting the default keeps the sheet contents.
            var dispConfirmEvent = new DisplayConfirmationEvent(message, "Confirm...", ConfirmationIcons.Warning, ConfirmationOptions.Yes | ConfirmationOptions.No | ConfirmationOptions.Cancel, ConfirmationOptions.No);

            EventPublisher.Publish(dispConfirmEvent);

            var result = dispConfirmEvent.OptionResult;
            // Cancel stops the caller; No keeps the sheet and returns true without clearing.
            if (result == ConfirmationOptions.Cancel)
            {
                return false;
            }

            if (result == ConfirmationOptions.Yes)
            {
                ClearAllRanges();
            }

            return true;
        }

        protected override void DisplaySuccessfulValidation(IMainBusinessObject validateResult)
        {
            base.DisplaySuccessfulValidation(validateResult);
            // The Valid status is written only to row 1 of the update status column.
            this.SpreadsheetIOAPI.PutValue<T>(1, x => x.UpdateStatus, UpdateStatusEnum.Valid.ToString());
        }

        /// <summary>
        /// Write trader code back
        /// </summary>
        /// <param name="batchDTO"></param>
        protected override void UpdateSheetAfterSave(IMainBusinessObject batchDTO)
        {
            try
            {
                // If Children is not a List<T>, the cast gives null and no rows are written.
                var companyDTOs = ((IEditableBusinessObject) batchDTO).Children as List<T>;
                if (companyDTOs != null)
                foreach (var dto in companyDTOs)
                {
                    // SourceId is converted to the sheet row number. A value that cannot convert
                    // throws, and that stops the writes for the remaining rows.
                    this.SpreadsheetIOAPI.PutValue<T>(Conversions.ToInteger(dto.SourceId), x => x.AccountReference, dto.AccountReference);
                        this.SpreadsheetIOAPI.PutValue<T>(Conversions.ToInteger(dto.SourceId), x => x.UpdateStatus, dto.UpdateStatus.ToString());
                }
            }
            catch (Exception ex)
            {
                // Failures while writing back go to HandleAppException rather than propagating to
                // the caller.
                this.HandleAppException(ex);
            }
        }

        protected override string SaveConfirmationMessage
        {
            get
            {
                var displayMsg = string.Empty;

                // With account generation on and company "X" selected, the prompt reads: the
                // warning, a new line, then "Do you want to continue saving (Company:X)?".
                displayMsg = this.Proxy.GetGenerateAccountsSetting() ? @"Warning - New accounts will be generated where a name is entered but no account codes" : @"Save accounts entered on the sheet?";
                displayMsg +=  System.Environment.NewLine + @"Do you want to continue saving";

                var selectedCompanyName = this.CompanyNameProvider.GetSelectedCompany();
                if (!string.IsNullOrWhiteSpace(selectedCompanyName))
                {
                    displayMsg += " (Company:" + selectedCompanyName + ")";
                }
                displayMsg += "?";

                return displayMsg;
            }
        }

        /// <summary>
        /// Ignores codeList and always returns a new empty list.
        /// </summary>
        protected override List<T> GetDownloadData(List<Dictionary<string, object>> codeList)
        {
            return new List<T>();
        }

        protected override List<T> GetDownloadDataForCodes(MasterDataServiceArgs masterDataServiceArgs)
        {
            // Passes the arguments to Proxy.Downloads and copies the result into a list.
            return this.Proxy.Downloads(masterDataServiceArgs).ToList();
        }

        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            return CreateResultsListViewModelHelper<T>(result, dto =>
                                                    {
                                                        // Ignored records show "Ignored(not saved)" in place
                                                        // of their account reference. The name column is
                                                        // always filled.
                                                        var value = ((CompanyBusinessDTO)(object)dto).IsIgnored ? "Ignored(not saved)" : ((TraderDTO) (object)dto).AccountReference;

                                                        return new List<string>() { value, ((TraderDTO)(object)dto).Name } as IList;
                                                    }, new List<string>() { @"Account Reference", @"Name" }, this.CurrentModule == ModuleTypeEnum.Customers ? @"Customer" : @"Supplier", isSaved);
        }
    }
}
