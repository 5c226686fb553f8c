/*
 * Numbers a header's detail lines in list order. Blank sequence numbers get 0010, 0020, 0030 and
 * so on by position, and every line gets a 0-based circuit number copied into Spare as six digits.
 */
using Prilelia.IxleVo.Common;
using Prilelia.IxleVo.Common.Validation;
using Prilelia.IxleVo.Finance.Types;
using Prilelia.IxleVo.Finance.Types.BOM;

namespace Prilelia.IxleVo.BOM.Validation.Header
{
    public class SequenceGenerator : SEDTOValidatorNew<BOMHeaderDTO>
    {
        protected override bool InternalValidate(BOMHeaderDTO objectToValidate)
        {
            if (objectToValidate != null && objectToValidate.BOMDetailList?.Count == 0)
            {
                return true;
            }

            int sequenceNumber = 10;
            int circuitNumber = 1;
            foreach (BOMDetailDTO detail in objectToValidate.BOMDetailList)
            {
                if (string.IsNullOrWhiteSpace(detail.SequenceNumber))
                {
                    detail.SequenceNumber = sequenceNumber.ToString().PadLeft(4, '0');
                }
                // circuitNumber starts at 1, so the third line gets circuit 2 and Spare "000002".
                // Supplied sequence numbers are kept but still advance the counter.
                detail.CircuitNumber = circuitNumber - 1;
                detail.Spare = detail.CircuitNumber?.ToString().PadLeft(6, '0');

                circuitNumber++;
                sequenceNumber += 10;
            }

            return true;
        }
    }
}
