/*
 * Represents one credit account within a tax settlement credit note, sitting between the
 * TaxSettlementCreditNoteBaseDTO header and its TaxSettlementDetailDTO lines. The account owns a
 * lazily created TaxDiscountDetailsList and exposes that same list through both Children and
 * AllocationDetails, so code walking either property reaches identical objects. Going the other
 * way, TaxSettlementBaseDTO reaches the header by casting the parent of the list that holds this
 * account.
 */
using Prilelia.DTO.Base;
using Prilelia.DTO.Base.Attributes;
using Prilelia.DTO.Base.Core;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using Prilelia.Sage200.Finance.Server.Types.SalesLedger;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class TaxSettlementAccountDTO : TraderAllocationBaseDTO
    {
        #region Private Variables

        /// <summary>
        /// Plain double with no range check; it is serialized through the TolaranceAmount property.
        /// </summary>
        private double _TolaranceAmount;

        private TaxDiscountDetailsList _taxDiscountDetailsList;
        #endregion Private Variables

        #region DataMembers

        [System.Runtime.Serialization.DataMember()]
        public double TolaranceAmount
        {
            get
            {
                return _TolaranceAmount;
            }

            set
            {
                _TolaranceAmount = value;
            }
        }
        #endregion datamember

        public override Prilelia.DTO.Base.Core.IChildrenList Children
        {
            get
            {
                // Returns the lazily created list, so reading Children never yields null.
                return this.TaxDiscountDetailsList;
            }

            set
            {
                throw new NotImplementedException();
            }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Allocation Details List", SpecialProperties.IsListProperty)]
        public TaxDiscountDetailsList TaxDiscountDetailsList

        {
            get
            {
                // The first read builds an empty list parented to this account; later reads return
                // the same instance, so lines added through one reference are seen through all of
                // them.
                if (_taxDiscountDetailsList == null)
                {
                    _taxDiscountDetailsList = new TaxDiscountDetailsList(this);
                }
                return _taxDiscountDetailsList;
            }
            set
            {
                _taxDiscountDetailsList = value;
                // A list assigned from outside is re-parented, so it records this account as its
                // parent in place of any earlier owner.
                _taxDiscountDetailsList.SetParent(this);
            }
        }

        public TaxSettlementCreditNoteBaseDTO TaxSettlementBaseDTO
        {
            get
            {
                // Expects this account to be held in a TaxSettlementAccountsList whose parent is
                // the credit note header, which is what TraderAllocationList sets up; any other
                // parent type makes this cast throw InvalidCastException.
                return (TaxSettlementCreditNoteBaseDTO)this.ParentList.Parent;
            }
            set
            {

            }
        }

        public override System.Collections.IList AllocationDetails
        {
            get
            {
                // Hands back the same list object as Children, typed as an untyped IList for
                // callers that work through the AllocationDetails override.
                return TaxDiscountDetailsList;
            }
            set
            {

            }
        }

        private string _Reference;
        /// <summary>
        /// Marks Reference as the key field of this account record.
        /// </summary>
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Credit Reference", SpecialProperties = SpecialProperties.Key)]
        public override string Reference
        {
            get
            {
                return _Reference;
            }

            set
            {
                _Reference = value;
            }
        }

        private string _SecondReference;
        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Credit Second Reference")]
        public override string SecondReference
        {
            get
            {
                return _SecondReference;
            }

            set
            {
                _SecondReference = value;
            }
        }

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
    }
}
