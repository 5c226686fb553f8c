/*
 * Carries one print request: the invoice and credit-note layouts to use, whether it is a reprint,
 * and the fetched invoices to print.
 */
using System;
using System.Collections.Generic;

namespace Prilelia.Sage200.Finance.Server.Types.Invoicing
{
    [Serializable]
    public class PrintDocumentsDTO
    {
        private List<InvoiceFetchDTO> _Documents;
        private string _InvoiceLayout;
        private string _CreditNoteLayout;
        private bool _IsRePrint;

        /// <summary>
        /// Both layout names are required, and a null one throws ArgumentNullException; there is no
        /// parameterless constructor.
        /// </summary>
        public PrintDocumentsDTO(string invoiceLayout, string creditNoteLayout, bool isRePrint, List<InvoiceFetchDTO> documents)
        {
            this.Documents = new List<InvoiceFetchDTO>();

            if (invoiceLayout == null)
            {
                throw new ArgumentNullException(nameof(invoiceLayout));
            }

            if (creditNoteLayout == null)
            {
                throw new ArgumentNullException(nameof(creditNoteLayout));
            }

            this.InvoiceLayout = invoiceLayout;
            this.CreditNoteLayout = creditNoteLayout;
            this.IsRePrint = isRePrint;
            // Keeps the caller's list reference rather than a copy, so a null documents argument
            // leaves Documents null, and later edits to that list show through here.
            this.Documents = documents;
        }

        public List<InvoiceFetchDTO> Documents
        {
            get { return _Documents; }
            set { _Documents = value; }
        }

        public string InvoiceLayout
        {
            get { return _InvoiceLayout; }
            set { _InvoiceLayout = value; }
        }

        public string CreditNoteLayout
        {
            get { return _CreditNoteLayout; }
            set { _CreditNoteLayout = value; }
        }

        public bool IsRePrint
        {
            get { return _IsRePrint; }
            set { _IsRePrint = value; }
        }
    }
}
