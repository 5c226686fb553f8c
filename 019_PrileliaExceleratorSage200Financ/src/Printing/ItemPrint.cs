/*
 * Runs one print request. It picks a layout, collects item keys from the sheet (the active-cell
 * selection first, otherwise every value on the sheet), and asks the user to confirm: a browse for
 * several keys, a confirmation event for one. It then prints with the chosen layout and reports
 * the outcome through EventPublisher. Subclasses supply the abstract hooks. The public PrintItems
 * method is the only entry point and simply calls InternalPrintItems.
 */
using System;
using System.Collections.Generic;
using Autofac.Events;
using Prilelia.Excelerator.Sage200.Types.Interfaces;
using Prilelia.Excelerator.Types.Events;

namespace Prilelia.Excelerator.Sage200.Finance.Printing
{
    /// <summary>
    /// Base class at for printing lists and documents
    /// </summary>
    public abstract class ItemPrint : IItemPrint
    {
        protected readonly IEventPublisher EventPublisher;

        protected ItemPrint(IEventPublisher eventPublisher)
        {
            EventPublisher = eventPublisher;
        }


        protected abstract (bool displayBrowse, string selectedLayout) LayoutBrowse();

        protected virtual string NoDataMessage => @"Please download data(s) to print.";

        protected abstract List<string> GetItemsSelectedOnSheet();

        protected abstract List<string> GetAllValuesOnSheet();

        protected abstract (bool browseItems, List<string> selectedItems) BrowseSelection(List<string> sheetValues, bool isSelectedOnSheet);

        protected abstract bool PrintItems(List<string> selectedItems, string useLayoutName);

        protected abstract string DefaultLayout { get; }

        protected virtual string HelpPage => @"https://help.example/articles/#!sage-200-excelerator-online-help-publication/printing";

        /// <summary>
        /// If LayoutBrowse returns false for displayBrowse, the whole body is skipped, so nothing
        /// prints and no message is shown.
        /// </summary>
        protected virtual void InternalPrintItems()
        {
            (bool displayBrowse, string selectedLayout) = LayoutBrowse();

            var selectedOnSheet = false;
            var printItems = new List<string>();
            if (displayBrowse)
            {
                List<string> sheetValues = GetItemsSelectedOnSheet();
                // An empty or null selection falls back to all sheet values, and selectedOnSheet
                // stays false. Only a non-empty active-cell selection sets it to true, which
                // changes the captions and wording shown to the user.
                if (sheetValues == null || sheetValues.Count == 0)
                {
                    sheetValues = GetAllValuesOnSheet();
                }
                else
                {
                    selectedOnSheet = true;
                }

                // Two or more keys go to the browse. If the user does not return rows, the method
                // returns without any alert.
                if (sheetValues != null && sheetValues.Count > 1)
                {
                    var printRows = BrowseSelection(sheetValues, selectedOnSheet);
                    if (!printRows.browseItems)
                    {
                        return;
                    }
                    printItems = printRows.selectedItems;
                }
                else if (sheetValues != null && sheetValues.Count == 1)
                {
                    string message;
                    if (selectedOnSheet)
                    {
                        message = "You have selected items " + sheetValues[0] + " to print. Continue?";
                    }
                    else
                    {
                        message = "Are you sure you want to print " + sheetValues[0] + "?";
                    }

                    message = message + Environment.NewLine + "Please save any changes before printing. ";

                    var printConfirm = new DisplayConfirmationEvent(string.Empty, message, HelpPage);
                    EventPublisher.Publish(printConfirm);
                    if (!printConfirm.Result)
                    {
                        return;
                    }

                    // A single confirmed key passes through ConvertSingleItemKeys, so subclasses
                    // can reshape it before printing.
                    printItems = ConvertSingleItemKeys(sheetValues);
                }

                // When the sheet gave no keys, printItems is still the empty list it started as,
                // so the NoDataMessage alert is shown instead.
                if (printItems.Count > 0)
                {
                    // A blank or whitespace layout falls back to DefaultLayout. For non-reports a
                    // "#" prefix is added, so a DefaultLayout of "Invoice" becomes "#Invoice".
                    string useLayoutName = string.IsNullOrWhiteSpace(selectedLayout) ? DefaultLayout : selectedLayout;
                    if (!IsReport)
                    {
                        useLayoutName = "#" + (useLayoutName ?? DefaultLayout);
                    }

                    try
                    {
                        // The "Report Generated." alert appears only when PrintItems returns true.
                        // A false result gives no message.
                        if (PrintItems(printItems, useLayoutName))
                        {
                            EventPublisher.Publish(new AlertEvent("Report Generated.", HelpPage));
                            
                        }
                    }
                    // App exceptions are generally handled inside the underlying API classes - with a Suppress attribute - and similarly for Reports
                    // but double-check and handle them here if they aren't suppressed
                    catch (Exception appException)
                    {
                        // Any exception from printing is published as an AppExceptionEvent and is
                        // not rethrown.
                        EventPublisher.Publish(new AppExceptionEvent(appException));
                    }
                }
                else
                {
                    EventPublisher.Publish(new AlertEvent(NoDataMessage, HelpPage));
                }
            }
        }

        /// <summary>
        /// By default the keys are returned unchanged.
        /// </summary>
        protected virtual List<string> ConvertSingleItemKeys(List<string> sheetValues)
        {
            return sheetValues;
        }


        /// <summary>
        /// Left false, layout names get the "#" prefix before printing.
        /// </summary>
        protected virtual bool IsReport => false;

        public void PrintItems()
        {
            this.InternalPrintItems();
        }

    }
}
