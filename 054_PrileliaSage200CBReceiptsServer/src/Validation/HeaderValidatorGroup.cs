/*
 * Validates a receipt header by running CBInstrumentBaseValidator and HeaderIgnoreValidatorGroup,
 * kept together in one lazily built list. The second member is itself a group, held as an ordinary
 * list entry. CBReceiptsListValidatorGroup calls this group first for each receipt and skips that
 * receipt's lines when it fails.
 */
using System.Collections.Generic;
using Prilelia.API.Common.Validation;
using Prilelia.API.Types;
using Prilelia.DTO.Base;
using Prilelia.Sage200.Finance.Server.Types.CashBook.CBReceipts;
using Prilelia.Sage200.Server.Validation;

namespace Prilelia.Sage200.CBReceipts.Server.Validation
{
    public class HeaderValidatorGroup: S200DTOValidatorGroup
    {
		private readonly CBInstrumentBaseValidator _CBReceiptValidator;
        private readonly HeaderIgnoreValidatorGroup _HeaderIgnoreValidatorGroup;
        private List<IDTOValidator> _validators;

        public HeaderValidatorGroup(CBInstrumentBaseValidator cbReceiptValidator, HeaderIgnoreValidatorGroup headerIgnoreValidatorGroup)
        {
	        Ensure.IsNotNull("cbReceiptValidator", cbReceiptValidator);
	        Ensure.IsNotNull("headerIgnoreValidatorGroup", headerIgnoreValidatorGroup);

			_CBReceiptValidator = cbReceiptValidator;
            _HeaderIgnoreValidatorGroup = headerIgnoreValidatorGroup;
        }


        protected override List<IDTOValidator> Validators
        {
            get
            {
		        return _validators ??
		                     (_validators = new List<IDTOValidator>()
		                                    {
																					_CBReceiptValidator,
																					_HeaderIgnoreValidatorGroup
		                                    });
            }
        }


	    /// <summary>
	    /// An ignored header returns true without either member running. The list group then uses
	    /// its own IsIgnored check to skip that receipt's lines and final check.
	    /// </summary>
	    protected override bool InternalValidate(BusinessDTO objectToValidate)
	    {
		    if (((CBCommonDTO)objectToValidate).IsIgnored)
			    return true;

			return base.InternalValidate((CBCommonDTO)objectToValidate);
	    }
	}
}
