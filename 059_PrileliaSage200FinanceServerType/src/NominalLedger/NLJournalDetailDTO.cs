/*
 * Holds one nominal journal line: its account, narrative, tax and analysis fields, and its debit
 * and credit amounts. It also defines a typed list of these lines. DebitAmount, CreditAmount and
 * Value are linked: a non-zero debit clears the credit, and Value reads as debit minus credit or
 * writes to one side. A line reaches its journal through the parent of the list that contains it,
 * and the list's constructor sets that parent.
 */
using System;
using System.Runtime.Serialization;

using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;

namespace Prilelia.Sage200.Finance.Server.Types.NominalLedger
{
    [DataContract(IsReference = true)]
    public class NLJournalDetailDTO : ExtendedBusinessDTO, ITaxCode, INominalAnalysisHolder
    {
        public NLJournalDetailDTO() : base() { }

        FinancialNominalAccountDTO _nominalAccountDTO;
        [DTOField("Nominal Account", SpecialProperties.Internal)]
        public new FinancialNominalAccountDTO NominalAccountDTO 
        {
            // The `new` modifier hides the base member. Reads never return null, because a missing
            // or null-assigned account becomes a new empty one on the next read.
            get { if (_nominalAccountDTO == null) { _nominalAccountDTO = new FinancialNominalAccountDTO(); } return _nominalAccountDTO; }
            set { _nominalAccountDTO = value as FinancialNominalAccountDTO; }
        }

        private string _AccountType;
        [DataMember]
        [DTOField("Account Type")]
        public string AccountType
        {
          get { return _AccountType; }
          set { _AccountType = value; }
        }

        private string _Narrative;
        [DataMember]
        [DTOField("Narrative")]
        public string Narrative
        {
          get { return _Narrative; }
          set { _Narrative = value; }
        }

        private int? _TaxType;
        [DataMember]
        public int? TaxType
        {
          get { return _TaxType; }
          set { _TaxType = value; }
        }

        private string _TaxTypeDescription;
        [DataMember]
        [DTOField("Tax Type Description")]
        public string TaxTypeDescription
        {
          get { return _TaxTypeDescription; }
          set { _TaxTypeDescription = value; }
        }

        string _TaxRate;
        /// <summary>
        /// With no DataMember, data-contract serialization leaves this field out, and TaxCodeShort
        /// as well.
        /// </summary>
        [DTOField("Tax Rate")]
        public string TaxRate
        {
            get { return _TaxRate; }
            set { _TaxRate = value; }
        }

        short? _TaxCodeShort;
        [DTOField("Tax Code")]
        public short? TaxCodeShort
        {
            get { return _TaxCodeShort; }
            set { _TaxCodeShort = value; }
        }

        private string _TransactionAnalysisCode;
        [DataMember]
        [DTOField("Transaction Analysis")]
        public string TransactionAnalysisCode
        {
          get { return _TransactionAnalysisCode; }
          set { _TransactionAnalysisCode = value; }
        }

        /// <summary>
        /// The field named TaxCode stores description text; the numeric tax code is kept in
        /// TaxCodeShort.
        /// </summary>
        string _TaxCodeDescription;
        [DataMember]
        [DTOField("Tax Code Description")]
        public string TaxCode
        {
            get { return _TaxCodeDescription; }
            set { _TaxCodeDescription = value; }
        }

        /// <summary>
        /// The tax code description under its own name; it is TaxCode.
        /// </summary>
        [DTOField("Tax Code Description")]
        public string TaxCodeDescription
        {
            get { return TaxCode; }
            set { TaxCode = value; }
        }

        decimal? _debitAmount;
        [DataMember]
        [DTOField("Debit Amount", 2)]
        public decimal? DebitAmount
        {
            get { return _debitAmount; }
            set
            {
                // A non-zero debit forces the credit to 0: credit 25 followed by debit 10 leaves
                // debit 10 and credit 0. A null or zero debit leaves the credit unchanged.
                // CreditAmount has no matching rule, so setting the credit after the debit keeps
                // both values.
                if (value.HasValue && value != 0)
                {
                    _creditAmount = 0;
                }
                _debitAmount = value;
            }
        }

        decimal? _creditAmount;
        [DataMember]
        [DTOField("Credit Amount", 2)]
        public decimal? CreditAmount
        {
            get { return _creditAmount; }
            set { _creditAmount = value; }
        }

        [DataMember]
        [DTOField("Value", 2)]
        public decimal? Value
        {
            get 
            { 
                // The result is null unless both amounts are set, as on a new line. Debit 0 and
                // credit 40 gives -40.
                if (_debitAmount.HasValue && _creditAmount.HasValue) { return _debitAmount.Value - _creditAmount.Value; } else { return null; } 
            }
            // Null is ignored. A negative value sets CreditAmount to its magnitude, so -40 gives
            // credit 40; zero or more sets DebitAmount. The other amount is set to 0.
            set
            {
                if (value.HasValue)
                {
                    if (value < 0)
                    { _creditAmount = -value.Value; _debitAmount = 0; }
                    else { _debitAmount = value.Value; _creditAmount = 0; }
                }
            }
        }

        [DTOField("Journal", SpecialProperties.Hidden | SpecialProperties.IgnoreProperty)]
        public NLJournalDTO NLJournalDTO
        { 
            // Resolves the journal through the parent of the containing list; the cast throws if
            // that parent is not an NLJournalDTO.
            get { return (NLJournalDTO)base.ParentList.Parent; }
            // This reparents the whole containing list, so it changes the journal seen by every
            // line in that list.
            set { base.ParentList.SetParent(value); }
        }

        private bool _IsNonFinancial;
        [DataMember]
        public bool IsNonFinancial
        {
          get { return _IsNonFinancial; }
          set { _IsNonFinancial = value; }
        }
    }

    [CollectionDataContract]
    public class NLJournalDetailDTOList : BusinessListBase<NLJournalDetailDTO>
    {
        /// <summary>
        /// Binds the list to its journal so each line's NLJournalDTO resolves. The parameterless
        /// constructor leaves the parent unset.
        /// </summary>
        public NLJournalDetailDTOList(NLJournalDTO parent) : base() { SetParent(parent); }
        public NLJournalDetailDTOList() : base() { }
    }

}
