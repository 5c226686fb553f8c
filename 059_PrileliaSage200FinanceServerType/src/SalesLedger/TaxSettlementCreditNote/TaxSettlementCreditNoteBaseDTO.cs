/*
 * Header of a tax settlement credit note. It holds the total credit, reference summaries and
 * transaction date, and owns the list of TaxSettlementAccountDTO accounts, each of which carries
 * its own detail lines. The account list is created on first read and re-parented when replaced.
 * Children exposes that list so generic tree code reaches the accounts, while RequiredCreditAmount
 * sits outside the serialized contract.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Server.Types;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class TaxSettlementCreditNoteBaseDTO : ExtendedMainBusinessDTO
    {
        #region Private Variables

        private TaxSettlementAccountsList _taxDiscountAccountList;
        #endregion Private Variables

        #region DataMembers
        /// <summary>
        /// Nullable, so an absent total stays distinct from zero; nothing here compares it with the
        /// sum of the accounts' allocations.
        /// </summary>
        private double? _TotalCreditAmount;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Total Credit Amount To Allocate")]
        public double? TotalCreditAmount
        {
            get
            {
                return _TotalCreditAmount;
            }

            set
            {
                _TotalCreditAmount = value;
            }
        }

        private string _CreditReferenceSummary;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Credit Reference Summary ")]
        public string CreditReferenceSummary
        {
            get
            {
                return _CreditReferenceSummary;
            }

            set
            {
                _CreditReferenceSummary = value;
            }
        }

        private string _CreditSecondReferenceSummary;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Credit Second Reference Summary")]
        public string CreditSecondReferenceSummary
        {
            get
            {
                return _CreditSecondReferenceSummary;
            }

            set
            {
                _CreditSecondReferenceSummary = value;
            }
        }

        /// <summary>
        /// Kept separately from the TransactionDate on each TaxSettlementAccountDTO; neither value
        /// is copied into the other here.
        /// </summary>
        private DateTime? _TransactionDate;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Transaction Date")]
        public DateTime? TransactionDate
        {
            get
            {
                return _TransactionDate;
            }

            set
            {
                _TransactionDate = value;
            }
        }

        /// <summary>
        /// Has no DataMember attribute, so in this DataContract class it is not serialized and is
        /// dropped whenever the object crosses a serialization boundary.
        /// </summary>
        private double _RequiredCreditAmount;
        public double RequiredCreditAmount
        {
            get
            {
                return _RequiredCreditAmount;
            }

            set
            {
                _RequiredCreditAmount = value;
            }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Sales Allocation", SpecialProperties.IsListProperty)]
        public TaxSettlementAccountsList TraderAllocationList
        {
            get
            {
                // Builds the list with this header as parent on first access, so Children and each
                // account's TaxSettlementBaseDTO have an owner to work with.
                if (_taxDiscountAccountList == null)
                {
                    _taxDiscountAccountList = new TaxSettlementAccountsList(this);
                    _taxDiscountAccountList.SetParent(this);
                }
                return _taxDiscountAccountList;
            }
            set
            {
                _taxDiscountAccountList = value;
                // Replacing the list re-parents it to this header, which is what lets
                // TaxSettlementAccountDTO.TaxSettlementBaseDTO cast back to this type.
                _taxDiscountAccountList.SetParent(this);  
            }
        }

        #endregion datamember
        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get
            {
                return this.TraderAllocationList;
            }

            set
            {
                throw new NotImplementedException();
            }
        }

    }
}
