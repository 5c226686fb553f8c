/*
 * Marks a header as new or existing by asking BOMDAO for the assembly's current revision. An
 * existing assembly raises the AssemblyExists warning. It is marked existing, with its current
 * revision stored, only once that warning is ignored.
 */
using Prilelia.DTO.Base;
using Prilelia.IxleVo.Common.Validation;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.IxleVo.BOM.Validation.Header
{
    public class AssemblyExistsValidator : SEDTOWarningValidatorBase<BOMHeaderDTO>
    {
        public IBOMDAO BOMDAO { get; set; }

        protected override bool InternalValidate(BOMHeaderDTO objectToValidate)
        {
            return AssemblyExists(objectToValidate);
        }

        private bool AssemblyExists(BOMHeaderDTO headerDTO)
        {
            string currentRevisionNumber = BOMDAO.GetCurrentRevisionNumber(headerDTO.Warehouse, headerDTO.Product);
            // Defaults to new, so when the warning is not ignored the header stays marked new and
            // false is returned.
            headerDTO.IsNew = true;
            if (currentRevisionNumber != null)
            {
                if (!IgnoreWarning(headerDTO, "AssemblyExists", headerDTO.Product, headerDTO.Warehouse))
                {
                    return false;
                }
                headerDTO.CurrentRevisionNumber = currentRevisionNumber;
                headerDTO.IsNew = false;
            }
            return true;
        }
    }
}
