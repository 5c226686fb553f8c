namespace Prilelia.Excelerator.Sage200.Services.CB
{
    /// <summary>
    /// range and sheet name constants used in the CB* files
    /// </summary>
    public static class CBRangeNames
    {
        /// <summary>Debitor/Creditor Ref</summary>
        public const string Bank = "CBReceiptDTO.BankReference";
        /// <summary>Debitor/Creditor Ref Name</summary>
        public const string BankName = "CBReceiptDTO.BankName";
        /// <summary>Debitor/Creditor SortCode</summary>
        public const string SortCode = "CBReceiptDTO.SortCode";
        /// <summary>Debitor/Creditor bank account number</summary>
        public const string AccountNumber = "CBReceiptDTO.AccountNumber";
        /// <summary>Receipt/Payment instrument number</summary>
        public const string InstrumentNo = "CBReceiptDTO.InstrumentNo";
        /// <summary>Receipt/Payment number</summary>
        public const string ChequeNo = "CBReceiptDTO.ChequeNo";
        /// <summary>Cheque reference</summary>
        public const string SecondReference = "CBReceiptDTO.SecondReference";
        /// <summary>
        /// (RCPT) Cheque date used in header
        /// (PMNT) UK only – date the payment is to be made on the bank statement
        /// </summary>
        public const string TransactionDate = "CBReceiptDTO.TransactionDate";
        /// <summary>Description of the transaction</summary>
        public const string Narrative = "CBReceiptDTO.Narrative";
        /// <summary>Value / currency value of cheque</summary>
        public const string ChequeValue = "CBReceiptDTO.ChequeAmount";
        /// <summary>Value excluding VAT/GST</summary>
        public const string GoodsAmount = "CBReceiptDTO.GoodsAmount";
        /// <summary>Header sheet : cheque currency</summary>
        public const string ChequeCurrency = "CBReceiptDTO.ChequeCurrency";
        /// <summary>Tax code</summary>
        public const string TaxCode = "CBReceiptDTO.TaxCode";
        /// <summary>GST/VAT amount</summary>
        public const string TaxAmount = "CBReceiptDTO.TaxAmount";

        /// <summary>Detail: Nominal Code</summary>
        public const string AccountCode = "CBReceiptDetailDTO.AccountCode";
        /// <summary>Detail: cost centre code</summary>
        public const string CostCentre = "CBReceiptDetailDTO.CostCentre";
        /// <summary>Detail: department code</summary>
        public const string Department = "CBReceiptDetailDTO.Department";
        /// <summary>Detail: reference </summary>
        public const string Reference = "CBReceiptDetailDTO.Reference";
        /// <summary>Detail: Description</summary>
        public const string Description = "CBReceiptDetailDTO.Description";
        /// <summary>Detail: date</summary>
        public const string TransactionDateDetail = "CBReceiptDetailDTO.TransactionDate";
        /// <summary>Detail: value without vat</summary>
        public const string GoodsAmountDetail = "CBReceiptDetailDTO.GoodsAmount";
        /// <summary>Detail: tax code</summary>
        public const string TaxCodeDetail = "CBReceiptDetailDTO.TaxCode";
        /// <summary>Detail: tax amount</summary>
        public const string TaxAmountDetail = "CBReceiptDetailDTO.TaxAmount";
        /// <summary>Detail: value to bill</summary>
        public const string ValueToBill = "CBReceiptDetailDTO.ValueToBill";
        /// <summary>Detail: Transaction Analysis Code</summary>
        public const string TransactionAnalysisCode = "CBReceiptDetailDTO.TransactionAnalysisCode";
        /// <summary>
        /// Detail cell name reads "TaxRate" while the member is ChargeRate, so renaming either side
        /// breaks the match between code and workbook name.
        /// </summary>
        public const string ChargeRate = "CBReceiptDetailDTO.TaxRate";

        /// <summary>
        /// Gross amount for a detail line; like the other detail names it must match the workbook
        /// range name exactly, including the DTO prefix.
        /// </summary>
        public const string GrossAmount = "CBReceiptDetailDTO.GrossAmount";
        /// <summary>
        /// Charges type on a detail line, bound by the same "CBReceiptDetailDTO." prefix as the
        /// other detail fields.
        /// </summary>
        public const string ChargesType = "CBReceiptDetailDTO.ChargesType";
        /// <summary>
        /// Sheet names are settable statics rather than constants, so any code that assigns them
        /// changes the name every later lookup uses for the rest of the process.
        /// </summary>
        public static string CBReceiptHeader { get; set; } = "CBReceipts";
        /// <summary>
        /// Sheet holding detail lines in the standard currency; read through the property, so a
        /// reassignment is seen by all callers.
        /// </summary>
        public static string StandardDetailCurrency { get; set; } = "StandardDetailCurrency";
        public static string CBReceiptDetail { get; set; } = "CBReceiptsDetail";
        /// <summary>
        /// Header sheet used when the cheque currency is not the standard one.
        /// </summary>
        public static string NonStandardCurrency { get; set; } = "NonStandardCurrency";
        public static string NonStandardDetailCurrency { get; set; } = "NonStandardDetailCurrency";
        public static string ProjectAnalysisDetails { get; set; } = "ProjectAnalysisDetails";

        /// <summary>
        /// Header-level project analysis sheet, paired with ProjectAnalysisDetails for the detail
        /// lines.
        /// </summary>
        public static string ProjectAnalysisHeader { get; set; } = "ProjectAnalysis";
        /// <summary>
        /// Kept const, unlike the sheet names beside it, so it is fixed at compile time into any
        /// assembly that refers to it.
        /// </summary>
        public const string Dates = "Dates";
    }
}
