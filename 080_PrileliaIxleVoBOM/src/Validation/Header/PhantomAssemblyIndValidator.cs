/*
 * Normalises the header's phantom assembly flag and accepts only Y or N. Blank becomes N and other
 * text is upper-cased first, so "y" passes as "Y" while "yes" becomes "YES" and fails.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.IxleVo.BOM.Validation.Header
{
    public class PhantomAssemblyIndValidator : SEDTOValidatorNew<BOMHeaderDTO>
    {
        protected override bool InternalValidate(BOMHeaderDTO objectToValidate)
        {
            if (string.IsNullOrWhiteSpace(objectToValidate.PhantomAssembly))
            {
                objectToValidate.PhantomAssembly = "N";
            }
            else
            {
                objectToValidate.PhantomAssembly = objectToValidate.PhantomAssembly.ToUpper();
            }

            // Only the exact single letters are accepted; surrounding spaces are not trimmed.
            if (objectToValidate.PhantomAssembly != "Y" && objectToValidate.PhantomAssembly != "N")
            {
                AddMessage("InvalidPhantomAssembly");
                return false;
            }

            return true;
        }
    }
}
