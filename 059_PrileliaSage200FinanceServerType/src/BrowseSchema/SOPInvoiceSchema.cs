namespace Prilelia.Sage200.Finance.Server.Types.BrowseSchema
{
    /// <summary>
    /// This is an Auto-generated class which will be replaced every time the Proxy is Updated
    /// </summary>
    /// <remarks>
    /// Schema class for Record Retrieval using the Numbered Anchor Strategy.
    /// </remarks>
    public class SOPInvoiceSchema
    {
        /// <summary>
        /// DocumentNo
        /// </summary>
        private static string _DocumentNo = "DocumentNo";
        /// <summary>
        /// Document Status
        /// </summary>
        private static string _DocumentStatus = "DocumentStatus";
        /// <summary>
        /// Document Type
        /// </summary>
        private static string _DocumentType = "InvoiceCreditTypeName";

        /// <summary>
        /// Column name for the document number used when fetching sales invoices.
        /// </summary>
        public static string DocumentNo
        {
            get { return _DocumentNo; }
        }

        public static string DocumentStatus
        {
            get { return _DocumentStatus; }
        }
        /// <summary>
        /// Document type maps to the invoice or credit type name column, not a raw type code.
        /// </summary>
        public static string DocumentType
        {
            get { return _DocumentType; }
        }
    }
}
