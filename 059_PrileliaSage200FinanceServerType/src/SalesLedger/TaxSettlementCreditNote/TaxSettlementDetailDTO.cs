/*
 * One allocation line under a tax settlement account: it adds a tax discount amount to
 * AllocationDetailDTO and overrides AllocateAmount with its own backing field and field text.
 */
using Prilelia.DTO.Base.Attributes;
using Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation;
using System;
using System.Runtime.Serialization;

namespace Prilelia.Sage200.Finance.Server.Types.SalesLedger.TaxSettlementCreditNote
{
    [System.Runtime.Serialization.DataContractAttribute()]
    public class TaxSettlementDetailDTO : AllocationDetailDTO
    {
        #region Private Variables

        private double _TaxDiscountAmount;
        /// <summary>
        /// The two amounts use different types, a double for the tax discount and a nullable
        /// decimal for the allocated amount, so combining them needs an explicit conversion.
        /// </summary>
        private Decimal? _AllocateAmount;
        
        #endregion Private Variables

        #region DataMembers

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Tax Discount Amount")]
        public double TaxDiscountAmount
        {
            get
            {
                return _TaxDiscountAmount;
            }

            set
            {
                _TaxDiscountAmount = value;
            }
        }

        [System.Runtime.Serialization.DataMember()]
        [DTOFieldAttribute("Allocated Credit Amount")]
        public override Decimal? AllocateAmount
        {
            get { return _AllocateAmount; }
            set { _AllocateAmount = value; }
        }
        #endregion DataMembers
    }
}
