/*
 * Wraps a ledger-allocation business API for the sheet tooling, so that derived classes only
 * supply trader-specific details. The constructor takes the API from the service aggregate and
 * routes its progress events to the base progress display. The class also supplies the
 * demo-licence text, a clear-sheet prompt that answers itself in non-interactive mode, and a
 * helper that turns a property expression into an error message.
 */
using System;
using System.Collections.Generic;
using System.Linq.Expressions;
using System.Windows.Forms;
using Prilelia.API.Types.Interfaces;
using Prilelia.API.Types.MetaData;
using Prilelia.DTO.Base;
using Prilelia.Excelerator.Types.MetaData;
using Prilelia.Sage200.Finance.Types;
using Prilelia.Sage200.Finance.Types.Browse;
using Prilelia.Wpf;

namespace Prilelia.Excelerator.Sage200.Finance
{
    public abstract class LedgerAllocationExcelerator : S200TransactionsExceleratorBase
    {
        public const string DownloadOnAccountSelection = "DownloadOnAccountSelection";
        public const string BankChargesArraySize = "BankChargesArraySize";
        /// <summary>
        /// Typed view of the aggregate's business API, kept so the progress subscription and later
        /// calls share one instance.
        /// </summary>
        readonly ILedgerAllocationAPI _proxy;

        protected abstract string TraderNameToUseInSavedMessage { get; }

        #region Construction

        public LedgerAllocationExcelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate) : base(serviceAggregate)
        {
            // This cast throws if the aggregate's BusinessAPI does not implement
            // ILedgerAllocationAPI, so derived classes must be built with a matching aggregate.
            var proxy = (ILedgerAllocationAPI)serviceAggregate.BusinessAPI;
            _proxy = proxy;
            _proxy.Progress += OnProgress;

            // The licensing flag is set only when the same proxy also implements ILicencingAPI;
            // other proxies are left untouched.
            if (proxy is ILicencingAPI)
            {
                ((ILicencingAPI)proxy).IsExcelerator = true;
            }
        }
        #endregion

        #region Message Handling
        protected override string DemoMessage
        {
            get
            {
                return

                    "Demo licences are limited to a maximum of 5 lines. Please obtain a full licence to remove restrictions." + Environment.NewLine +
                    "Thank you for using Excelerator Technology." + Environment.NewLine +
                    "Prilelia Limited : +44 (0)20 7946 0000";
            }
        }

        #endregion

        #region legacy Button handling

        //End of Button Handling section
        private bool ClearRangeMessage()
        {
            // With no user present, the answer is taken as yes, so clearing goes ahead without a
            // dialog.
            if (NonInteractiveMode)
            {
                return true;
            }

            var returnedMessage = CustomMessage.ShowMessage("Do you want to clear the sheet?",
                            "Confirm...",
                            MessageBoxIcon.Question,
                            MessageBoxButtons.YesNo,
                            MessageBoxDefaultButton.Button1);

            // Answering No or closing the dialog returns false.
            return returnedMessage == DialogResult.Yes;
        }

        #endregion

        #region Transaction Methods

        protected void CopyBrowseResultsToSheet()
        {

        }

        #endregion

        #region Error Checking
        private ErrorMessageDTO CreateError<T>(Expression<Func<T, object>> expression, string description)
        {
            // The error is keyed by the property path that ExUtils builds from the lambda, so it
            // can be matched to that field.
            return new ErrorMessageDTO(ExUtils.GetFullPropertyName(expression), description);
        }

        /// <summary>
        /// Determins whether or not to show the confirmation window.  this is based on 
        /// wether or not there is an error on the sheet.
        /// </summary>
        private bool ShowConfirmationWindow()
        {
            // Any entry in the cached status list counts as an error and suppresses the window.
            return RangeGroupStatusCache.GetData().StatusList.Count == 0;
        }

        #endregion

        public IBrowseServicesServer BrowseServicesServer { get; set; }
        /// <summary>
        /// Hook for handling progress
        /// </summary>
        void OnProgress(object sender, ProgressEventArgs args)
        {
            // Only the description text reaches the base display; other event data is dropped.
            base.ShowProgress(args.Description);
        }
    }
}
