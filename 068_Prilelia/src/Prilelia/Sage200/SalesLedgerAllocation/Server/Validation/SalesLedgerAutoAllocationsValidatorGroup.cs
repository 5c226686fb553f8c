/*
 * Validator group holding only the sales auto-allocation validator, which it receives in the
 * constructor and exposes through a lazily built list.
 */
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.Sage200.Server.Validation;
using System.Collections.Generic;

namespace Prilelia.Sage200.SalesLedgerAllocation.Server.Validation
{
    public class SalesLedgerAutoAllocationsValidatorGroup : S200DTOValidatorGroup
    {
        private SalesAutoAllocationValidator _salesAutoAllocationValidator;
        private List<IDTOValidator> _validators;

        public SalesLedgerAutoAllocationsValidatorGroup(SalesAutoAllocationValidator salesAutoAllocationValidator)
        {
            // Rejects a null validator at construction, since the list would otherwise hold a null
            // entry.
            Ensure.IsNotNull<SalesAutoAllocationValidator>("salesAutoAllocationValidator", salesAutoAllocationValidator);
            _salesAutoAllocationValidator = salesAutoAllocationValidator;
        }

        #region Specific Code

        protected override List<IDTOValidator> Validators
        {
            get
            {
                // Built on first read and cached, so every later read returns the same list
                // instance.
                if (_validators == null)
                {
                    _validators = new List<IDTOValidator>();

                    _validators.Add(_salesAutoAllocationValidator);
                }

                return _validators;
            }
        }

        #endregion Specific Code
    }
}
