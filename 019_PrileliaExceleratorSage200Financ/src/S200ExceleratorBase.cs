/*
 * Sage 200 base for spreadsheet tools. It requires a print service and marks a licensing-capable
 * business API as being used by this tool. It supplies help pages for each action and guards
 * printing and clearing behind range validation. It builds result events from saved or validated
 * objects and publishes them.
 */
namespace Prilelia.Excelerator.Sage200.Finance
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using Prilelia.Excelerator.Core;
    using Prilelia.Excelerator.Sage200.Types.Interfaces;
    using Prilelia.DTO.Base;
    using Prilelia.DTO.Base.Core;
    using Prilelia.API.Types.Interfaces;
    using Prilelia.Excelerator.Types;
    using Prilelia.Excelerator.Types.Events;
    using Prilelia.Excelerator.Types.Interfaces;
    using Prilelia.Excelerator.Types.Ranges;

    public abstract class S200ExceleratorBase : ExceleratorBase
    {
        protected readonly IItemPrint ItemPrint;
   
        public S200ExceleratorBase(IS200ExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
            // The base constructor has already run, so the aggregate's ItemPrint is checked here
            // and stored for InternalPrintItems.
            if (serviceAggregate.ItemPrint == null)
                throw new ArgumentNullException("ItemPrint");
          
            this.ItemPrint = serviceAggregate.ItemPrint;
            // Only business APIs that also implement ILicencingAPI are flagged; any other API is
            // left as it is.
            if (this.BusinessAPI is ILicencingAPI)
            {
                ((ILicencingAPI)this.BusinessAPI).IsExcelerator = true;
            }
        }

        protected override string OptionsHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/introducing-excelerator";

        protected override string ClearAllHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/clear-excel-data";

        protected override string SaveHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/save-to-sage";

        protected override string ValidationHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/validate-sage-data";
       
        protected virtual string PopulateHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication";

        protected override string HelpFileName => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/introducing-excelerator";

        protected virtual string PrintHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication";
        
        protected virtual string AllocateHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/introducing-excelerator";

        protected virtual string CalculateValuesHelpPage => "https://help.vendor.example/articles/#!sage-200-excelerator-online-help-publication/introducing-excelerator";

        /// <summary>
        /// If range validation reports any problem, the method returns without printing.
        /// </summary>
        protected void InternalPrintItems()
        {
            if (this.ValidateRanges().Any())
            {
                return;
            }

            this.ItemPrint.PrintItems();
        }
        
        /// <summary>
        /// Returns an empty string, so no per-object saved message is produced here.
        /// </summary>
        protected override string SavedMessage(IMainBusinessObject result)
        {
            return "";
        }

        protected abstract ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved);
       
        /// <summary>
        /// The result must be an IEditableBusinessObject, or the cast throws. Its Children are
        /// passed on, with the help page chosen by isSaved.
        /// </summary>
        protected ResultsEvent CreateResultsListViewModelHelper<TDTO>(
            IMainBusinessObject result, 
            Func<TDTO, IList> createResultItem, 
            List<string> columnHeaders, 
            string transDesc,
            bool isSaved) where TDTO : MainBusinessDTO
        {
            return this.CreateResultsListViewModelHelper(
                ((IEditableBusinessObject)result).Children,
                createResultItem,
                columnHeaders,
                transDesc,
                isSaved,
                isSaved ? SaveHelpPage : ValidationHelpPage);
        }

        /// <summary>
        /// Each child is cast to TDTO, so a child of another type throws. A row is built only for
        /// children that are saved (when isSaved) or valid (otherwise).
        /// </summary>
        protected ResultsEvent CreateResultsListViewModelHelper<TDTO>(
            IList result,
            Func<TDTO, IList> createResultItem,
            List<string> columnHeaders,
            string transDesc,
            bool isSaved,
            string helpPage) where TDTO : MainBusinessDTO
        {
            var resultsBind = new ResultsEvent(columnHeaders, new List<object>(), helpPage);
            foreach (TDTO obj in result)
            {
                if (isSaved ? obj.IsSaved : obj.IsValid)
                {
                    resultsBind.ResultsList.Add(createResultItem(obj));
                }
            }

            string transAction = isSaved ? "saved" : "validated";
            // Header examples: no rows gives "No changes found so nothing saved."; 3 saved rows
            // with transDesc "invoice" give "3 invoices have been saved."
            if (resultsBind.ResultsList.Count == 0)
            {
                resultsBind.Header = "No changes found so nothing " + transAction + ".";
            }
            else
            {
                // With exactly one row, the first element of that row is put in the text, so
                // createResultItem must return a list with at least one element.
                resultsBind.Header = resultsBind.ResultsList.Count > 1
                                         ? resultsBind.ResultsList.Count + " " + transDesc + "s have been " +
                                           transAction + "."
                                         : string.Format(
                                             "Single {0} {1} {2}.",
                                             transDesc,
                                             ((IList)resultsBind.ResultsList[0])[0],
                                             transAction);
            }

            return resultsBind;
        }


        protected override void DisplaySuccessfulValidation(IMainBusinessObject validateResult)
        {
            // Validation results use isSaved false, so only valid children are listed, with the
            // validation help page.
            this.EventPublisher.Publish(this.CreateResultsListViewModelHelper(validateResult, false));
        }

        protected override void DisplaySaveResult(IMainBusinessObject result)
        {
            this.EventPublisher.Publish(this.CreateResultsListViewModelHelper(result, true));
        }
        
        /// <summary>
        /// Returns true only when ranges validate, the user confirms, and the sheet is cleared; it
        /// returns false in every other case.
        /// </summary>
        public virtual bool ClearAllRanges()
        {
            if (this.ValidateRanges().Any())
            {
                return false;
            }

            if (base.DisplayYesNoConfirmation("Please confirm that you want to clear the sheet?", this.ClearAllHelpPage))
            {
                ClearAllRangesNoConfirmation();
                return true;
            }

            return false;
        }

        /// <summary>
        /// Clears the sheet with no prompt and no range validation.
        /// </summary>
        protected void ClearAllRangesNoConfirmation()
        {
            this.SpreadsheetIOAPI.ClearAllRanges();
        }
    }
}
