/*
 * Holds the fields shared by cash book receipt records: bank account details, cheque and goods
 * amounts, tax data and exchange rates. It is an abstract data contract. Each property gets a
 * display label through DTOField. Most properties are plain DataMember values, but the transaction
 * date and both tax code properties use CustomSerialization instead.
 */
using System;
using System.Runtime.Serialization;
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts
{
    [DataContract]
    public abstract class CBCommonDTO : ExtendedMainBusinessDTO, ITaxCode, ITransactionDate
    {
        /// <summary>
        /// Labelled "Account Reference" but named BankReference. The PrimaryKey flag marks this as
        /// the record's key field.
        /// </summary>
        [DataMember]
        [DTOField("Account Reference", SpecialProperties.PrimaryKey)]
        public string BankReference { get; set; }

        [DataMember]
        [DTOField("Account Description")]
        public string AccountDescription { get; set; }

        [DataMember]
        [DTOField("Sort Code")]
        public string SortCode { get; set; }

        [DataMember]
        [DTOField("Account Number")]
        public string AccountNumber { get; set; }

        [DataMember]
        [DTOField("Cheque No")]
        public string ChequeNo { get; set; }

        [DataMember]
        [DTOField("Second Reference")]
        public string SecondReference { get; set; }

        /// <summary>
        /// This has no DataMember, so the standard data contract serializer does not write it.
        /// CustomSerialization is its only serialization marker.
        /// </summary>
        [CustomSerialization]
        [DTOField("Transaction Date")]
        public DateTime? TransactionDate { get; set; }

        [DataMember]
        [DTOField("Narrative")]
        public string Narrative { get; set; }

        /// <summary>
        /// The amounts are nullable decimals, so an unset value (null) stays distinct from an
        /// explicit zero.
        /// </summary>
        [DataMember]
        [DTOField("Cheque Value")]
        public decimal? ChequeAmount { get; set; }

        [DataMember]
        [DTOField("Goods Value")]
        public decimal? GoodsAmount { get; set; }

        [DataMember]
        [DTOField("Cheque Currency")]
        public string ChequeCurrency { get; set; }

        [DataMember]
        [DTOField("Tax Value")]
        public decimal? TaxAmount { get; set; }

        /// <summary>
        /// There are two rates: this one converts from the cheque currency to the bank currency,
        /// and the next converts from the bank currency to the base currency.
        /// </summary>
        [DataMember]
        [DTOField("Cheque to bank exchange rate")]
        public decimal? ExchangeRate { get; set; }

        [DataMember]
        [DTOField("Bank to Base Currency Exchange Rate")]
        public decimal? ExchangeRateBankToBaseCurrency { get; set; }

        [DataMember]
        [DTOField("Cost Or Revenue")]
        public string AsCostElseRevenue { get; set; }

        [CustomSerialization("TaxCode")]
        [DTOField("Tax Code")]
        public string TaxCode { get; set; }

        /// <summary>
        /// This has neither DataMember nor CustomSerialization, so it is left out of the serialized
        /// data contract.
        /// </summary>
        [DTOField("Tax Rate")]
        public string TaxRate { get; set; }

        [CustomSerialization]
        [DTOField("Tax Code Number")]
        public short? TaxCodeShort { get; set; }

        [DataMember]
        [DTOField("Is Non-Vatable?")]
        public bool? IsNonVatable { get; set; }
    }
}
