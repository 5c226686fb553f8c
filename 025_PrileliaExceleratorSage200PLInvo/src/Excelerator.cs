/*
 * Purchase invoice flavour of the generic ledger tool. It supplies help targets, a program name
 * and the invoice type text to the base class. It also guards invoice download behind an enquiry
 * permission check. Saved or validated results are turned into four-column rows, and the reference
 * of a posted batch is derived from how many invoices it holds.
 */
using Prilelia.DTO.Base.Core;
using Prilelia.Excelerator.Sage200.Finance;
using Prilelia.Excelerator.Sage200.UI.Trader;
using Prilelia.Excelerator.Types.Events;
using Prilelia.Sage200.Finance.Server.Types;
using Prilelia.Sage200.Finance.Types;
using System.Collections.Generic;

namespace Prilelia.Excelerator.Sage200.PLInvoice
{
    public class Excelerator : LedgerExcelerator<PLInvoiceDTO, PLInvoiceDetailDTO, PLInvoiceBaseDTO>
    {
        /// <summary>
        /// Obtained with an "as" cast, so it is null when the aggregate's BusinessAPI does not
        /// implement IPLInvoiceAPI.
        /// </summary>
        private readonly IPLInvoiceAPI _pLInvoiceAPI;

        public Excelerator(IS200ExceleratorBaseServiceAggregate serviceAggregate, TransactionEnquiryBrowse transactionEnquiryBrowse)
            : base(serviceAggregate, transactionEnquiryBrowse)
        {
            _pLInvoiceAPI = serviceAggregate.BusinessAPI as IPLInvoiceAPI;
        }

        #region Help pages

        /// <summary>
        /// Each help property returns a fixed page address for one of the base class's help
        /// actions.
        /// </summary>
        protected override string HelpFileName
        {
            get
            {
                return "https://help.product.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoices";
            }
        }

        protected override string OptionsHelpPage
        {
            get
            {
                return "https://help.product.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoices-options";
            }
        }

        protected override string CalculateValuesHelpPage
        {
            get
            {
                return "https://help.product.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoices-calculate-values";
            }
        }

        protected override string SaveHelpPage
        {
            get
            {
                return "https://help.product.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoices-saving-in-batches";
            }
        }

        protected override string ClearAllHelpPage
        {
            get
            {
                return "https://help.product.example/articles/#!sage-200-excelerator-online-help-publication/purchase-invoices-clear-all";
            }
        }

        #endregion

        protected override string ProgramName
        {
            get
            {
                return "Sage200 PLInvoice Excelerator";
            }
        }

        /// <summary>
        /// The cast throws InvalidCastException for any other IMainBusinessObject type.
        /// </summary>
        protected override string GetReference(IMainBusinessObject dto)
        {
            var transaction = (PLInvoiceBaseDTO)dto;
            // A batch holding exactly one invoice reports that invoice's Reference. Both an empty
            // list and, for example, three invoices fall through to "MultipleInvoices".
            if (transaction.PLInvoiceList.Count == 1)
            {
                return transaction.PLInvoiceList[0].Reference;
            }
            return "MultipleInvoices";
        }

        protected override bool AllowToSaveFileAfterPost
        {
            get
            {
                return true;
            }
        }

        protected override string InvoiceTypeDesc
        {
            get
            {
                return "Purchase";
            }
        }

        public void DownloadPurchaseInvoice()
        {
            // When enquiry is disabled, the user gets a business error event instead, and
            // DownloadInvoice is never reached.
            if (_pLInvoiceAPI.CanEnquire() == false)
            {
                const string MESSAGE = "You cannot download PL Invoice(s) because this feature is disabled in Sage. Please contact Sage Administrator. ";
                var businessErrorEvent = new BusinessErrorEvent(MESSAGE, "");
                EventPublisher.Publish(businessErrorEvent);
                return;
            }

            DownloadInvoice();
        }


        /// <summary>
        /// Delegates straight to the base class's print routine. The item printer and selection it
        /// may rely on are registered in the DI module.
        /// </summary>
        public void PrintReport()
        {
            InternalPrintItems();
        }

        /// <summary>
        /// One row a saved or validated invoice: its URN (given when it posts), account, reference
        /// and document type.
        /// </summary>
        protected override ResultsEvent CreateResultsListViewModelHelper(IMainBusinessObject result, bool isSaved)
        {
            // URN is null until the invoice posts, so "<Generate>" is shown in its place. The four
            // values line up by position with the four column headers.
            return CreateResultsListViewModelHelper<PLInvoiceDTO>(result,
                dto => new List<string> { dto.URN == null ? "<Generate>" : dto.URN.ToString(), dto.AccountReference, dto.Reference, dto.DocumentType },
                new List<string> { "URN", "Account", "Reference", "Type" }, "PL Invoice", isSaved);
        }
    }
}
