/*
 * Asks BOMDAO.GetDeletedDetails for text about the header. Any non-blank text raises
 * DetailCountWarning with that text, and validation fails unless the warning is ignored.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common.Validation;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.IxleVo.BOM.Validation.Header
{
    public class DeleteLineValidator : SEDTOWarningValidatorBase<BOMHeaderDTO>
    {
        public IBOMDAO BOMDAO { get; set; }

        protected override bool InternalValidate(BOMHeaderDTO objectToValidate)
        {
            // A null header fails without adding a message.
            if (objectToValidate == null)
            {
                return false;
            }

            string deletedDetails = BOMDAO.GetDeletedDetails(objectToValidate);
            if (!string.IsNullOrWhiteSpace(deletedDetails))
            {
                if (!IgnoreWarning(objectToValidate, "DetailCountWarning", deletedDetails))
                {
                    return false;
                }
            }

            return true;
        }
    }
}
