/*
 * Wraps the single purchase auto-allocation validator as an S200DTOValidatorGroup so the server
 * API can run it as a group.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.Finance.Server;
using Prilelia.Sage200.Finance.Server.Validation.Ledger.Allocation;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.PurchaseLedgerAllocation.Server.Validation.Groups
{
    public class PurchaseAutoAllocationsValidatorGroup : S200DTOValidatorGroup
    {
        private readonly PurchaseAutoAllocationValidator _PurchaseAutoAllocationValidator;

        /// <summary>
        /// Stays null until Validators is first read.
        /// </summary>
        private List<IDTOValidator> _validators;

        public PurchaseAutoAllocationsValidatorGroup(PurchaseAutoAllocationValidator PurchaseAutoAllocationValidator)
        {
            // A null validator is rejected here, so the list built later never holds a null entry.
            Ensure.IsNotNull("PurchaseAutoAllocationValidator", PurchaseAutoAllocationValidator);
            _PurchaseAutoAllocationValidator = PurchaseAutoAllocationValidator;
        }

        protected override List<IDTOValidator> Validators
        {
            get
            {
                // The list is built on the first read and then cached, so every later read returns
                // the same one-element list.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();
                    _validators.Add(_PurchaseAutoAllocationValidator);
                }

                return _validators;
            }
        }

    }
}
