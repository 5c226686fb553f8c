using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types
{
    /// <summary>
    /// One sales or purchase ledger invoice or credit note: the trader, the references, the dates
    /// and the totals. Its detail lines are the tax and nominal analysis of the subclass.
    /// </summary>
    [DataContract(IsReference = true)]
    public abstract class LedgerDTO : ExtendedMainBusinessDTO, ITransactionDate
    {
        protected LedgerDTO() : base() { }

        [DataMember]
        [DTOField("Account Reference", SpecialProperties.Mandatory)]
        public string AccountReference { get; set; }

        [DataMember]
        [DTOField("Account Name")]
        public string Name { get; set; }

        [DataMember]
        [DTOField("Short Name")]
        public string ShortName { get; set; }

        [DataMember]
        [DTOField("Post Code")]
        public string PostCode { get; set; }

        [DataMember]
        [DTOField("Account Currency")]
        public string AccountCurrency { get; set; }

        [DataMember]
        [DTOField("Reference")]
        public string Reference { get; set; }

        [DataMember]
        [DTOField("Second Reference")]
        public string SecondReference { get; set; }

        /// <summary>
        /// Invoice or CreditNote; blank is taken as an invoice.
        /// </summary>
        [DataMember]
        [DTOField("Document Type")]
        public string DocumentType { get; set; }

        /// <summary>
        /// DocumentType read as the enum once it has been checked.
        /// </summary>
        public InvoiceDocumentTypeEnum DocumentTypeAsEnum { get; set; }

        [DataMember]
        [DTOField("Invoice Date")]
        public DateTime? InvoiceDate { get; set; }

        /// <summary>
        /// The transaction date of an invoice is its invoice date.
        /// </summary>
        DateTime? ITransactionDate.TransactionDate
        {
            get { return InvoiceDate; }
            set { InvoiceDate = value; }
        }

        [DataMember]
        [DTOField("Due Date")]
        public DateTime? DueDate { get; set; }

        [DataMember]
        [DTOField("Goods Value")]
        public decimal? GoodsValue { get; set; }

        [DataMember]
        [DTOField("Tax Value")]
        public decimal? TaxValue { get; set; }

        [DataMember]
        [DTOField("Gross Value", SpecialProperties.Calculated)]
        public decimal? GrossValue { get; set; }

        /// <summary>
        /// A value, or a percentage of the gross when it ends with %.
        /// </summary>
        [DataMember]
        [DTOField("Settlement Discount")]
        public string Discount { get; set; }

        [DataMember]
        [DTOField("Settlement Discount Value")]
        public decimal? DiscountValue { get; set; }

        [DataMember]
        [DTOField("Settlement Days")]
        public decimal? DiscountDays { get; set; }

        [DataMember]
        [DTOField("Tax Discount Amount")]
        public decimal? TaxDiscountAmount { get; set; }

        [DataMember]
        [DTOField("Settled Immediately?")]
        public bool? IsSettledImmediately { get; set; }

        [DataMember]
        [DTOField("Exchange Rate")]
        public decimal? ExchangeRate { get; set; }

        [DataMember]
        [DTOField("Tax Analysis Total", SpecialProperties.Calculated)]
        public decimal? TaxAnalysisTotal { get; set; }

        [DataMember]
        [DTOField("Nominal Analysis Total", SpecialProperties.Calculated)]
        public decimal? NominalAnalysisTotal { get; set; }

        [DataMember]
        [DTOField("Discounted Invoice Total", SpecialProperties.Calculated)]
        public decimal? DiscountedInvoiceTotal { get; set; }

        [DataMember]
        [DTOField("Allocated Value", SpecialProperties.Calculated)]
        public decimal? AllocatedValue { get; set; }

        [DataMember]
        [DTOField("Fully Allocated?", SpecialProperties.Calculated)]
        public bool? IsFullyAllocated { get; set; }

        [DataMember]
        public long? SageDBKey { get; set; }

        /// <summary>
        /// Set from the options before saving: look for the reference among the trader's posted
        /// transactions.
        /// </summary>
        [DataMember]
        public bool CheckReferenceInExistingTransactions { get; set; }

        [DataMember]
        public bool CheckSecondReferenceInExistingTransactions { get; set; }

        /// <summary>
        /// Server side only: the default tax line of the instrument has been used.
        /// </summary>
        [IgnoreDataMember]
        public bool DefaultTaxSet { get; set; }

        /// <summary>
        /// Server side only: the project analysis coordinator of the instrument, disposed with it.
        /// </summary>
        [IgnoreDataMember]
        public object ProjectCoordinator { get; set; }

        private ConfirmationDTO _exceedLimitConfirmation;

        /// <summary>
        /// The user's answer to the credit limit warning; created empty on first read, like the
        /// order confirmations.
        /// </summary>
        [DataMember]
        public ConfirmationDTO ExceedLimitConfirmation
        {
            get { return _exceedLimitConfirmation ?? (_exceedLimitConfirmation = new ConfirmationDTO()); }
            set { _exceedLimitConfirmation = value; }
        }

        /// <summary>
        /// The batch that holds this invoice.
        /// </summary>
        public LedgerBaseDTO LedgerBaseDTO
        {
            get { return (LedgerBaseDTO)this.ParentList.Parent; }
        }
    }
}
